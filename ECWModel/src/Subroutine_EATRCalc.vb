''' <summary>
''' Finds EATR from a comma-separated table read from EATR.mdl through file number 1. Rows are keyed
''' by DeltaP = dpPurge − dpSA in the first field, and columns 1 to 4 serve wheel depths 2, 4, 6 and
''' 12. Inside ±8 (±1 for depth 2) and outside override, the file is scanned forward to an exact row
''' when DeltaP is whole or 0.5; otherwise it stops at the lower neighbour and takes the next row as
''' the upper one, so rows must be ascending. Example: DeltaP 2.3 uses rows 2 and 3, giving L + 0.3
''' × (U − L), rounded to one decimal as text. Depth 2 beyond ±1 gives "NC", override gives "N/A",
''' and any other case leaves EATR unchanged.
''' </summary>
Module Subroutine_EATRCalc

    Public Sub EATR_Calc(ByRef EATR As String, ByVal dpPurge As Double, ByVal dpSA As Double, ByVal WhlDiam As Double, ByVal WhlDepth As Double, ByVal isInOverride As Boolean)

        Dim FileName As String = "EATR.mdl"
        FileOpen(1, FileName, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        Dim Fields() As String = LineInput(1).Split(","c)
        Dim EATRValue As Double
        Dim DeltaP As Double = dpPurge - dpSA
        Dim Rounded As Double
        Dim Column As Double

        If (Not (WhlDepth = 2) And DeltaP >= -8 And DeltaP <= 8 Or WhlDepth = 2 And DeltaP >= -1 And DeltaP <= 1) And Not isInOverride Then

            Rounded = Math.Round(DeltaP)

            'Column of the table for the wheel depth
            Select Case WhlDepth
                Case 2
                    Column = 1
                Case 4
                    Column = 2
                Case 6
                    Column = 3
                Case 12
                    Column = 4
            End Select

            If Rounded = DeltaP Or DeltaP = 0.5 Then

                Do Until CDbl(Fields(0)) = DeltaP
                    Fields = LineInput(1).Split(","c)
                Loop
                EATRValue = CDbl(Fields(Column))

                EATR = Format(Math.Round(EATRValue, 1), "")

            Else

                'Interpolate between the two nearest rows of the table
                Dim Lower As Double
                Dim Upper As Double

                If Rounded > DeltaP And DeltaP < 1 And DeltaP > 0.5 Then
                    Lower = 0.5
                    Upper = 1
                ElseIf Rounded > DeltaP Then
                    Lower = Rounded - 1
                    Upper = Rounded
                ElseIf Rounded < DeltaP And DeltaP < 0.5 And DeltaP > 0 Then
                    Lower = 0
                    Upper = 0.5
                Else
                    Lower = Rounded
                    Upper = Rounded + 1
                End If

                Do Until CDbl(Fields(0)) = Lower
                    Fields = LineInput(1).Split(","c)
                Loop

                Dim LowerValue As Double = CDbl(Fields(Column))
                Fields = LineInput(1).Split(","c)
                Dim UpperValue As Double = CDbl(Fields(Column))

                EATRValue = (UpperValue - LowerValue) * ((DeltaP - Lower) / (Upper - Lower)) + LowerValue
                EATR = Format(Math.Round(EATRValue, 1), "")

            End If

        ElseIf WhlDepth = 2 And (DeltaP < -1 Or DeltaP > 1) And Not isInOverride Then
            EATR = "NC"
        ElseIf isInOverride Then
            EATR = "N/A"
        End If

        FileClose(1)

    End Sub

End Module
