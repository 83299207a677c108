' Dialog that shows a settings object of type T in a property grid. It can offer a reset that
' swaps in a new default instance and raises SettingsResetToDefaults. Its base form persists its
' own GeneralFormSettings, apart from T.
Imports System.ComponentModel
Imports Valrefen.Utilities

Public Class ValrefenSettingsForm(Of T As New)
    Inherits ValrefenForm(Of GeneralFormSettings)

    Public Event SettingsResetToDefaults As EventHandler

    Public Property Settings As T
        Get
            Return _Settings
        End Get
        Set(ByVal value As T)
            _Settings = value
            ' Setting the object through this property keeps the grid showing the current
            ' instance.
            prpSettings.SelectedObject = _Settings
        End Set
    End Property
    Private _Settings As T

    Sub New(ByVal title As String, ByVal settings As T, ByVal allowResetToDefaults As Boolean, ByVal useCloseButton As Boolean, ByVal info As ValrefenSettingsProviderInfo, ByVal help As ValrefenHelpTopicProvider)
        MyBase.New(info, help)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        ' publish settings
        Me.Text = title
        Me.Settings = settings
        btnResetToDefaults.Visible = allowResetToDefaults

        ' In close mode OK is hidden, so the relabeled Cancel button is the only way to dismiss
        ' the dialog.
        If useCloseButton Then
            btnOk.Visible = False
            btnCancel.Text = "Close"
        End If

    End Sub

    Private Sub btnResetToDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResetToDefaults.Click
        ' The As New constraint permits this; assigning through the property refreshes the grid
        ' before handlers see the event.
        Me.Settings = New T()
        RaiseEvent SettingsResetToDefaults(Me, EventArgs.Empty)
    End Sub
End Class
