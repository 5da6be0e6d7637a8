Imports System.Math

Module Function_abshum1

    Public Function abshum1(ByVal drybulb As Double, ByVal dp As Double, ByVal altitude As Double) As Double
        'drybulb = dry bulb temperature (deg.F)
        'dp = dewpoint temperature (deg.F)
        'altitude = altitude above sea level (feet)
        'abshum = absolute humidity (lb/lb, dry air)

        'Calculate Pws:

        'Equation constants:
        Dim c8, c9, c10, c11, c12, c13, c14, EX As Double
        ' A dewpoint below 32 °F selects the first coefficient set. Exactly 32 uses the second.
        If dp < 32 Then
            c8 = -10214.165
            c9 = -4.8932428
            c10 = -0.0053765794
            c11 = 0.00000019202377
            c12 = 0.00000000035575832
            c13 = -0.000000000000090344688
            c14 = 4.1635019
        Else
            c8 = -10440.397
            c9 = -11.29465
            c10 = -0.027022355
            c11 = 0.00001289036
            c12 = -0.0000000024780681
            c13 = 0
            c14 = 6.5459673
        End If

        'Converted to absolute temperature (deg.R):
        dp = dp + 459.67
        ' dp ^ 0 is 1, so c9 is the constant term. Log is the natural log, matched by Exp below.
        EX = c8 * dp ^ -1 + c9 * dp ^ 0 + c10 * dp ^ 1 + c11 * dp ^ 2 + c12 * dp ^ 3 + c13 * dp ^ 4 + c14 * Log(dp)

        'Saturation partial pressure at atmospheric conditions (lbf/in^2):
        Dim Pws As Double
        Pws = Exp(EX)

        'Calculate u':

        'Barometric pressure at standard temperature and standard altitude (lbf/in^2):

        Dim u_double_prime As Double
        ' Example: 0 ft gives 14.696 psia and 5000 ft about 12.23 psia. Above about 145,000 ft the
        ' base turns negative and the result is NaN.
        u_double_prime = 14.696 * ((1 - 0.0000068754 * altitude) ^ 5.2559)


        'Absolute humidity:
        abshum1 = 0.62198 * Pws / (u_double_prime - Pws)


    End Function

End Module
