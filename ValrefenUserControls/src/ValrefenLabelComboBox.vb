' A label sits to the left of a combo box on one row, and the control sizes itself to fit them.
' The Label, LabelVisible, LabelWidth and ValueWidth setters and the control's own SizeChanged all
' end in LayoutControls, which places both children and sets this control's width and height. The
' combo box's SelectedIndexChanged is validated and then raised again by this control. A nested
' designer adds the combo box's text baseline as a snap line, so the whole control can line up
' with other text in the forms designer.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design

<Designer(GetType(ValrefenLabelComboBox.CustomDesigner))> _
Partial Public Class ValrefenLabelComboBox

Public Property Label() As String
    Get
        Return lblLabel.Text
    End Get
    Set(value As String)
        lblLabel.Text = value
    End Set
End Property

''' <summary>
''' Starts False, so LayoutControls hides the label until LabelVisible is set to True, even if the
''' label was visible in the designer.
''' </summary>
Dim _LabelVisible As Boolean
Public Property LabelVisible() As Boolean
    Get
        Return _LabelVisible
    End Get
    Set(value As Boolean)
        _LabelVisible = value
        lblLabel.Visible = _LabelVisible
        LayoutControls()
    End Set
End Property

Public Property LabelWidth() As Integer
    Get
        Return lblLabel.Width
    End Get
    Set(ByVal value As Integer)
        lblLabel.Width = value
        LayoutControls()
    End Set
End Property

Public Property ValueWidth() As Integer
    Get
        Return ComboBox.Width
    End Get
    Set(value As Integer)
        ComboBox.Width = value
        LayoutControls()
    End Set
End Property


Private Sub ValrefenLabelCombobox_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.SizeChanged
    LayoutControls()
End Sub

Public Sub LayoutControls()
    Static pvtValueWidth As Integer?
    If pvtValueWidth IsNot Nothing Then ComboBox.Width = pvtValueWidth

    lblLabel.Visible = LabelVisible
    ComboBox.Top = 0
    ' The control's height follows the combo box, whose height depends on its font, so the label
    ' cannot make the row taller.
    Me.Height = ComboBox.Height

    ' Example: with a label 80 wide and a combo box 120 wide, a visible label gives a total width
    ' of 200 with the combo box at Left 80; a hidden label gives 120 with the combo box at Left 0.
    Dim cbxWidth As Integer = ComboBox.Width
    If LabelVisible Then
        cbxWidth += lblLabel.Width
    End If

    lblLabel.Left = 0
    If LabelVisible Then
        ComboBox.Left = lblLabel.Width
    Else
        ComboBox.Left = 0
    End If

    ' Setting Width or Height raises SizeChanged, which runs LayoutControls again; that second
    ' pass computes the same sizes, so no further change event follows.
    Me.Width = cbxWidth
End Sub

#Region " AutoSelect Events and Handlers "
Public Event SelectedIndexChanged As EventHandler
Private Sub ComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBox.SelectedIndexChanged
    Me.ValidateChildren() ' Makes sure that any containing boxes update their dynamic values
    ' The sender passed on is the inner ComboBox, not this control.
    RaiseEvent SelectedIndexChanged(sender, e)
End Sub
#End Region

Public Class CustomDesigner : Inherits ControlDesigner
    Public Overrides ReadOnly Property SnapLines As System.Collections.IList
        Get
            Dim snapLineList As IList = MyBase.SnapLines
            Dim valrefenLCB As ValrefenLabelComboBox = TryCast(Me.Control, ValrefenLabelComboBox)
            If valrefenLCB Is Nothing Then Return snapLineList

            ' A temporary designer for the inner combo box is created, initialized and disposed
            ' each time SnapLines is read.
            Dim childDesigner As IDesigner = TypeDescriptor.CreateDesigner(valrefenLCB.ComboBox, GetType(IDesigner))
            If childDesigner IsNot Nothing Then
                childDesigner.Initialize(valrefenLCB.ComboBox)
                Using designer As IDisposable = childDesigner
                    Dim vertDesigner As ControlDesigner = TryCast(childDesigner, ControlDesigner)
                    If vertDesigner IsNot Nothing Then
                        For Each vertLine As System.Windows.Forms.Design.Behavior.SnapLine In vertDesigner.SnapLines
                            If vertLine.SnapLineType = System.Windows.Forms.Design.Behavior.SnapLineType.Baseline Then
                                ' Only the first baseline is copied, and its offset is moved by
                                ' ComboBox.Top into this control's coordinates.
                                snapLineList.Add(New System.Windows.Forms.Design.Behavior.SnapLine(System.Windows.Forms.Design.Behavior.SnapLineType.Baseline, vertLine.Offset + valrefenLCB.ComboBox.Top, vertLine.Filter, vertLine.Priority))
                                Exit For
                            End If
                        Next
                    End If
                End Using
            End If
            Return snapLineList
        End Get
    End Property
End Class

End Class
