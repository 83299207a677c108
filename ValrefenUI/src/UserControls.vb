''' <summary>
''' The Valrefen.UserControls help button: it shows the help topic of the ValrefenForm it is on.
''' </summary>
Public Class ValrefenHelpButton
    Inherits Valrefen.UserControls.ValrefenHelpButton
End Class

''' <summary>
''' The Valrefen.UserControls combo box, which moves the focus on once an item is chosen.
''' </summary>
Public Class ValrefenComboBox
    Inherits Valrefen.UserControls.ValrefenComboBox

    ''' <summary>
    ''' On each choice the base moves the focus on, which validates the combo box and writes the
    ''' choice to its bindings' data source; Mono's validation writes back OnValidation bindings
    ''' only, so the OnPropertyChanged ones are written here.
    ''' </summary>
    Private Sub WriteChoice(sender As Object, e As EventArgs) Handles MyBase.SelectedIndexChanged
        WriteChoice(Me)
    End Sub

    Friend Shared Sub WriteChoice(comboBox As ComboBox)
        If comboBox.SelectedItem Is Nothing Then Return
        WriteBindings(comboBox, DataSourceUpdateMode.OnPropertyChanged)
    End Sub

    ''' <summary>
    ''' Writes the control's bindings of the given update mode to their data source.
    ''' </summary>
    Friend Shared Sub WriteBindings(control As Control, mode As DataSourceUpdateMode)
        For Each b As Binding In control.DataBindings
            If b.DataSourceUpdateMode = mode Then b.WriteValue()
        Next
    End Sub
End Class

''' <summary>
''' The Valrefen.UserControls labelled combo box; DpiAware scales its label and value widths by
''' the screen's DPI factor.
''' </summary>
Public Class ValrefenLabelComboBox
    Inherits Valrefen.UserControls.ValrefenLabelComboBox

    Private Scaled As Boolean

    Public Property DpiAware As Boolean

    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        MyBase.OnHandleCreated(e)
        If Not DpiAware OrElse Scaled Then Return
        Dim factor = ControlExtensions.CalculateDpiFactor(Me)
        If factor = 1.0F Then Return
        Scaled = True
        LabelWidth = CInt(LabelWidth * factor)
        ValueWidth = CInt(ValueWidth * factor)
    End Sub

    ''' <summary>
    ''' Writes each choice back as ValrefenComboBox does.
    ''' </summary>
    Private Sub WriteChoice(sender As Object, e As EventArgs) Handles MyBase.SelectedIndexChanged
        ValrefenComboBox.WriteChoice(ComboBox)
    End Sub
End Class

''' <summary>
''' A labelled combo box on a tool strip or menu.
''' </summary>
Public Class ValrefenToolStripComboBox
    Inherits ToolStripControlHost

    Public Event SelectedIndexChanged As EventHandler

    Public Sub New()
        MyBase.New(New ValrefenLabelComboBox())
        AddHandler ComboBox.SelectedIndexChanged, Sub(sender, e) RaiseEvent SelectedIndexChanged(Me, e)
    End Sub

    ''' <summary>
    ''' The combo box takes its own keys, as ValrefenToolStripNumericTextbox does.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        Return False
    End Function

    Public ReadOnly Property ComboBox As ValrefenLabelComboBox
        Get
            Return DirectCast(Control, ValrefenLabelComboBox)
        End Get
    End Property
End Class
