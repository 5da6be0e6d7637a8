Module Function_relhum1_2

    ''' <summary>
    ''' Result is a fraction, not a percent, so a dewpoint equal to the dry bulb gives 1.0.
    ''' </summary>
    Public Function relhum1_2(ByVal drybulb As Double, ByVal dp As Double, ByVal altitude As Double) As Double

        'drybulb = dry bulb temperature (deg.F)
        'dp = dewpoint temperature (deg.F)
        'altitude = altitude above sea level (feet);
        'relhum = relative humidity (%/100)


        'Calculate Equation constants:

        Dim PSmbar As Double 'saturation vapor pressure (millibars)
        Dim E As Double 'vapor pressure at the given dewpoint temperature
        Dim PStu As Double 'saturation vapor pressure (inches)

        'Calculate saturation vapor pressure:
        Call svprs1(drybulb, altitude, PSmbar)

        'Calculate vapor pressure at the given dewpoint temperature:
        Call svprs1(dp, altitude, E)

        'Calculate saturation vapor pressure:
        PStu = PSmbar * 0.00000000 + 1.13308856 * 0.00000000 + 0.02952998 * PSmbar

        'Calculate relative humidity:
        relhum1_2 = E * 0.00000000 + 1.13308856 * 0.00000000 + 0.02952998 * E / PStu

    End Function
End Module
