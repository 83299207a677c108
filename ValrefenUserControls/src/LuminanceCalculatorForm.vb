' Converts between lumens per square foot, per square metre, per linear foot and per linear metre
' and a luminance in candela per square metre, with a linear width in feet or metres for the
' per-length values. Each lumens box computes LuminanceValue and writes it to the luminance box,
' whose handler then refills the other lumens boxes. skipUpdate stops those writes from firing the
' handlers again, and the per-box Active flags keep the box being typed in from being overwritten.
' Width and luminance are saved at Load and on OK, and are restored when the form closes without
' OK.
Imports Valrefen.Utilities

Public Class LuminanceCalculatorForm
    Inherits Utilities.ValrefenForm(Of LuminanceCalculatorFormSettings)
    ''' <summary>
    ''' Starting width is 0.5 m held in feet; the metre field is derived from it on Load.
    ''' </summary>
    Private lumensLinearWidthFtValue As Double = ValrefenUnitConversion.ToFeet(0.5, ValrefenUnitType.Meter)
    Private lumensLinearWidthMValue As Double
    ''' <summary>
    ''' Each Active flag is set only while its own lumens box is driving a recalculation, so the
    ''' luminance handler skips rewriting that box.
    ''' </summary>
    Private lumensSqFtActive As Boolean
    Private lumensSqMActive As Boolean
    Private lumensLnFtActive As Boolean
    Private lumensLnMActive As Boolean
    ''' <summary>
    ''' While True, every TextChanged handler returns at once, so programmatic writes do not cascade
    ''' into further recalculation.
    ''' </summary>
    Private skipUpdate As Boolean
    ''' <summary>
    ''' Snapshots restored by ResetLuminanceValues; taken on Load and again on a valid OK.
    ''' </summary>
    Private previousLuminanceValue As Double
    Private previousLumensLinearWidthFtValue As Double
    Public Property LuminanceValue As Double

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The luminance passed in is shown on Load; zero or less starts every box at "0".
    ''' </summary>
    Public Sub New(ByVal luminanceValue As Double, info As Utilities.ValrefenSettingsProviderInfo, help As Utilities.ValrefenHelpTopicProvider)
        MyBase.New(info, help)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.LuminanceValue = luminanceValue
    End Sub


    Private Sub LuminanceCalc_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '   Load Initial Values
        Me.txtLinearWidthFt.Text = LumCalcRoundSysRes(lumensLinearWidthFtValue)
        lumensLinearWidthMValue = ValrefenUnitConversion.ToMeters(lumensLinearWidthFtValue, ValrefenUnitType.Foot)
        Me.txtLinearWidthM.Text = LumCalcRoundSysRes(lumensLinearWidthMValue)

        ' Writing the luminance box fires its handler, which fills all four lumens boxes and
        ' re-reads LuminanceValue from the three-decimal text.
        If Me.LuminanceValue > 0 Then
            Me.txtLuminanceCdPerSqM.Text = LumCalcRoundSysRes(Me.LuminanceValue)

        Else

            ' Suppresses handlers so the zero texts do not trigger conversions or divide by the
            ' width.
            skipUpdate = True

            Me.txtLumensPerSqFt.Text = "0"
            Me.txtLumensPerSqM.Text = "0"
            Me.txtLumensPerLinearFt.Text = "0"
            Me.txtLumensPerLinearM.Text = "0"
            Me.txtLuminanceCdPerSqM.Text = "0"

            skipUpdate = False

        End If

        previousLuminanceValue = Me.LuminanceValue
        previousLumensLinearWidthFtValue = lumensLinearWidthFtValue

    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) _
        Handles Me.FormClosing

        ' Any close other than OK, including an OK press that failed validation, rolls values back
        ' to the last snapshot.
        If Me.DialogResult <> Windows.Forms.DialogResult.OK Then Me.ResetLuminanceValues()

        Me.Hide()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click

        ' Validation checks only the luminance text; invalid input sets Cancel, so closing
        ' restores the previous values.
        If String.IsNullOrEmpty(Me.txtLuminanceCdPerSqM.Text) OrElse Not IsNumeric(Me.txtLuminanceCdPerSqM.Text) OrElse CDbl(Me.txtLuminanceCdPerSqM.Text) < 0 Then

            MessageBox.Show("Luminance must be >= 0.", "Luminance Calculator", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.DialogResult = DialogResult.Cancel

        Else

            ' Saving the snapshot here makes the accepted values the new baseline for a later
            ' cancel.
            previousLumensLinearWidthFtValue = lumensLinearWidthFtValue
            previousLuminanceValue = Me.LuminanceValue

            Me.DialogResult = DialogResult.OK
        End If

    End Sub

    Private Sub txtLumensPerSqFt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLumensPerSqFt.TextChanged

        If Not skipUpdate Then

            lumensSqFtActive = True

            Try
                ' Luminance is the entry divided by π and multiplied by 10.7584. Non-numeric or
                ' empty text fails the implicit Double conversion and lands in the Catch.
                Me.LuminanceValue = Me.txtLumensPerSqFt.Text / (Math.PI) * 10.7584
                ' This write triggers the luminance handler, which updates the other three lumens
                ' boxes but not this one.
                Me.txtLuminanceCdPerSqM.Text = LumCalcRoundSysRes(Me.LuminanceValue)
            Catch ex As Exception
                MsgBox("Invalid value: Entry must be numeric. Please try again.")
                txtLumensPerSqFt.Focus()
            End Try

            lumensSqFtActive = False

        End If

    End Sub

    Private Sub txtLumensPerSqM_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLumensPerSqM.TextChanged
        If Not skipUpdate Then
            lumensSqMActive = True

            Try
                ' Example: 100 gives 100/π, shown as "31.831"; the handler then writes about
                ' "9.295" per square foot and, at a 0.5 m width, about "50.000" per linear metre.
                Me.LuminanceValue = Me.txtLumensPerSqM.Text / (Math.PI)
                Me.txtLuminanceCdPerSqM.Text = LumCalcRoundSysRes(Me.LuminanceValue)
            Catch ex As Exception
                MsgBox("Invalid value: Entry must be numeric. Please try again.")
                txtLumensPerSqM.Focus()
            End Try

            lumensSqMActive = False
        End If

    End Sub

    Private Sub txtLumensPerLinearFt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLumensPerLinearFt.TextChanged

        If Not skipUpdate Then
            lumensLnFtActive = True

            Try
                ' A zero or negative width leaves the luminance unchanged rather than dividing by
                ' it.
                If lumensLinearWidthFtValue > 0 Then
                    Me.LuminanceValue = Me.txtLumensPerLinearFt.Text / (Math.PI) * 10.7584 / lumensLinearWidthFtValue
                    Me.txtLuminanceCdPerSqM.Text = LumCalcRoundSysRes(Me.LuminanceValue)
                End If
            Catch ex As Exception
                MsgBox("Invalid value: Entry must be numeric. Please try again.")
                txtLumensPerLinearFt.Focus()
            End Try

            lumensLnFtActive = False

        End If

    End Sub

    Private Sub txtLumensPerLinearM_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLumensPerLinearM.TextChanged

        If Not skipUpdate Then
            lumensLnMActive = True

            Try
                If lumensLinearWidthMValue > 0 Then
                    Me.LuminanceValue = Me.txtLumensPerLinearM.Text / (Math.PI) / lumensLinearWidthMValue
                    Me.txtLuminanceCdPerSqM.Text = LumCalcRoundSysRes(Me.LuminanceValue)
                End If
            Catch ex As Exception
                MsgBox("Invalid value: Entry must be numeric. Please try again.")
                txtLumensPerLinearM.Focus()
            End Try

            lumensLnMActive = False
        End If

    End Sub

    Private Sub txtLinearWidthFt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLinearWidthFt.TextChanged

        If Not skipUpdate Then
            'if value has changed
            If LumCalcRoundSysRes(lumensLinearWidthFtValue) <> Me.txtLinearWidthFt.Text Then
                Try
                    lumensLinearWidthFtValue = Me.txtLinearWidthFt.Text
                    lumensLinearWidthMValue = ValrefenUnitConversion.ToMeters(lumensLinearWidthFtValue, ValrefenUnitType.Foot)
                    Me.txtLinearWidthM.Text = LumCalcRoundSysRes(lumensLinearWidthMValue)

                    'update luminance
                    If lumensLinearWidthFtValue > 0 Then
                        ' Luminance is recomputed from the per-linear-foot entry over the new
                        ' width. The luminance handler then rewrites the per-linear-metre box for
                        ' that width.
                        Me.LuminanceValue = Me.txtLumensPerLinearFt.Text / (Math.PI) * 10.7584 / lumensLinearWidthFtValue
                        Me.txtLuminanceCdPerSqM.Text = LumCalcRoundSysRes(Me.LuminanceValue)
                    End If

                Catch ex As Exception
                    MsgBox("Invalid value: Entry must be numeric. Please try again.")
                    txtLinearWidthFt.Focus()
                End Try
            End If
        End If

    End Sub

    Private Sub txtLinearWidthM_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLinearWidthM.TextChanged

        If Not skipUpdate Then
            'if value has changed
            If LumCalcRoundSysRes(lumensLinearWidthMValue) <> Me.txtLinearWidthM.Text Then
                Try
                    lumensLinearWidthMValue = Me.txtLinearWidthM.Text
                    lumensLinearWidthFtValue = ValrefenUnitConversion.ToFeet(lumensLinearWidthMValue, ValrefenUnitType.Meter)
                    Me.txtLinearWidthFt.Text = LumCalcRoundSysRes(lumensLinearWidthFtValue)

                    'update luminance
                    If lumensLinearWidthMValue > 0 Then
                        Me.LuminanceValue = Me.txtLumensPerLinearM.Text / (Math.PI) / lumensLinearWidthMValue
                        Me.txtLuminanceCdPerSqM.Text = LumCalcRoundSysRes(Me.LuminanceValue)
                    End If

                Catch ex As Exception
                    MsgBox("Invalid value: Entry must be numeric. Please try again.")
                    txtLinearWidthM.Focus()
                End Try
            End If
        End If

    End Sub

    Private Sub txtLuminanceCdSqM_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLuminanceCdPerSqM.TextChanged

        If Not skipUpdate Then
            Try
                ' LuminanceValue takes the parsed, three-decimal text, so it keeps only the
                ' displayed precision.
                Me.LuminanceValue = Me.txtLuminanceCdPerSqM.Text
                ' Raised before writing the lumens boxes, so their handlers do not recompute
                ' luminance back from rounded values.
                skipUpdate = True
                If Not lumensSqFtActive Then Me.txtLumensPerSqFt.Text = LumCalcRoundSysRes(Me.LuminanceValue * (Math.PI) / 10.7584)
                If Not lumensSqMActive Then Me.txtLumensPerSqM.Text = LumCalcRoundSysRes(Me.LuminanceValue * (Math.PI))
                If Not lumensLnFtActive Then Me.txtLumensPerLinearFt.Text = LumCalcRoundSysRes(Me.LuminanceValue * (Math.PI) / 10.7584 * lumensLinearWidthFtValue)
                If Not lumensLnMActive Then Me.txtLumensPerLinearM.Text = LumCalcRoundSysRes(Me.LuminanceValue * (Math.PI) * lumensLinearWidthMValue)
                skipUpdate = False

            Catch ex As Exception
                MessageBox.Show("Entry must be numeric. Please try again.", "Invalid value", MessageBoxButtons.OK)
                Me.txtLuminanceCdPerSqM.Focus()
            End Try

        End If

    End Sub

    Private Shared Function LumCalcRoundSysRes(ByVal value As Double) As String
        ' Three decimals; this string is used both for display and for the width change tests.
        Return FormatNumber(value, 3)
    End Function

    Private Sub ResetLuminanceValues()
        ' The fields are restored before their texts are written, so the width handlers see
        ' matching values and skip recalculation.
        Me.LuminanceValue = previousLuminanceValue
        lumensLinearWidthFtValue = previousLumensLinearWidthFtValue
        Me.txtLinearWidthFt.Text = LumCalcRoundSysRes(lumensLinearWidthFtValue)
        lumensLinearWidthMValue = ValrefenUnitConversion.ToMeters(lumensLinearWidthFtValue, ValrefenUnitType.Foot)
        Me.txtLinearWidthM.Text = LumCalcRoundSysRes(lumensLinearWidthMValue)
    End Sub
End Class
