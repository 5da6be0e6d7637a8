''' <summary>
''' Returns relative humidity in percent as the ratio of two saturation pressures, one at dew point
''' DP and one at dry bulb T. Each comes from exp(A/T + B + C·T + D·T² + E·T³ + F·T⁴ + G·ln T), with
''' temperatures in Rankine. The ice set is chosen when DP is below 32 °F. T reuses that set unless
''' T is at least 32, when the water set is reloaded. Equal T and DP give 100.
''' </summary>
Module Function_relhum1

    Function relhum1(ByVal T As Double, ByVal DP As Double, ByVal alt As Double) As Double

        Dim A1 As Double
        Dim B1 As Double
        Dim C1 As Double
        Dim D1 As Double
        Dim E1 As Double
        Dim F1 As Double
        Dim G1 As Double
        Dim Pwsa As Double
        Dim Pwta As Double
        Dim Pwsc As Double
        Dim Pwtc As Double


        ' Ice coefficients apply when DP is below 32 °F. T at or above 32 °F takes the water set below.
        If DP < 32.0 Then

            A1 = -10214.165
            B1 = -4.8932428
            C1 = -0.0053765794
            D1 = 1.9202377E-07
            E1 = 3.5575832E-10
            F1 = -9.0344688E-14
            G1 = 4.1635019

        Else

            A1 = -10440.397
            B1 = -11.29465
            C1 = -0.027022355
            D1 = 1.289036E-05
            E1 = -2.4780681E-09
            F1 = 0.0
            G1 = 6.5459673
        End If

        DP = DP + 459.67

        Pwsa = A1 * (DP ^ -1) + B1 * (DP ^ 0) + C1 * (DP ^ 1) + D1 * (DP ^ 2) + E1 * (DP ^ 3) + F1 * (DP ^ 4) + G1 * Math.Log(DP)
        Pwta = Math.Exp(Pwsa)
        If T >= 32.0 Then
            A1 = -10440.397
            B1 = -11.29465
            C1 = -0.027022355
            D1 = 1.289036E-05
            E1 = -2.4780681E-09
            F1 = 0.0
            G1 = 6.5459673
        End If
        T = T + 459.67
        Pwsc = A1 * (T ^ -1) + B1 * (T ^ 0) + C1 * (T ^ 1) + D1 * (T ^ 2) + E1 * (T ^ 3) + F1 * (T ^ 4) + G1 * Math.Log(T)
        Pwtc = Math.Exp(Pwsc)

        Return (Pwta / Pwtc) * 100.0

    End Function

End Module
