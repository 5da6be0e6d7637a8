''' <summary>
''' Returns moist-air density in ideal-gas form, with T turned to Rankine, pressure from altitude in
''' psf, and humidity ratio W.
''' </summary>
Module Function_density1

    Function density1(ByVal T As Double, ByVal W As Double, ByVal altitude As Double) As Double

        Dim a As Double

        T = T + 459.67
        a = 14.696 * ((1 - 0.0000068754 * altitude) ^ 5.2559)
        'Convert to psf
        a = a * 144
        density1 = 1 / (53.34 * T * (1.0 + 1.607858 * W) / a)

    End Function

End Module
