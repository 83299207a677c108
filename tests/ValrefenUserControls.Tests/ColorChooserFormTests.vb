Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Valrefen.UserControls

''' <summary>
''' The colour chooser under Xvfb, clicked as a user clicks: each press and release goes to the
''' visible control under the pointer, and the form repaints between them.
''' </summary>
Public Class ColorChooserFormTests
    Implements IDisposable

    Private ReadOnly company As String = "ColorChooserTests" & Guid.NewGuid().ToString("N")
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), company)

    Public Sub New()
        Directory.CreateDirectory(folder)
    End Sub

    Private Function NewForm(mode As ColorChooserMode, initialColor As ValrefenColor) As ColorChooserForm
        Return New ColorChooserForm(mode, initialColor, Path.Combine(folder, "recent.xml"), Path.Combine(folder, "favorites.xml"), Path.Combine(folder, "common.xml"),
                                    New ValrefenSettingsProviderInfo(company, "Tests", New Version(1, 0), "ColorChooserForm.xml", False), New ValrefenHelpTopicProvider())
    End Function

    Private Shared Sub Pump()
        For i = 1 To 10
            Application.DoEvents()
            Thread.Sleep(10)
        Next
    End Sub

    ''' <summary>
    ''' A left click at a point of the form, delivered as the window system delivers it.
    ''' </summary>
    Private Shared Sub Click(form As Form, at As Point)
        Dim target As Control = If(form.GetChildAtPoint(at, GetChildAtPointSkip.Invisible), form)
        Dim p = target.PointToClient(form.PointToScreen(at))
        Dim wndProc = GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance)
        For Each msg In {&H201, &H202} ' WM_LBUTTONDOWN, WM_LBUTTONUP
            wndProc.Invoke(target, {Message.Create(target.Handle, msg, New IntPtr(If(msg = &H201, 1, 0)), New IntPtr(p.Y << 16 Or p.X))})
            Pump()
        Next
    End Sub

    Private Shared Function ScreenPixel(form As Form, at As Point) As Color
        Using bitmap As New Bitmap(1, 1)
            Using g = Graphics.FromImage(bitmap)
                g.CopyFromScreen(form.PointToScreen(at), Point.Empty, New Size(1, 1))
            End Using
            Return bitmap.GetPixel(0, 0)
        End Using
    End Function

    <Theory>
    <InlineData(ColorChooserMode.Standard)>
    <InlineData(ColorChooserMode.Reflectance)>
    Public Sub Clicks_PickTheColourUnderThePointer(mode As ColorChooserMode)
        Dim errors As New List(Of Exception)
        Dim onError As ThreadExceptionEventHandler = Sub(sender, e) errors.Add(e.Exception)
        AddHandler Application.ThreadException, onError
        Try
            Using form = NewForm(mode, New ValrefenColor(0.5, 0.5, 0.5))
                form.Show()
                Pump()
                ' The hue ring is the wheel's outer 20 pixels: its top is 90°, its right side
                ' 0°, its bottom 270°, on the 0..239 hue scale. The pixel picked shows the hue
                ' returned at full saturation, to within a hue step.
                Dim wheel = form.Controls.Find("pnlColorWheel", True)(0).Bounds
                Dim centre As New Point(wheel.Left + wheel.Width \ 2, wheel.Top + wheel.Height \ 2)
                For Each pick In {Tuple.Create(New Point(centre.X, wheel.Top + 10), 60), Tuple.Create(New Point(wheel.Right - 10, centre.Y), 0), Tuple.Create(New Point(centre.X, wheel.Bottom - 10), 179)}
                    Dim painted = ScreenPixel(form, pick.Item1)
                    Click(form, pick.Item1)
                    Assert.Equal(pick.Item2, CInt(form.Color.HueByte))
                    Dim hue = ValrefenColor.PrimaryColor(form.Color.HueByte, 239, 239)
                    Assert.InRange(CInt(painted.R) - hue.R, -7, 7)
                    Assert.InRange(CInt(painted.G) - hue.G, -7, 7)
                    Assert.InRange(CInt(painted.B) - hue.B, -7, 7)
                Next
                ' In the saturation/luminance box the colour picked is the one painted there, also
                ' when the first pick shows the high-saturation warning and the next hides it.
                Dim box = form.Controls.Find("pnlSatLum", True)(0).Bounds
                For Each at In {New Point(box.Right - 5, box.Top + box.Height \ 4), New Point(box.Left + box.Width * 3 \ 4, box.Top + box.Height \ 4)}
                    Dim painted = ScreenPixel(form, at)
                    Click(form, at)
                    Dim picked = form.Color.Color
                    Assert.InRange(picked.R - painted.R, -2, 2)
                    Assert.InRange(picked.G - painted.G, -2, 2)
                    Assert.InRange(picked.B - painted.B, -2, 2)
                Next
            End Using
        Finally
            RemoveHandler Application.ThreadException, onError
        End Try
        Assert.Empty(errors)
    End Sub

    <Fact>
    Public Sub AddFavorite_SavesTheColourOnce()
        Using form = NewForm(ColorChooserMode.Reflectance, New ValrefenColor(0.5, 0.5, 0.5))
            form.Show()
            Pump()
            Dim wheel = form.Controls.Find("pnlColorWheel", True)(0).Bounds
            Click(form, New Point(wheel.Left + wheel.Width \ 2, wheel.Top + 10))
            ' The favourites tab is folded away, so the button's Click is raised directly.
            Dim add = form.Controls.Find("btnAddFavorite", True)(0)
            Dim onClick = GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance)
            onClick.Invoke(add, {EventArgs.Empty})
            onClick.Invoke(add, {EventArgs.Empty})
        End Using
        Dim saved = New Serialization.ValrefenDataContractSerializer(Of List(Of ValrefenColor))().LoadFile(Path.Combine(folder, "favorites.xml")).DataObject
        Assert.Equal(60, CInt(Assert.Single(saved).HueByte))
    End Sub

    <Fact>
    Public Sub Cancel_GivesBackTheColourTheChooserOpenedWith()
        Using form = NewForm(ColorChooserMode.Standard, New ValrefenColor(0.5, 0.5, 0.5))
            form.Show()
            Pump()
            Dim wheel = form.Controls.Find("pnlColorWheel", True)(0).Bounds
            Click(form, New Point(wheel.Left + wheel.Width \ 2, wheel.Top + 10))
            DirectCast(form.Controls.Find("btnCancel", True)(0), Button).PerformClick()
            Assert.Equal(New ValrefenColor(0.5, 0.5, 0.5).Color, form.Color.Color)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
        Directory.Delete(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), company), True)
    End Sub
End Class
