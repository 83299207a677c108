Imports System.Globalization
Imports System.Runtime.CompilerServices

''' <summary>
''' Localization and DPI scaling of texts, controls and tool strips.
''' </summary>
Public Module ControlExtensions

    ''' <summary>
    ''' The text in the current UI language, from the library's resources; the text itself where
    ''' no translation is held.
    ''' </summary>
    <Extension>
    Public Function LocalizeOrDefault(text As String) As String
        If String.IsNullOrEmpty(text) Then Return text
        Dim localized As String = Nothing
        Try
            localized = My.Resources.ResourceManager.GetString(text, CultureInfo.CurrentUICulture)
        Catch ex As Resources.MissingManifestResourceException
        End Try
        Return If(String.IsNullOrEmpty(localized), text, localized)
    End Function

    <Extension>
    Public Function Localize(text As String) As String
        Return LocalizeOrDefault(text)
    End Function

    ''' <summary>
    ''' Localizes the texts of the controls and of their children.
    ''' </summary>
    <Extension>
    Public Sub Localize(controls As IEnumerable(Of Control))
        For Each control In controls
            Dim toolStrip = TryCast(control, ToolStrip)
            If toolStrip IsNot Nothing Then
                toolStrip.Localize()
            Else
                If TypeOf control IsNot TextBoxBase Then SetText(control, LocalizeOrDefault(control.Text))
                control.Controls.Cast(Of Control)().Localize()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets a changed text only, so that controls that react to their text (lists, spin boxes)
    ''' are left alone where there is no translation.
    ''' </summary>
    Private Sub SetText(control As Control, text As String)
        If control.Text <> text Then control.Text = text
    End Sub

    ''' <summary>
    ''' Localizes the texts and tooltips of the tool strip's items and of their drop-down items.
    ''' </summary>
    <Extension>
    Public Sub Localize(toolStrip As ToolStrip)
        LocalizeItems(toolStrip.Items)
    End Sub

    Private Sub LocalizeItems(items As ToolStripItemCollection)
        For Each item As ToolStripItem In items
            If TypeOf item IsNot ToolStripControlHost Then item.Text = LocalizeOrDefault(item.Text)
            item.ToolTipText = LocalizeOrDefault(item.ToolTipText)
            Dim dropDown = TryCast(item, ToolStripDropDownItem)
            If dropDown IsNot Nothing Then LocalizeItems(dropDown.DropDownItems)
        Next
    End Sub

    ''' <summary>
    ''' Localizes the tooltip that the given ToolTip shows for each control.
    ''' </summary>
    <Extension>
    Public Sub LocalizeToolTips(controls As IEnumerable(Of Control), toolTip As ToolTip)
        For Each control In controls
            Dim text = toolTip.GetToolTip(control)
            If Not String.IsNullOrEmpty(text) Then toolTip.SetToolTip(control, LocalizeOrDefault(text))
        Next
    End Sub

    ''' <summary>
    ''' The ratio of the control's screen resolution to 96 dpi.
    ''' </summary>
    Public Function CalculateDpiFactor(control As Control) As Single
        Using g = control.CreateGraphics()
            Return g.DpiX / 96.0F
        End Using
    End Function

    ''' <summary>
    ''' Scales the images of the tool strips in the control (or the control itself) by the factor;
    ''' items that hold a high-resolution image show it in place of their image.
    ''' </summary>
    Public Sub ScaleToDpi(control As Control, dpiFactor As Single)
        If dpiFactor = 1.0F Then Return
        Dim toolStrip = TryCast(control, ToolStrip)
        If toolStrip IsNot Nothing Then
            toolStrip.ImageScalingSize = New Size(CInt(Math.Round(16 * dpiFactor)), CInt(Math.Round(16 * dpiFactor)))
            ScaleItems(toolStrip.Items)
        Else
            For Each child As Control In control.Controls
                ScaleToDpi(child, dpiFactor)
            Next
        End If
    End Sub

    Private Sub ScaleItems(items As ToolStripItemCollection)
        For Each item As ToolStripItem In items
            Dim highResolutionImage As Image = Nothing
            If TypeOf item Is ValrefenToolStripSplitButton Then highResolutionImage = DirectCast(item, ValrefenToolStripSplitButton).HighResolutionImage
            If highResolutionImage IsNot Nothing Then item.Image = highResolutionImage
            Dim dropDown = TryCast(item, ToolStripDropDownItem)
            If dropDown IsNot Nothing Then ScaleItems(dropDown.DropDownItems)
        Next
    End Sub

    ''' <summary>
    ''' Hides the separators that would show first, last or next to another separator among the
    ''' available items.
    ''' </summary>
    Public Sub RemoveUnnecessarySeparators(items As ToolStripItemCollection)
        Dim previous As ToolStripItem = Nothing
        For Each item As ToolStripItem In items
            If TypeOf item Is ToolStripSeparator Then
                item.Available = previous IsNot Nothing AndAlso TypeOf previous IsNot ToolStripSeparator
                If item.Available Then previous = item
            ElseIf item.Available Then
                previous = item
            End If
        Next
        If TypeOf previous Is ToolStripSeparator Then previous.Available = False
    End Sub
End Module
