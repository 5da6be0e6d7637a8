''' <summary>
''' Computes a humidity result from dry bulb T and wet bulb WB. A quartic in T gives E, abshum1 at
''' WB gives F, and a wet-bulb balance combines them, with a separate J-shifted form when T is at or
''' below 32.
''' </summary>
Module Function_abshum2

    Function abshum2(ByVal T As Double, ByVal WB As Double, ByVal altitude As Double) As Double

        Dim A As Double
        Dim B As Double
        Dim C As Double
        Dim D As Double
        Dim E As Double
        Dim F As Double
        Dim I As Double
        Dim J As Double

        A = -2.0921943E-14
        B = 2.5588383E-11
        C = 1.2900877E-08
        D = 5.8045267E-06

        E = A * (T ^ 4.0) + B * (T ^ 3.0) + C * (T ^ 2.0) + D * T + 0.23955919
        F = abshum1(T, WB, altitude)

        If T > 32.0 Then
            I = ((1093.0 - 0.556 * WB) * F - E * (T - WB)) / (1093.0 + 0.444 * T - WB)
        Else
            J = 0.5 * (WB - 32.0) - 143.34
            I = ((1061.0 + 0.444 * WB - J) * F - E * (T - WB)) / (1061.0 + 0.444 * T - J)
        End If

        Return (I)

    End Function

End Module
