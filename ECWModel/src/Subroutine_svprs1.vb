Module Subroutine_svprs1

    ''' <summary>
    ''' Saturation vapor pressure in millibars at T (°F): over ice below 32 °F and over water from
    ''' 32 °F, with the coefficients of abshum1. The altitude does not change it.
    ''' </summary>
    Public Sub svprs1(ByVal T As Double, ByVal altitude As Double, ByRef P As Double)

        'Converted to absolute temperature (deg.R):
        Dim R As Double = T + 459.67

        If T < 32.0 Then
            P = Math.Exp(-10214.165 / R - 4.8932428 - 0.0053765794 * R + 1.9202377E-07 * R ^ 2 + 3.5575832E-10 * R ^ 3 - 9.0344688E-14 * R ^ 4 + 4.1635019 * Math.Log(R))
        Else
            P = Math.Exp(-10440.397 / R - 11.29465 - 0.027022355 * R + 1.289036E-05 * R ^ 2 - 2.4780681E-09 * R ^ 3 + 6.5459673 * Math.Log(R))
        End If

        'lbf/in^2 to millibars:
        P = P * 68.94757

    End Sub

End Module
