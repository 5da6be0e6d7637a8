''' <summary>
''' Returns enthalpy as F·T plus abshum1(T, dp, altitude) times (1061 + 0.444·T), where F is the
''' same quartic in T that abshum2 uses for E.
''' </summary>
Module Function_enthalpy1


    Function enthalpy1(ByVal T As Double, ByVal dp As Double, ByVal altitude As Double) As Double

        Dim A As Double
        Dim B As Double
        Dim C As Double
        Dim D As Double
        Dim E As Double
        Dim F As Double

        B = -2.0921943E-14
        C = 2.5588383E-11
        D = 1.2900877E-08
        E = 5.8045267E-06

        F = B * (T ^ 4.0) + C * (T ^ 3.0) + D * (T ^ 2.0) + E * T + 0.23955919

        A = abshum1(T, dp, altitude)

        enthalpy1 = F * T + A * (1061.0 + 0.444 * T)


    End Function

End Module
