Imports System.IO
Imports System.Reflection
Imports Valrefen.UserControls

''' <summary>
''' The colour chooser under Xvfb: pressing the mouse on the hue ring picks the hue under it.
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

    Private Shared Sub PressMouse(form As Form, x As Integer, y As Integer)
        GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
        form.Refresh()
        Application.DoEvents()
        GetType(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
    End Sub

    <Fact>
    Public Sub MouseDownOnTheHueRing_PicksTheHue()
        Using form = NewForm(ColorChooserMode.Reflectance, New ValrefenColor(0.5, 0.5, 0.5))
            form.Show()
            Application.DoEvents()
            ' The wheel's centre lies half its width from its top left corner; the hue ring is its
            ' outer 20 pixels. Its top is 90°, its right side 0°.
            Dim wheel = form.Controls.Find("pnlColorWheel", True)(0).Bounds
            Dim radius = wheel.Width \ 2
            PressMouse(form, wheel.Left + radius, wheel.Top + 10)
            Assert.Equal(60, CInt(form.Color.HueByte))
            Assert.Equal(CByte(120), form.Color.LuminanceByte)
            PressMouse(form, wheel.Right - 10, wheel.Top + radius)
            Assert.Equal(0, CInt(form.Color.HueByte))
        End Using
    End Sub

    <Fact>
    Public Sub AddFavorite_SavesTheColourOnce()
        Using form = NewForm(ColorChooserMode.Reflectance, New ValrefenColor(0.5, 0.5, 0.5))
            form.Show()
            Application.DoEvents()
            Dim wheel = form.Controls.Find("pnlColorWheel", True)(0).Bounds
            PressMouse(form, wheel.Left + wheel.Width \ 2, wheel.Top + 10)
            ' The favourites tab is folded away, so the button's Click is raised directly.
            Dim add = form.Controls.Find("btnAddFavorite", True)(0)
            Dim onClick = GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance)
            onClick.Invoke(add, {EventArgs.Empty})
            onClick.Invoke(add, {EventArgs.Empty})
        End Using
        Dim saved = New Serialization.ValrefenDataContractSerializer(Of List(Of ValrefenColor))().LoadFile(Path.Combine(folder, "favorites.xml")).DataObject
        Assert.Equal(60, CInt(Assert.Single(saved).HueByte))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
        Directory.Delete(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), company), True)
    End Sub
End Class
