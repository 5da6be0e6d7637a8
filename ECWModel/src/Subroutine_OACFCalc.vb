''' <summary>
''' Estimates face leakage and an outdoor air correction factor for the wheel from rounded airflows
''' and pressures. Each face's leakage is a pressure difference times the wheel diameter. The factor
''' is both leakages plus the purge flow, taken relative to the supply flow, plus one.
''' </summary>
Module Subroutine_OACFCalc
    Public Sub OACF_Calc(ByRef OACF As String, ByRef Face1Leakage As Double, ByRef Face2Leakage As Double, _
                         ByVal WhlDiam As Double, ByVal WhlDepth As Double, _
                         ByVal Vsa As Double, ByVal Vra As Double, _
                         ByVal dPsa As Double, ByVal dPra As Double, _
                         ByVal Poa As Double, ByVal Pra As Double, ByVal Vpurge As Double)

        Dim VsaNUM, VraNUM, dPsaNUM, dPraNUM, PoaNUM, PsaNUM, PraNUM, PraeffNUM, WhlDiamNUM, WhlCircNUM As Double
        VsaNUM = Math.Round(Vsa, 0)
        VraNUM = Math.Round(Vra, 0)
        dPsaNUM = Math.Round(dPsa, 2)
        dPraNUM = Math.Round(dPra, 2)
        PoaNUM = Math.Round(Poa, 2)
        PsaNUM = Math.Round(Poa - dPsa, 2)
        PraNUM = Math.Round(Pra, 2)
        PraeffNUM = Math.Round(Pra - dPra, 3)
        WhlDiamNUM = WhlDiam
        WhlCircNUM = Math.Round(Math.PI * WhlDiam, 1)
        Dim WhlAREANUM As Double = Math.Round(((WhlDiam / 2) ^ 2 * Math.PI / 144), 2) 'ft^2

        Dim F1, F2 As Double
        Dim F1P, F2P As Integer

        'Face 1 leakage factor

        F1 = PoaNUM - PraeffNUM 'Pressure difference (in. wg)
        F1P = 1 'Face 1 purge factor

        ' With Poa 1.00, effective return 0.50 and diameter 60, leakage is 0.5 × 60 × 1 = 30,
        ' rounded to whole units. A negative difference gives a negative leakage.
        Face1Leakage = Math.Round(F1 * WhlDiamNUM * F1P, 0)

        'Face 2 leakage factor
        F2 = PsaNUM - PraNUM 'Pressure difference (in. wg)
        F2P = 1 'Face 2 purge factor

        Face2Leakage = Math.Round(F2 * WhlDiamNUM * F2P, 0)

        Vpurge = Math.Round(Vpurge)

        ' Leakages of 30 and 20 with a purge of 50 over a supply of 2000 give 0.05 + 1 = 1.05.
        OACF = Math.Round(((Face1Leakage + Face2Leakage + Vpurge) / VsaNUM) + 1, 2)

    End Sub
End Module
