''' <summary>
''' ComboBox that, when its selection changes while it has focus, briefly moves focus to another
''' sibling control and then takes it back.
''' </summary>
Public Class ValrefenComboBox
    Inherits System.Windows.Forms.ComboBox

    Public Overrides Property SelectedIndex() As Integer
        Get
            Return MyBase.SelectedIndex
        End Get
        Set(ByVal Value As Integer)
            MyBase.SelectedIndex = Value
        End Set
    End Property

    Protected Overrides Sub OnSelectedIndexChanged(ByVal e As System.EventArgs)

        MyBase.OnSelectedIndexChanged(e)

        'Shift focus to next control after index and fire Enter event
        If [Focused] Then
            ' Siblings are scanned in the order of the parent's Controls collection, not in tab
            ' order. Only the first one that is a tab stop, not a RadioButton, and able to take
            ' focus receives it.
            For Each o In Me.Parent.Controls

                Dim c As Control = TryCast(o, Control)
                If c IsNot Nothing Then
                    If Not c.Equals(Me) Then
                        If c.TabStop Then 'Only shift focus between Tabstop controls.
                            If Not TypeOf c Is RadioButton Then
                                If c.CanFocus AndAlso c.CanSelect Then
                                    Debug.Print("ValrefenComboBox_OnSelectedIndexChanged:  " & c.Name)
                                    c.Focus()
                                    Exit For
                                End If
                            End If
                        End If
                    End If

                End If
            Next
            ' This runs whether or not a sibling was found, so focus comes back to this combo box.
            MyBase.Focus()
        End If
    End Sub


End Class
