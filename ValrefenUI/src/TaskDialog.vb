''' <summary>
''' The result of TaskDialog.Show: the id of the button that closed it. Buttons are numbered in
''' the order they are given, from 1000, so the first is both Button1000 and CommandLink1.
''' </summary>
Public Enum TaskDialogResult
    ''' <summary>
    ''' Stays the result when the dialog closes without any button being pressed, because the form's
    ''' Tag starts out as None and nothing overwrites it.
    ''' </summary>
    None = 0
    ''' <summary>
    ''' Only the fallback OK button that Show adds sets this result, and Show adds that button only
    ''' when no TaskDialogButton is among the items.
    ''' </summary>
    Ok = 1
    Button1000 = 1000
    CommandLink1 = 1000
    CommandLink2 = 1001
    ''' <summary>
    ''' A fourth or later button gets 1003 and upward from the count in Show; those values have no
    ''' named member here but still come back from Show as TaskDialogResult.
    ''' </summary>
    CommandLink3 = 1002
End Enum

''' <summary>
''' GetIconImage maps None, and any value it does not list, to no picture.
''' </summary>
Public Enum TaskDialogIcon
    None
    Info
    TaskDialogIconWarning
    TaskDialogIconError
End Enum

Public NotInheritable Class TaskDialogItem
    ''' <summary>
    ''' Instruction shows the primary text as the dialog's main instruction (large, blue);
    ''' Message shows it as plain bold text.
    ''' </summary>
    Public Enum ItemMode
        Instruction
        Message
    End Enum

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Each call makes a new bitmap from the matching system icon, so the picture box or button
    ''' that receives it holds its own copy.
    ''' </summary>
    Friend Shared Function GetIconImage(icon As TaskDialogIcon) As Image
        Select Case icon
            Case TaskDialogIcon.Info : Return SystemIcons.Information.ToBitmap()
            Case TaskDialogIcon.TaskDialogIconWarning : Return SystemIcons.Warning.ToBitmap()
            Case TaskDialogIcon.TaskDialogIconError : Return SystemIcons.Error.ToBitmap()
            Case Else : Return Nothing
        End Select
    End Function
End Class

''' <summary>
''' An item of a TaskDialog: a label or a button, laid out top to bottom.
''' </summary>
Public MustInherit Class TaskDialogItemBase
    Inherits UserControl

    ''' <summary>
    ''' The same default as TaskDialog.MaximumWidth; Show overwrites it with the dialog's value for
    ''' every item before layout.
    ''' </summary>
    Private _MaximumWidth As Integer = 600

    Protected Sub New()
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        BackColor = Color.White
    End Sub

    Public Property MaximumWidth As Integer
        Get
            Return _MaximumWidth
        End Get
        Set(value As Integer)
            _MaximumWidth = value
            ' The setter lays the item out again, so a changed width takes effect at once, even
            ' after the item is already on a form.
            LayoutItem()
        End Set
    End Property

    ''' <summary>
    ''' Each derived item places its child controls from Padding and MaximumWidth; every setter that
    ''' changes the content calls this.
    ''' </summary>
    Protected MustOverride Sub LayoutItem()
End Class

''' <summary>
''' A text item: an optional icon or image, a primary text and a secondary text below it.
''' </summary>
Public Class TaskDialogLabel
    Inherits TaskDialogItemBase

    ''' <summary>
    ''' The picture box stays hidden until LayoutItem finds an image or an icon to show.
    ''' </summary>
    Private ReadOnly picImage As New PictureBox With {.SizeMode = PictureBoxSizeMode.Zoom, .Size = New Size(32, 32), .Visible = False}
    Private ReadOnly lblPrimary As New Label With {.AutoSize = True}
    Private ReadOnly lblSecondary As New Label With {.AutoSize = True}
    Private _Image As Image
    Private _Icon As TaskDialogIcon
    Private _Mode As TaskDialogItem.ItemMode = TaskDialogItem.ItemMode.Instruction

    Public Sub New()
        Controls.AddRange(New Control() {picImage, lblPrimary, lblSecondary})
        LayoutItem()
    End Sub

    Public Sub New(primaryText As String)
        ' Me.New() runs first and adds the child controls, so the layout triggered by the
        ' PrimaryText setter already finds them in place.
        Me.New()
        Me.PrimaryText = primaryText
    End Sub

    Public Sub New(primaryText As String, secondaryText As String)
        Me.New(primaryText)
        Me.SecondaryText = secondaryText
    End Sub

    Public Property PrimaryText As String
        Get
            Return lblPrimary.Text
        End Get
        Set(value As String)
            lblPrimary.Text = value
            LayoutItem()
        End Set
    End Property

    Public Property SecondaryText As String
        Get
            Return lblSecondary.Text
        End Get
        Set(value As String)
            lblSecondary.Text = value
            LayoutItem()
        End Set
    End Property

    ''' <summary>
    ''' An image shown at the left; it takes the place of the icon.
    ''' </summary>
    Public Property Image As Image
        Get
            Return _Image
        End Get
        Set(value As Image)
            _Image = value
            LayoutItem()
        End Set
    End Property

    Public Property Icon As TaskDialogIcon
        Get
            Return _Icon
        End Get
        Set(value As TaskDialogIcon)
            _Icon = value
            LayoutItem()
        End Set
    End Property

    Public Property Mode As TaskDialogItem.ItemMode
        Get
            Return _Mode
        End Get
        Set(value As TaskDialogItem.ItemMode)
            _Mode = value
            LayoutItem()
        End Set
    End Property

    Public Property AlwaysShowButton As Boolean

    Protected Overrides Sub LayoutItem()
        If lblPrimary Is Nothing Then Return
        ' An explicit Image takes precedence over Icon; with neither, picture is Nothing and the
        ' text starts at the left padding.
        Dim picture = If(_Image, TaskDialogItem.GetIconImage(_Icon))
        picImage.Image = picture
        picImage.Visible = picture IsNot Nothing
        picImage.Location = New Point(Padding.Left, Padding.Top)
        ' Example: with Padding 0 and a picture, left = 0 + 32 + 8 = 40 and width = 600 - 40 =
        ' 560; with MaximumWidth 60, width would be 20 and is raised to the floor of 50.
        Dim left = Padding.Left + If(picture Is Nothing, 0, picImage.Width + 8)
        Dim width = Math.Max(50, MaximumWidth - left - Padding.Right)

        If _Mode = TaskDialogItem.ItemMode.Instruction Then
            ' The instruction style is 12 pt regular in the control's own font family, dark blue;
            ' Message mode keeps the control's font in bold and its fore color.
            lblPrimary.Font = New Font(Font.FontFamily, 12.0F, FontStyle.Regular)
            lblPrimary.ForeColor = Color.FromArgb(0, 51, 153)
        Else
            lblPrimary.Font = New Font(Font, FontStyle.Bold)
            lblPrimary.ForeColor = ForeColor
        End If
        ' A height of 0 in MaximumSize puts no cap on height, while the width cap makes the
        ' auto-sized labels wrap into more lines instead of growing wider.
        lblPrimary.MaximumSize = New Size(width, 0)
        lblSecondary.MaximumSize = New Size(width, 0)
        lblPrimary.Location = New Point(left, Padding.Top)
        lblPrimary.Visible = Not String.IsNullOrEmpty(lblPrimary.Text)
        lblSecondary.Visible = Not String.IsNullOrEmpty(lblSecondary.Text)
        ' The secondary text sits 4 px below the primary text, or moves up to the top padding when
        ' the primary text is empty and hidden.
        lblSecondary.Location = New Point(left, If(lblPrimary.Visible, lblPrimary.Bottom + 4, Padding.Top))
    End Sub
End Class

''' <summary>
''' A command-link button: its text, an optional description below, and an optional icon. The
''' dialog closes with the button's id as its result.
''' </summary>
Public Class TaskDialogButton
    Inherits TaskDialogItemBase

    Private ReadOnly btnCommand As New Button With {.TextAlign = ContentAlignment.MiddleLeft, .ImageAlign = ContentAlignment.MiddleLeft,
        .TextImageRelation = TextImageRelation.ImageBeforeText, .FlatStyle = FlatStyle.Flat}

    Public Sub New(text As String)
        Me.New(text, Nothing, TaskDialogIcon.None)
    End Sub

    Public Sub New(text As String, description As String)
        Me.New(text, description, TaskDialogIcon.None)
    End Sub

    Public Sub New(text As String, icon As TaskDialogIcon)
        Me.New(text, Nothing, icon)
    End Sub

    Public Sub New(text As String, description As String, icon As TaskDialogIcon)
        btnCommand.FlatAppearance.BorderSize = 0
        ' A Button has a single Text, so the description goes on a new line under the command
        ' text.
        btnCommand.Text = If(String.IsNullOrEmpty(description), text, text & Environment.NewLine & description)
        btnCommand.Image = TaskDialogItem.GetIconImage(icon)
        AddHandler btnCommand.Click, AddressOf Command_Click
        Controls.Add(btnCommand)
        LayoutItem()
    End Sub

    ''' <summary>
    ''' Set by the dialog: 1000 for its first button, 1001 for the second...
    ''' </summary>
    Friend Property Id As TaskDialogResult

    Friend ReadOnly Property Button As Button
        Get
            Return btnCommand
        End Get
    End Property

    Protected Overrides Sub LayoutItem()
        If btnCommand Is Nothing Then Return
        Dim width = Math.Max(50, MaximumWidth - Padding.Horizontal)
        ' The button always spans the full width; longer text wraps into more lines and only makes
        ' the button taller, at 16 px more than the wrapped text's height.
        Dim textSize = TextRenderer.MeasureText(btnCommand.Text, btnCommand.Font, New Size(width - 48, 0), TextFormatFlags.WordBreak)
        btnCommand.Location = New Point(Padding.Left, Padding.Top)
        btnCommand.Size = New Size(width, textSize.Height + 16)
    End Sub

    ''' <summary>
    ''' Show reads its result from the form's Tag rather than from DialogResult, so the id is stored
    ''' there; setting DialogResult then closes the modal form.
    ''' </summary>
    Private Sub Command_Click(sender As Object, e As EventArgs)
        Dim form = FindForm()
        ' A button that is not on any form does nothing when clicked.
        If form Is Nothing Then Return
        form.Tag = Id
        form.DialogResult = DialogResult.OK
    End Sub
End Class

''' <summary>
''' A modal dialog of labels and command-link buttons. With no button among its items it gets an
''' OK button, which returns TaskDialogResult.Ok; closing it otherwise returns None.
''' </summary>
Public Class TaskDialog
    Private ReadOnly Title As String
    Private ReadOnly Items As TaskDialogItemBase()

    Public Sub New(title As String, ParamArray items As TaskDialogItemBase())
        Me.Title = title
        ' An explicit Nothing passed for the ParamArray becomes an empty array, so Show then
        ' presents only the OK button.
        Me.Items = If(items, New TaskDialogItemBase() {})
    End Sub

    Public Property MaximumWidth As Integer = 600

    Public Function Show() As TaskDialogResult
        Using form As New Form With {.Text = Title, .FormBorderStyle = FormBorderStyle.FixedDialog, .MaximizeBox = False, .MinimizeBox = False,
                .ShowInTaskbar = False, .StartPosition = FormStartPosition.CenterScreen, .AutoSize = True,
                .AutoSizeMode = AutoSizeMode.GrowAndShrink, .BackColor = Color.White, .Tag = TaskDialogResult.None}
            Dim panel As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoSize = True,
                .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Padding = New Padding(8), .Dock = DockStyle.Fill}
            ' Ids are counted again on each call to Show by position among the buttons, so an item
            ' reused in another dialog takes its id from that dialog.
            Dim nextId = TaskDialogResult.Button1000
            For Each item In Items
                item.MaximumWidth = MaximumWidth
                Dim button = TryCast(item, TaskDialogButton)
                If button IsNot Nothing Then
                    button.Id = nextId
                    nextId = CType(nextId + 1, TaskDialogResult)
                End If
                panel.Controls.Add(item)
            Next
            ' An unchanged nextId means no item was a TaskDialogButton.
            If nextId = TaskDialogResult.Button1000 Then
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Anchor = AnchorStyles.Right}
                ' The button's DialogResult closes the form, and this handler sets the Tag that
                ' Show returns.
                AddHandler ok.Click, Sub() form.Tag = TaskDialogResult.Ok
                panel.Controls.Add(ok)
                form.AcceptButton = ok
            End If
            form.Controls.Add(panel)
            ' Closing through the title bar or with Escape leaves the Tag at None.
            form.ShowDialog()
            ' Clear takes the items off the panel before Using disposes the form, so they are not
            ' disposed with it and stay usable for another dialog.
            panel.Controls.Clear()
            Return CType(form.Tag, TaskDialogResult)
        End Using
    End Function
End Class
