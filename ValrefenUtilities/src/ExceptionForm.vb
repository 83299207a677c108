' A dialog that displays an exception's details. One constructor fills the title and text from a
' ValrefenException, and the other fills them from plain strings. The Report button sends the held
' ValrefenException once.
Imports System.Windows.Forms

Public Class ExceptionForm

    Private Exception As ValrefenException

    Public Sub New(ex As ValrefenException)
        ' The report click reads this field. The string constructor leaves it Nothing, which is
        ' why that constructor hides the button.
        Exception = ex
        InitializeComponent()
        With Exception
            ' The title uses the product name and version only when both are filled; otherwise it
            ' falls back to the assembly name and version.
            If String.IsNullOrEmpty(.ProductName) OrElse String.IsNullOrEmpty(.ProductVersion) Then
                Text = String.Format("{0} ({1})", .AssemblyName, .AssemblyVersion)
            Else
                Text = String.Format("{0} ({1})", .ProductName, .ProductVersion)
            End If
            txtMessage.Text = .Message
            txtMessage.Text.AddLine()
            txtMessage.Text.AddLine("Exception:")
            txtMessage.Text.AddLine(.ExceptionString)
            txtMessage.Text.AddLine()
            ' The product line is added when either field is set, so a missing field prints empty,
            ' as in "Name ()".
            If Not String.IsNullOrEmpty(.ProductName) OrElse Not String.IsNullOrEmpty(.ProductVersion) Then
                txtMessage.Text.AddLine(String.Format("{0} ({1})", .ProductName, .ProductVersion))
            End If
            txtMessage.Text.AddLine(String.Format("{0} ({1})", .AssemblyName, .AssemblyVersion))
            txtMessage.Text.AddLine(.AssemblyLocation)
        End With

        ' With ReportExceptions on, ValrefenException.Show has already sent the report before this
        ' form opens, so the button is shown only when reporting is configured but automatic.
        btnReport.Visible = ValrefenExceptionInfo.Initialized AndAlso Not ValrefenExceptionInfo.ReportExceptions
    End Sub

    Public Sub New(title As String, message As String, exception As String)
        InitializeComponent()
        Text = title
        txtMessage.Text = message & vbCrLf & vbCrLf &
            "Exception:" & vbCrLf &
            exception

        btnReport.Visible = False
    End Sub

    Private Sub CloseButton_Click(sender As System.Object, e As System.EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub

    Private Sub btnReport_Click(sender As System.Object, e As System.EventArgs) Handles btnReport.Click
        ' Disabling the button first keeps a second click from sending the same report again.
        btnReport.Enabled = False
        Exception.Report()
        MessageBox.Show("The error report has been sent to Contoso Software.")
    End Sub
End Class
