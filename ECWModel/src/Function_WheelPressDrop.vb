''' <summary>
''' Returns the wheel pressure drop as velocity times a coefficient linear in depth, with slope and
''' offset picked by flute code: E, N or any other.
''' </summary>
Module Function_WheelPressDrop

    Public Function WheelPressDrop(ByVal Velocity As Double, ByVal Depth As Double, ByVal Flute As String) As Double
        If Flute = "E" Then 'E flute
            WheelPressDrop = (0.000306 * Depth + 0.000065) * Velocity
        ElseIf Flute = "N" Then
            WheelPressDrop = (0.000152 * Depth + 0.00011) * Velocity
        Else 'standard flute
            WheelPressDrop = (0.000055 * Depth + 0.000015) * Velocity
        End If
    End Function

End Module
