''' <summary>
''' Makes ShowHelp the event the designer wires up when the control is double-clicked.
''' </summary>
<System.ComponentModel.DefaultEvent("ShowHelp")>
Public Class ValrefenHelpButton


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Raised on click when ShowParentFormHelp is False, or when the parent form does not implement
    ''' Utilities.IShowHelp.
    ''' </summary>
    Public Event ShowHelp As EventHandler


    ''' <summary>
    ''' Indicates whether this help button should display Form-level Help that is defined by the ParentFormHelpLoadFile property of the parent form.
    ''' </summary>
    ''' <value>
    ''' True if this help button should shows Form-level Help.  
    ''' False if the ShowHelp event will be raised when the user clicks the help button.
    ''' </value>
    ''' <returns>True or False</returns>
    Public Property ShowParentFormHelp() As Boolean = True

    Private Sub picHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picHelp.Click
        If Me.ShowParentFormHelp Then
            Dim objform As Utilities.IShowHelp
            ' This is Nothing both when there is no parent form and when the form lacks IShowHelp,
            ' and both cases fall back to the ShowHelp event.
            objform = TryCast(Me.ParentForm, Utilities.IShowHelp)

            If objform Is Nothing Then
                RaiseEvent ShowHelp(Me, System.EventArgs.Empty)
            Else
                objform.ShowHelp()
            End If
        Else
            RaiseEvent ShowHelp(Me, System.EventArgs.Empty)
        End If
    End Sub

    Private Sub picHelp_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles picHelp.MouseEnter
        picHelp.Image = My.Resources.Resources.HelpButtonMouseHover
    End Sub

    Private Sub picHelp_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picHelp.MouseLeave
        picHelp.Image = My.Resources.Resources.HelpButtonNormal
    End Sub

    Private Sub picHelp_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHelp.MouseDown
        picHelp.Image = My.Resources.Resources.HelpButtonMouseDown
    End Sub

    Private Sub picHelp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picHelp.MouseUp
        ' The normal image returns on release even while the pointer is still over the button.
        picHelp.Image = My.Resources.Resources.HelpButtonNormal
    End Sub

    Private Sub picHelp_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles picHelp.MouseHover
    End Sub

    Private Sub ValrefenHelpButton_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
        ' Any anchor the host sets is replaced with bottom-right whenever a child control is
        ' added.
        Me.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
    End Sub
End Class
