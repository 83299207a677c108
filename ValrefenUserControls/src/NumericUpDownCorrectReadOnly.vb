''' <summary>
''' A NumericUpDown whose ReadOnly also holds for the up and down buttons and arrow keys: the
''' plain control only stops typing and still steps the value.
''' </summary>
Public Class NumericUpDownCorrectReadOnly
    Inherits NumericUpDown

    Public Overrides Sub UpButton()
        If Not Me.ReadOnly Then MyBase.UpButton()
    End Sub

    Public Overrides Sub DownButton()
        If Not Me.ReadOnly Then MyBase.DownButton()
    End Sub
End Class
