' The up and down arrow steps change according to Mode. In Wrap mode the value jumps from one end
' of the range to the other. In Magnitude mode Increment is briefly set to the FloorMagnitude of
' the value and DecimalPlaces is adjusted to match. The original Increment is put back after each
' step, so callers never see the temporary value.
Imports Valrefen.Utilities

Partial Public Class ValrefenNumericUpDown : Inherits NumericUpDownCorrectReadOnly

    Public Property Mode As ValrefenNumericUpDownMode

    Public Overrides Sub DownButton()
        Dim tmpIncrement As Double
        Dim tmpNewIncrement As Double

        Select Case Mode
            Case ValrefenNumericUpDownMode.Wrap
                ' Only an exact match with Minimum wraps; any other value takes the base step,
                ' which clamps to the range.
                If Me.Value = Me.Minimum Then
                    Me.Value = Me.Maximum
                Else
                    MyBase.DownButton()
                End If

            Case ValrefenNumericUpDownMode.Magnitude
                tmpIncrement = CDbl(Increment)
                ' Going down, the step is taken from the value minus the current increment, so it
                ' is based on where the value is heading. A result of zero or less leaves the
                ' existing Increment in use.
                tmpNewIncrement = ValrefenMath.ValrefenMath.FloorMagnitude(Value - Increment)
                If tmpNewIncrement > 0 Then Increment = tmpNewIncrement
                MyBase.DownButton()
                ' At zero the decimal places follow the original increment, because the magnitude
                ' of zero gives no usable step.
                If Value = 0 Then
                    DecimalPlaces = tmpIncrement.DecimalPlaces()
                Else
                    DecimalPlaces = tmpNewIncrement.DecimalPlaces()
                End If
                Increment = tmpIncrement

            Case Else : MyBase.DownButton()
        End Select
    End Sub

    Public Overrides Sub UpButton()
        Dim tmpIncrement As Double
        Dim tmpNewIncrement As Double

        Select Case Mode
            Case ValrefenNumericUpDownMode.Wrap
                If Value = Maximum Then
                    Value = Minimum
                Else
                    MyBase.UpButton()
                End If

            Case ValrefenNumericUpDownMode.Magnitude
                tmpIncrement = CDbl(Increment)
                tmpNewIncrement = ValrefenMath.ValrefenMath.FloorMagnitude(Value)
                If tmpNewIncrement > 0 Then Increment = tmpNewIncrement
                ' Unlike DownButton, the decimal places are set before the step, from the value as
                ' it was before the click.
                If Value = 0 Then
                    DecimalPlaces = tmpIncrement.DecimalPlaces()
                Else
                    DecimalPlaces = tmpNewIncrement.DecimalPlaces()
                End If
                MyBase.UpButton()
                ' Restoring Increment keeps the user's configured step unchanged between clicks.
                Increment = tmpIncrement

            Case Else : MyBase.UpButton()
        End Select
    End Sub

End Class
