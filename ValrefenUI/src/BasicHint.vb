''' <summary>
''' A short message with an optional image, shown beside the mouse pointer in a borderless window
''' that closes by itself after a while or on a click.
''' </summary>
Partial Public Class BasicHint
    Inherits Form

    ''' <summary>
    ''' Used by the Show overloads that take no duration.
    ''' </summary>
    Private Shared ReadOnly DefaultDuration As TimeSpan = TimeSpan.FromMilliseconds(2500)
    Private ReadOnly tmrClose As New Timer()

    ''' <summary>
    ''' Private, so every hint is built by ShowHint; the form has no border and sizes itself around
    ''' the panel, and the label is the only control that is always present.
    ''' </summary>
    Private Sub New(text As String, image As Image, font As Font, duration As TimeSpan)
        FormBorderStyle = FormBorderStyle.None
        ShowInTaskbar = False
        TopMost = True
        StartPosition = FormStartPosition.Manual
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        BackColor = SystemColors.Info
        Padding = New Padding(6)
        Dim panel As New FlowLayoutPanel With {.AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .WrapContents = False}
        If image IsNot Nothing Then panel.Controls.Add(New PictureBox With {.Image = image, .SizeMode = PictureBoxSizeMode.Zoom, .Size = New Size(32, 32)})
        Dim label As New Label With {.Text = text, .AutoSize = True, .ForeColor = SystemColors.InfoText, .Anchor = AnchorStyles.Left}
        If font IsNot Nothing Then label.Font = font
        panel.Controls.Add(label)
        Controls.Add(panel)
        ' The panel and the label cover most of the form, so they need their own Click handlers
        ' for a click anywhere on the hint to close it.
        For Each control As Control In New Control() {Me, panel, label}
            AddHandler control.Click, Sub() Close()
        Next
        ' Puts the hint 16 pixels right of and below the pointer, so the pointer does not hide its
        ' text.
        Location = Cursor.Position + New Size(16, 16)
        ' A Timer interval must be positive, so a zero or negative duration is raised to 1 ms and
        ' the hint closes at once.
        tmrClose.Interval = CInt(Math.Max(1, duration.TotalMilliseconds))
        AddHandler tmrClose.Tick, Sub() Close()
    End Sub

    ''' <summary>
    ''' Lets the hint appear without taking focus from the window the user is working in.
    ''' </summary>
    Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The timer starts only once the form is on screen, so the duration is measured from when the
    ''' hint appears.
    ''' </summary>
    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        tmrClose.Start()
    End Sub

    ''' <summary>
    ''' The timer is disposed before the base handling runs, so it cannot tick again after the hint
    ''' has closed.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        tmrClose.Dispose()
        MyBase.OnFormClosed(e)
    End Sub

    Public Overloads Shared Sub Show(text As String)
        ShowHint(text, Nothing, Nothing, DefaultDuration)
    End Sub

    Public Overloads Shared Sub Show(text As String, image As Image)
        ShowHint(text, image, Nothing, DefaultDuration)
    End Sub

    Public Overloads Shared Sub Show(text As String, image As Image, duration As TimeSpan)
        ShowHint(text, image, Nothing, duration)
    End Sub

    ''' <summary>
    ''' Shows the hint modelessly and with no owner, so the call returns at once and the hint closes
    ''' on its own.
    ''' </summary>
    Private Shared Sub ShowHint(text As String, image As Image, font As Font, duration As TimeSpan)
        Dim hint As New BasicHint(text, image, font, duration)
        hint.Show()
    End Sub
End Class
