''' <summary>
''' A tool strip button that can be data-bound (DataBindings).
''' </summary>
Public Class ValrefenToolStripButton
    Inherits ToolStripButton
    Implements IBindableComponent


    Public ReadOnly Property DataBindings As New ControlBindingsCollection(Me) Implements IBindableComponent.DataBindings
    Public Property BindingContext As New BindingContext() Implements IBindableComponent.BindingContext
End Class

''' <summary>
''' A data-bindable menu item. An OptionMode item is one of a set of options: checking it unchecks
''' the other OptionMode items of its menu. A ChildMode item is an option of a
''' ValrefenToolStripSplitButton, which takes its image and text when it is clicked.
''' </summary>
Public Class ValrefenToolStripMenuItem
    Inherits ToolStripMenuItem
    Implements IBindableComponent


    Public Property ChildMode As Boolean
    Public Property OptionMode As Boolean

    Public ReadOnly Property DataBindings As New ControlBindingsCollection(Me) Implements IBindableComponent.DataBindings
    Public Property BindingContext As New BindingContext() Implements IBindableComponent.BindingContext

    Protected Overrides Sub OnClick(e As EventArgs)
        If OptionMode Then Checked = True
        MyBase.OnClick(e)
    End Sub

    Protected Overrides Sub OnCheckedChanged(e As EventArgs)
        If OptionMode AndAlso Checked AndAlso Owner IsNot Nothing Then
            For Each item In Owner.Items.OfType(Of ValrefenToolStripMenuItem)()
                If item IsNot Me AndAlso item.OptionMode Then item.Checked = False
            Next
        End If
        MyBase.OnCheckedChanged(e)
    End Sub
End Class

''' <summary>
''' A data-bindable split button. In OnOffOption mode a click on the button switches Checked; in
''' Options mode it opens the drop-down. A ChildMode item clicked in the drop-down gives the button
''' its image (SyncronizeImage) and text (SyncronizeText).
''' </summary>
Public Class ValrefenToolStripSplitButton
    Inherits ToolStripSplitButton
    Implements IBindableComponent

    Public Enum Mode
        Normal
        OnOffOption
        Options
    End Enum

    Private _Checked As Boolean

    Public Event CheckedChanged As EventHandler

    Public Property ButtonMode As Mode
    Public Property HighResolutionImage As Image
    Public Property SyncronizeImage As Boolean
    Public Property SyncronizeText As Boolean

    Public Property Checked As Boolean
        Get
            Return _Checked
        End Get
        Set(value As Boolean)
            If _Checked = value Then Return
            _Checked = value
            Invalidate()
            RaiseEvent CheckedChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Public ReadOnly Property DataBindings As New ControlBindingsCollection(Me) Implements IBindableComponent.DataBindings
    Public Property BindingContext As New BindingContext() Implements IBindableComponent.BindingContext

    Protected Overrides Sub OnButtonClick(e As EventArgs)
        Select Case ButtonMode
            Case Mode.OnOffOption : Checked = Not Checked
            Case Mode.Options : ShowDropDown()
        End Select
        MyBase.OnButtonClick(e)
    End Sub

    Protected Overrides Sub OnDropDownItemClicked(e As ToolStripItemClickedEventArgs)
        Dim item = TryCast(e.ClickedItem, ValrefenToolStripMenuItem)
        If item IsNot Nothing AndAlso item.ChildMode Then
            If SyncronizeImage Then Image = item.Image
            If SyncronizeText Then Text = item.Text
            Owner?.PerformLayout()
        End If
        MyBase.OnDropDownItemClicked(e)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        If Checked Then
            Dim bounds = ButtonBounds
            bounds.Width -= 1 : bounds.Height -= 1
            e.Graphics.DrawRectangle(SystemPens.Highlight, bounds)
        End If
    End Sub
End Class

''' <summary>
''' The tool strip renderer of the viewers: flat, square-edged, in the light blue-grey of the
''' Visual Studio 2010 tool bars.
''' </summary>
Public Class ValrefenToolStripRendererVisualStudio2010
    Inherits ToolStripProfessionalRenderer

    Public Sub New()
        MyBase.New(New VisualStudio2010ColorTable())
        RoundedEdges = False
    End Sub

    Private Class VisualStudio2010ColorTable
        Inherits ProfessionalColorTable

        Public Overrides ReadOnly Property ToolStripGradientBegin As Color
            Get
                Return Color.FromArgb(188, 199, 216)
            End Get
        End Property
        Public Overrides ReadOnly Property ToolStripGradientMiddle As Color
            Get
                Return Color.FromArgb(188, 199, 216)
            End Get
        End Property
        Public Overrides ReadOnly Property ToolStripGradientEnd As Color
            Get
                Return Color.FromArgb(188, 199, 216)
            End Get
        End Property
        Public Overrides ReadOnly Property ButtonSelectedHighlight As Color
            Get
                Return Color.FromArgb(255, 252, 244)
            End Get
        End Property
    End Class
End Class
