''' <summary>
''' Sizes the wheel's purge sector from the outdoor-minus-return pressure difference and the wheel
''' pressure drop at a density-corrected velocity. With Purge off, the angle is derived, held within
''' 0 to 20 degrees, then divided by the CF correction. With Purge on, the caller's angle is kept
''' and the purge flow is multiplied by CF instead.
''' </summary>
Module Subroutine_PurgeCalc
    Public Sub PurgeCalc(ByVal WhlDepth As Double, ByVal WhlSpeed As Double, ByVal WhlArea As Double, ByVal Flute As String, ByVal OpenArea As Double, _
                         ByVal Veloa As Double, ByVal Toa As Double, ByVal Woa As Double, ByVal Poa As Double, _
                         ByVal Tra As Double, ByVal Wra As Double, ByVal Pra As Double, ByVal alt As Double, _
                         ByVal Purge As Boolean, ByRef Vpurge As Double, ByRef PurgeAngle As Double, ByRef PurgeFract As Double, ByRef dpPurge As Double)

        'Purge Calc
        Dim Vafpm4press As Double
        Dim TavgPURGE As Double
        TavgPURGE = (Toa + Tra) / 2
        Dim WavgPURGE As Double
        WavgPURGE = (Woa + Wra) / 2
        ' Velocity is scaled by 0.075 over the density of the mean of both airstreams. Humidity
        ' ratios arrive in grains and are divided by 7000 for density1.
        Vafpm4press = Veloa * (0.075 / density1(TavgPURGE, WavgPURGE / 7000, alt))

        'Calculate DpPurge:
        dpPurge = Poa - Pra
        ' A negative difference is an error only when a purge with a nonzero angle is requested.
        ' Otherwise the angle is zeroed and the calculation continues.
        If dpPurge < 0 Then
            If Purge And PurgeAngle <> 0 Then
                Throw New Exception("A purge cannot be selected when the outdoor airstream pressure is less than return airstream pressure.")
            Else
                PurgeAngle = 0
            End If
        End If


        Dim PressDrop4press As Double
        PressDrop4press = WheelPressDrop(Vafpm4press, WhlDepth, Flute)

        Dim VafpmMax4press As Double

        If Not Purge Then
            If dpPurge >= 0 Then
                ' The angle grows with open area, wheel drop per unit of available difference,
                ' speed over velocity, and depth in feet. This step is skipped for a negative
                ' difference, so the zeroed angle stays.
                PurgeAngle = 360 * OpenArea * (PressDrop4press / dpPurge) * (WhlSpeed / Veloa) * WhlDepth * (1 / 12)
            End If

            'If PurgeAngle < 0, set = 0
            'Cannot purge more than 20 degrees
            If PurgeAngle < 0 Then
                PurgeAngle = 0
            ElseIf PurgeAngle > 20 Then
                PurgeAngle = 20
            Else
                PurgeAngle = PurgeAngle
            End If

            'Purge function
            PurgeFract = PurgeAngle / 360
            ' The flow is the velocity the available difference can drive, scaled by the wheel
            ' drop, times wheel area and the swept fraction.
            VafpmMax4press = Veloa * (dpPurge / PressDrop4press)
            Vpurge = VafpmMax4press * WhlArea * PurgeFract

            Debug.Print(PurgeAngle & " / " & CF(dpPurge) & " = ")

            If dpPurge >= 0 Then
                PurgeAngle = PurgeAngle / CF(dpPurge)
                PurgeFract = PurgeFract / CF(dpPurge)
            End If

        Else
            ' A zero difference is rejected because the derived flow would be zero and CF(0) has
            ' no finite value.
            If dpPurge = 0 Then
                Throw New Exception("A purge cannot be selected when the differential pressure between the outdoor and return airstreams is equal to zero.")
            End If

            PurgeFract = PurgeAngle / 360
            VafpmMax4press = Veloa * (dpPurge / PressDrop4press)
            Vpurge = VafpmMax4press * WhlArea * PurgeFract

            If dpPurge >= 0 Then
                Vpurge = CF(dpPurge) * Vpurge
            End If
        End If

    End Sub

    Private Function CF(dPPurge As Double) As Double

        ' CF falls as the difference rises. A difference of 1 gives 0.4794, so a derived angle is
        ' divided by 0.4794, raising it about 2.1 times.
        CF = 0.4794 * (dPPurge ^ -0.626)

    End Function
End Module
