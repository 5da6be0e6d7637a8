''' <summary>
''' Resolves a moist-air state at dry bulb T and altitude from the one property chosen by N. Missing
''' dewpoint and wet bulb values are found by inverting abshum1, abshum2 or relhum1 with an upward
''' search from -80 in 0.01-degree steps. The humidity ratio follows from whichever value is known,
''' and enthalpy comes last from the resolved dewpoint.
''' </summary>
Module Subroutine_CalcProperties
    ''' <summary>
    ''' N says what M is: 1 wet bulb, 2 dewpoint, 3 humidity ratio in grains/lb (lb/lb times 7000),
    ''' anything else an RH in percent. Enthalpy always comes from the resolved DP.
    ''' </summary>
    Public Sub CalcProperties(ByVal T As Double, ByVal M As Double, ByVal alt As Double, ByVal N As Double, _
                              ByRef WB As Double, ByRef DP As Double, ByRef W As Double, ByRef RH As Double, ByRef h As Double)

        Dim Z As Double
        Dim DPcalc As Double
        Dim WBcalc As Double

        If N = 1 Then 'WB
            WB = M
            W = abshum2(T, WB, alt) * 7000
            Z = 1
            DPcalc = -80
            ' Stops at the first dewpoint whose grains reach W, so DP lands up to 0.01 above the
            ' true crossing. The search has no upper limit and ends only once W is reached.
            Do Until Z <= 0
                DPcalc = DPcalc + 0.01
                Z = W - abshum1(T, DPcalc, alt) * 7000
            Loop
            DP = DPcalc
            RH = relhum1(T, DP, alt)
        ElseIf N = 2 Then 'DP
            DP = M
            W = abshum1(T, DP, alt) * 7000
            RH = relhum1(T, DP, alt)
            Z = 1
            WBcalc = -80
            Do Until Z <= 0
                WBcalc = WBcalc + 0.01
                Z = W - abshum2(T, WBcalc, alt) * 7000
            Loop
            WB = WBcalc
        ElseIf N = 3 Then 'W
            W = M
            Z = 1
            WBcalc = -80
            Do Until Z <= 0
                WBcalc = WBcalc + 0.01
                Z = W - abshum2(T, WBcalc, alt) * 7000
            Loop
            WB = WBcalc
            ' Z is already at or below zero from the wet bulb search, so it must be reset here or
            ' the next loop would exit at once.
            Z = 1
            DPcalc = -80
            Do Until Z <= 0
                DPcalc = DPcalc + 0.01
                Z = W - abshum1(T, DPcalc, alt) * 7000
            Loop
            DP = DPcalc
            RH = relhum1(T, DP, alt)
        Else 'RH
            RH = M
            Z = 1
            DPcalc = -80
            Do Until Z <= 0
                DPcalc = DPcalc + 0.01
                ' RH is compared directly with the output of relhum1, so M must be given in the
                ' same units that relhum1 returns.
                Z = RH - relhum1(T, DPcalc, alt)
            Loop
            DP = DPcalc
            W = abshum1(T, DP, alt) * 7000
            Z = 1
            WBcalc = -80
            Do Until Z <= 0
                WBcalc = WBcalc + 0.01
                Z = W - abshum2(T, WBcalc, alt) * 7000
            Loop
            WB = WBcalc
        End If

        'Enthalpy from DP
        h = enthalpy1(T, DP, alt)

    End Sub


End Module
