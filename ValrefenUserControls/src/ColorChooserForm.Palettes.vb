' Handles clicks on the colour wheel's IAPC sample swatches, its nine colour and nine grey-scale
' palette panels, and the help picture, and defines the serializable settings class that the
' form's base type is built on. Every swatch or palette click copies the matching colour from
' myColorWheel into a new ValrefenColor and stores it in the form's shared RGB field. It then
' passes that object to the RGB, HSL, reflectance, transmittance and SRE update routines and
' invalidates the form so it repaints. Palette clicks also refresh the colour palette when
' ShowColorPalette is set, but IAPC swatch clicks never do. Panel border styles mark a selected
' palette: resetPaletteBorders sets all eighteen panels to Fixed3D, and setPaletteBorderStyle then
' sets one panel to FixedSingle.
Imports Valrefen.Utilities

Partial Public Class ColorChooserForm
    Inherits ValrefenForm(Of ColorChooserFormSettings)

#Region "IAPC sample color swatches"
    ''' <summary>
    ''' Each of the five IAPC handlers follows the same sequence and differs only in which
    ''' myColorWheel colour it reads. None of them calls UpdateColorPalette or touches panel
    ''' borders, so the palette display and any marked palette panel keep their previous state.
    ''' </summary>
    Private Sub pnlIapcLow_Click(sender As System.Object, e As System.EventArgs) Handles pnlIapcLow.Click
        ' A new ValrefenColor is built from the wheel's colour, so the form's RGB field is
        ' replaced by a fresh object. The wheel's own colour property is not modified.
        RGB = New ValrefenColor(myColorWheel.iapcLowColor)
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        ' Invalidate comes after all five updates, so the repaint it queues sees the new colour in
        ' every view.
        Me.Invalidate()
    End Sub

    Private Sub pnlIapcLowMid_Click(sender As System.Object, e As System.EventArgs) Handles pnlIapcLowMid.Click
        RGB = New ValrefenColor(myColorWheel.iapcLowMidColor)
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        Me.Invalidate()
    End Sub

    Private Sub pnlIapcTypical_Click(sender As System.Object, e As System.EventArgs) Handles pnlIapcTypical.Click
        RGB = New ValrefenColor(myColorWheel.iapcTypicalColor)
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        Me.Invalidate()
    End Sub

    Private Sub pnlIapcMidHigh_Click(sender As System.Object, e As System.EventArgs) Handles pnlIapcMidHigh.Click
        RGB = New ValrefenColor(myColorWheel.iapcMidHighColor)
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        Me.Invalidate()
    End Sub

    Private Sub pnlIapcHigh_Click(sender As System.Object, e As System.EventArgs) Handles pnlIapcHigh.Click
        RGB = New ValrefenColor(myColorWheel.iapcHighColor)
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        Me.Invalidate()
    End Sub
#End Region

    ''' <summary>
    ''' Clicking the help picture opens help through ShowHelp; the mouse handlers below only swap
    ''' the picture's image.
    ''' </summary>
    Private Sub picHelp_Click(sender As System.Object, e As System.EventArgs) Handles picHelp.Click
        ShowHelp()
    End Sub

    ''' <summary>
    ''' The help picture has three looks, hover, pressed and normal, each taken from the project
    ''' resources.
    ''' </summary>
    Private Sub picHelp_MouseEnter(sender As System.Object, e As System.EventArgs) Handles picHelp.MouseEnter
        picHelp.Image = My.Resources.HelpButtonMouseHover
    End Sub

    Private Sub picHelp_MouseLeave(sender As System.Object, e As System.EventArgs) Handles picHelp.MouseLeave
        picHelp.Image = My.Resources.HelpButtonNormal
    End Sub

    ''' <summary>
    ''' While the button is held down, the pressed image replaces the hover image.
    ''' </summary>
    Private Sub picHelp_MouseDown(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles picHelp.MouseDown
        picHelp.Image = My.Resources.HelpButtonMouseDown
    End Sub

    ''' <summary>
    ''' On release the image goes back to normal, not to hover, even if the pointer is still over
    ''' the picture. It stays normal until the pointer leaves and enters again.
    ''' </summary>
    Private Sub picHelp_MouseUp(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles picHelp.MouseUp
        picHelp.Image = My.Resources.HelpButtonNormal
    End Sub

#Region "Color palettes"
    ''' <summary>
    ''' Marks one palette panel as selected by giving it a FixedSingle border after every palette
    ''' border has been reset. Only the handlers for colour palette panels 5 through 9 call this
    ''' method.
    ''' </summary>
    Private Sub setPaletteBorderStyle(ByRef objPanel As Panel)
        ' The reset must come first: otherwise the panel marked by an earlier click would keep its
        ' FixedSingle border, and two panels would look selected.
        resetPaletteBorders()
        objPanel.BorderStyle = BorderStyle.FixedSingle
    End Sub
    ''' <summary>
    ''' Sets the border of all nine colour panels and all nine grey-scale panels to Fixed3D, the
    ''' unselected look. Any new palette panel needs a line here, or a marking left on it would
    ''' never be cleared.
    ''' </summary>
    Private Sub resetPaletteBorders()
        pnlColorPalette1.BorderStyle = BorderStyle.Fixed3D
        pnlColorPalette2.BorderStyle = BorderStyle.Fixed3D
        pnlColorPalette3.BorderStyle = BorderStyle.Fixed3D
        pnlColorPalette4.BorderStyle = BorderStyle.Fixed3D
        pnlColorPalette5.BorderStyle = BorderStyle.Fixed3D
        pnlColorPalette6.BorderStyle = BorderStyle.Fixed3D
        pnlColorPalette7.BorderStyle = BorderStyle.Fixed3D
        pnlColorPalette8.BorderStyle = BorderStyle.Fixed3D
        pnlColorPalette9.BorderStyle = BorderStyle.Fixed3D

        ' The grey-scale panels are reset here too, although no grey-scale handler in this file
        ' selects one.
        pnlGreyScalePalette1.BorderStyle = BorderStyle.Fixed3D
        pnlGreyScalePalette2.BorderStyle = BorderStyle.Fixed3D
        pnlGreyScalePalette3.BorderStyle = BorderStyle.Fixed3D
        pnlGreyScalePalette4.BorderStyle = BorderStyle.Fixed3D
        pnlGreyScalePalette5.BorderStyle = BorderStyle.Fixed3D
        pnlGreyScalePalette6.BorderStyle = BorderStyle.Fixed3D
        pnlGreyScalePalette7.BorderStyle = BorderStyle.Fixed3D
        pnlGreyScalePalette8.BorderStyle = BorderStyle.Fixed3D
        pnlGreyScalePalette9.BorderStyle = BorderStyle.Fixed3D
    End Sub

    ''' <summary>
    ''' Colour palette handlers 1 to 4 do not call setPaletteBorderStyle, so clicking one leaves
    ''' whatever border marking an earlier click of panels 5 to 9 set.
    ''' </summary>
    Private Sub pnlColorPalette1_Click(sender As System.Object, e As System.EventArgs) Handles pnlColorPalette1.Click
        RGB = New ValrefenColor(myColorWheel.colorPalette1Color)
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        ' Only when ShowColorPalette is true is the palette rebuilt around the chosen colour. This
        ' runs after the other updates and before the repaint, so the palette and the value views
        ' agree when the form is redrawn.
        If ShowColorPalette Then UpdateColorPalette(RGB)
        Me.Invalidate()
    End Sub

    Private Sub pnlColorPalette2_Click(sender As System.Object, e As System.EventArgs) Handles pnlColorPalette2.Click
        RGB = New ValrefenColor(myColorWheel.colorPalette2Color)
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        If ShowColorPalette Then UpdateColorPalette(RGB)
        Me.Invalidate()
    End Sub

    Private Sub pnlColorPalette3_Click(sender As System.Object, e As System.EventArgs) Handles pnlColorPalette3.Click
        RGB = New ValrefenColor(myColorWheel.colorPalette3Color)
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        If ShowColorPalette Then UpdateColorPalette(RGB)
        Me.Invalidate()
    End Sub

    Private Sub pnlColorPalette4_Click(sender As System.Object, e As System.EventArgs) Handles pnlColorPalette4.Click
        RGB = New ValrefenColor(myColorWheel.colorPalette4Color)
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        If ShowColorPalette Then UpdateColorPalette(RGB)
        Me.Invalidate()
    End Sub

    Private Sub pnlColorPalette5_Click(sender As System.Object, e As System.EventArgs) Handles pnlColorPalette5.Click
        ' Here the border is set before the colour work. For example, clicking panel 5 and then
        ' panel 7 leaves panel 5 at Fixed3D and panel 7 at FixedSingle.
        Me.setPaletteBorderStyle(Me.pnlColorPalette5)
        RGB = New ValrefenColor(myColorWheel.colorPalette5Color)
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        If ShowColorPalette Then UpdateColorPalette(RGB)
        Me.Invalidate()
    End Sub

    Private Sub pnlColorPalette6_Click(sender As System.Object, e As System.EventArgs) Handles pnlColorPalette6.Click
        Me.setPaletteBorderStyle(Me.pnlColorPalette6)

        RGB = New ValrefenColor(myColorWheel.colorPalette6Color)
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        If ShowColorPalette Then UpdateColorPalette(RGB)
        Me.Invalidate()
    End Sub

    Private Sub pnlColorPalette7_Click(sender As System.Object, e As System.EventArgs) Handles pnlColorPalette7.Click
        Me.setPaletteBorderStyle(Me.pnlColorPalette7)

        RGB = New ValrefenColor(myColorWheel.colorPalette7Color)
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        If ShowColorPalette Then UpdateColorPalette(RGB)
        Me.Invalidate()
    End Sub

    Private Sub pnlColorPalette8_Click(sender As System.Object, e As System.EventArgs) Handles pnlColorPalette8.Click
        Me.setPaletteBorderStyle(Me.pnlColorPalette8)
        RGB = New ValrefenColor(myColorWheel.colorPalette8Color)
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        If ShowColorPalette Then UpdateColorPalette(RGB)
        Me.Invalidate()
    End Sub

    Private Sub pnlColorPalette9_Click(sender As System.Object, e As System.EventArgs) Handles pnlColorPalette9.Click
        Me.setPaletteBorderStyle(Me.pnlColorPalette9)

        RGB = New ValrefenColor(myColorWheel.colorPalette9Color)
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        If ShowColorPalette Then UpdateColorPalette(RGB)
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' The grey-scale handlers repeat the colour palette sequence with the wheel's
    ''' greyScalePaletteN colours and never change borders.
    ''' </summary>
    Private Sub pnlGreyScalePalette1_Click(sender As System.Object, e As System.EventArgs) Handles pnlGreyScalePalette1.Click
        RGB = New ValrefenColor(myColorWheel.greyScalePalette1Color)
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        ' A grey-scale pick also passes through UpdateColorPalette when it is shown, so the colour
        ' palette is rebuilt from a grey value.
        If ShowColorPalette Then UpdateColorPalette(RGB)
        Me.Invalidate()
    End Sub

    Private Sub pnlGreyScalePalette2_Click(sender As System.Object, e As System.EventArgs) Handles pnlGreyScalePalette2.Click
        RGB = New ValrefenColor(myColorWheel.greyScalePalette2Color)
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        If ShowColorPalette Then UpdateColorPalette(RGB)
        Me.Invalidate()
    End Sub

    Private Sub pnlGreyScalePalette3_Click(sender As System.Object, e As System.EventArgs) Handles pnlGreyScalePalette3.Click
        RGB = New ValrefenColor(myColorWheel.greyScalePalette3Color)
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        If ShowColorPalette Then UpdateColorPalette(RGB)
        Me.Invalidate()
    End Sub

    Private Sub pnlGreyScalePalette4_Click(sender As System.Object, e As System.EventArgs) Handles pnlGreyScalePalette4.Click
        RGB = New ValrefenColor(myColorWheel.greyScalePalette4Color)
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        If ShowColorPalette Then UpdateColorPalette(RGB)
        Me.Invalidate()
    End Sub

    Private Sub pnlGreyScalePalette5_Click(sender As System.Object, e As System.EventArgs) Handles pnlGreyScalePalette5.Click
        RGB = New ValrefenColor(myColorWheel.greyScalePalette5Color)
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        If ShowColorPalette Then UpdateColorPalette(RGB)
        Me.Invalidate()
    End Sub

    Private Sub pnlGreyScalePalette6_Click(sender As System.Object, e As System.EventArgs) Handles pnlGreyScalePalette6.Click
        RGB = New ValrefenColor(myColorWheel.greyScalePalette6Color)
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        If ShowColorPalette Then UpdateColorPalette(RGB)
        Me.Invalidate()
    End Sub

    Private Sub pnlGreyScalePalette7_Click(sender As System.Object, e As System.EventArgs) Handles pnlGreyScalePalette7.Click
        RGB = New ValrefenColor(myColorWheel.greyScalePalette7Color)
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        If ShowColorPalette Then UpdateColorPalette(RGB)
        Me.Invalidate()
    End Sub

    Private Sub pnlGreyScalePalette8_Click(sender As System.Object, e As System.EventArgs) Handles pnlGreyScalePalette8.Click
        RGB = New ValrefenColor(myColorWheel.greyScalePalette8Color)
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        If ShowColorPalette Then UpdateColorPalette(RGB)
        Me.Invalidate()
    End Sub

    Private Sub pnlGreyScalePalette9_Click(sender As System.Object, e As System.EventArgs) Handles pnlGreyScalePalette9.Click
        RGB = New ValrefenColor(myColorWheel.greyScalePalette9Color)
        UpdateRGB(RGB)
        UpdateHSL(RGB)
        UpdateReflectance(RGB)
        UpdateTransmittance(RGB)
        UpdateSRE(RGB)
        If ShowColorPalette Then UpdateColorPalette(RGB)
        Me.Invalidate()
    End Sub
#End Region
End Class

''' <summary>
''' The empty Namespace gives the serialized settings no XML namespace, so stored data is matched by
''' element names alone.
''' </summary>
<Runtime.Serialization.DataContract([Namespace]:="")>
Public Class ColorChooserFormSettings
    Implements IFormGeneralSettings

    ''' <summary>
    ''' PositionSettings is created here, so a settings object made with New always has a position
    ''' object. DataContractSerializer does not run constructors when it deserializes, so after
    ''' loading, the property holds only what the stored data supplied.
    ''' </summary>
    Public Sub New()
        PositionSettings = New FormPositionSettings
    End Sub
    ''' <summary>
    ''' DataMember is the only serialized member, so it is the only form setting this class saves or
    ''' restores; anything else the form needs must be added here with the same attribute.
    ''' </summary>
    <Runtime.Serialization.DataMember> _
    Public Property PositionSettings As FormPositionSettings Implements IFormGeneralSettings.PositionSettings
End Class
