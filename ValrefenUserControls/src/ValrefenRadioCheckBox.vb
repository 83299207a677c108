' A CheckBox keeps its usual checked behaviour but paints itself as a radio button. The mouse
' handlers keep two flags, Hot and Pressed, and call Invalidate when they change. OnPaint combines
' these flags with Enabled and Checked to pick a RadioButtonState, then draws the glyph and the
' text with RadioButtonRenderer.
Imports System.Drawing
Imports System.Windows.Forms
Imports Valrefen.Utilities

Public Class ValrefenRadioCheckBox : Inherits CheckBox

#Region " Custom Drawing "

    ''' <summary>
    ''' Hot is set while the pointer is over the control, and during a press it follows the
    ''' pointer's position.
    ''' </summary>
    Private Hot As Boolean
    ''' <summary>
    ''' Pressed stays True from MouseDown until MouseUp.
    ''' </summary>
    Private Pressed As Boolean

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Only the background is painted by the base class. The base OnPaint is skipped so that no
        ' check box glyph appears under the radio glyph.
        MyBase.OnPaintBackground(e)
        Dim state As System.Windows.Forms.VisualStyles.RadioButtonState = GetVisualState()
        Dim bounds As Rectangle = Me.ClientRectangle
        ' Focused is passed as False, so no focus rectangle is drawn. The glyph sits at the client
        ' origin.
        System.Windows.Forms.RadioButtonRenderer.DrawRadioButton(e.Graphics, Me.ClientRectangle.Location, TextRectangle(state), Me.Text, Me.Font, False, state)
    End Sub

    Private Function TextRectangle(ByVal state As System.Windows.Forms.VisualStyles.RadioButtonState) As Rectangle
        TextRectangle = New Rectangle
        Using g As Graphics = Me.CreateGraphics
            ' The text starts just right of the glyph and is narrowed by the glyph's width. It is
            ' moved up 2 pixels, and a new Graphics is created on every paint to measure the
            ' glyph.
            TextRectangle.X = Me.ClientRectangle.X + RadioButtonRenderer.GetGlyphSize(g, state).Width
            TextRectangle.Y = Me.ClientRectangle.Y - 2
            TextRectangle.Width = Me.ClientRectangle.Width - RadioButtonRenderer.GetGlyphSize(g, state).Width
            TextRectangle.Height = Me.ClientRectangle.Height
        End Using
        Return TextRectangle
    End Function

    ''' <summary>
    ''' When disabled, Hot and Pressed are ignored. A press without hover maps to the Hot state, not
    ''' Pressed. For example, Checked and Pressed with the pointer dragged off gives CheckedHot.
    ''' </summary>
    Private Function GetVisualState() As System.Windows.Forms.VisualStyles.RadioButtonState
        If Me.Enabled = True Then
            If Checked Then
                If Hot Then
                    If Pressed Then
                        Return VisualStyles.RadioButtonState.CheckedPressed
                    Else
                        Return VisualStyles.RadioButtonState.CheckedHot
                    End If
                Else
                    If Pressed Then
                        Return VisualStyles.RadioButtonState.CheckedHot
                    Else
                        Return VisualStyles.RadioButtonState.CheckedNormal
                    End If
                End If
            Else
                If Hot Then
                    If Pressed Then
                        Return VisualStyles.RadioButtonState.UncheckedPressed
                    Else
                        Return VisualStyles.RadioButtonState.UncheckedHot
                    End If
                Else
                    If Pressed Then
                        Return VisualStyles.RadioButtonState.UncheckedHot
                    Else
                        Return VisualStyles.RadioButtonState.UncheckedNormal
                    End If
                End If
            End If
        Else
            If Checked Then
                Return VisualStyles.RadioButtonState.CheckedDisabled
            Else
                Return VisualStyles.RadioButtonState.UncheckedDisabled
            End If
        End If
    End Function

    Private Sub ValrefenRadioCheckBox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        Hot = True
        Me.Invalidate()
    End Sub

    Private Sub ValrefenRadioCheckBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        Hot = False
        Me.Invalidate()
    End Sub

    Private Sub ValrefenRadioCheckBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Pressed = True
        Me.Invalidate()
    End Sub

    Private Sub ValrefenRadioCheckBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        Pressed = False
        Me.Invalidate()
    End Sub

    Private Sub ValrefenRadioCheckBox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' Only during a press does movement change Hot, using the pointer-in-bounds helper, and
        ' the control repaints only when Hot actually flips.
        If Pressed Then
            Dim hotBefore As Boolean = Hot
            Hot = Me.IsMouseWithinControlBounds()
            If hotBefore <> Hot Then
                Me.Invalidate()
            End If
        End If
    End Sub

#End Region

End Class
