Imports Valrefen.Utilities

''' <summary>
''' The constructor of the colour wheel and the markers it draws on the grey scale bar and the
''' saturation/luminance box. The rectangles are in the coordinates of the form that paints it.
''' </summary>
Partial Public Class ColorWheel

    ''' <summary>
    ''' Width of the hue ring; the centre of the wheel is left to the grey scale bar.
    ''' </summary>
    Private Const RingWidth As Integer = 20

    ''' <summary>
    ''' The constructor stores the panels, labels, trackbars and flags first and calls
    ''' SetColorChooserMode before any geometry is computed. At that call the rectangles, regions,
    ''' palette colours and RGB set further down still hold their defaults. Only the Width of
    ''' colorWheelBounds is used for the wheel, so a bounds rectangle that is not square is drawn as
    ''' a circle sized by its width.
    ''' </summary>
    Public Sub New(ByVal colorWheelBounds As Rectangle, ByVal grayScaleBounds As Rectangle, ByVal satLumBounds As Rectangle,
                   ByVal selectedColorPanel As Panel, ByVal previousColorPanel As Panel,
                   ByVal iancLowPanel As Panel, ByVal iancLowMidPanel As Panel, ByVal iancTypicalPanel As Panel, ByVal iancMidHighPanel As Panel, ByVal iancHighPanel As Panel,
                   ByVal iapcLowPanel As Panel, ByVal iapcLowMidPanel As Panel, ByVal iapcTypicalPanel As Panel, ByVal iapcMidHighPanel As Panel, ByVal iapcHighPanel As Panel,
                   ByVal colorPalettePanel1 As Panel, ByVal colorPalettePanel2 As Panel, ByVal colorPalettePanel3 As Panel, ByVal colorPalettePanel4 As Panel, ByVal colorPalettePanel5 As Panel,
                   ByVal colorPalettePanel6 As Panel, ByVal colorPalettePanel7 As Panel, ByVal colorPalettePanel8 As Panel, ByVal colorPalettePanel9 As Panel,
                   ByVal greyScalePalettePanel1 As Panel, ByVal greyScalePalettePanel2 As Panel, ByVal greyScalePalettePanel3 As Panel, ByVal greyScalePalettePanel4 As Panel, ByVal greyScalePalettePanel5 As Panel,
                   ByVal greyScalePalettePanel6 As Panel, ByVal greyScalePalettePanel7 As Panel, ByVal greyScalePalettePanel8 As Panel, ByVal greyScalePalettePanel9 As Panel,
                   ByVal reflectanceBounds As Rectangle, ByVal lblHue As Label, ByVal hueLabelBounds As Rectangle, ByVal lblSaturation As Label, ByVal saturationLabelBounds As Rectangle,
                   ByVal lblLuminance As Label, ByVal luminanceLabelBounds As Rectangle, ByVal reflectanceIsLocked As Boolean, ByVal transmittanceIsLocked As Boolean,
                   ByVal trkReflectance As TrackBar, ByVal trkTransmittance As TrackBar, ByVal txtDescription As TextBox, ByVal staticDescription As Boolean,
                   ByVal mode As ColorChooserMode, ByVal RGB As ValrefenColor)
        Me.selectedColorPanel = selectedColorPanel
        Me.previousColorPanel = previousColorPanel
        Me.iancLowPanel = iancLowPanel : Me.iancLowMidPanel = iancLowMidPanel : Me.iancTypicalPanel = iancTypicalPanel
        Me.iancMidHighPanel = iancMidHighPanel : Me.iancHighPanel = iancHighPanel
        Me.iapcLowPanel = iapcLowPanel : Me.iapcLowMidPanel = iapcLowMidPanel : Me.iapcTypicalPanel = iapcTypicalPanel
        Me.iapcMidHighPanel = iapcMidHighPanel : Me.iapcHighPanel = iapcHighPanel
        Me.colorPalettePanel1 = colorPalettePanel1 : Me.colorPalettePanel2 = colorPalettePanel2 : Me.colorPalettePanel3 = colorPalettePanel3
        Me.colorPalettePanel4 = colorPalettePanel4 : Me.colorPalettePanel5 = colorPalettePanel5 : Me.colorPalettePanel6 = colorPalettePanel6
        Me.colorPalettePanel7 = colorPalettePanel7 : Me.colorPalettePanel8 = colorPalettePanel8 : Me.colorPalettePanel9 = colorPalettePanel9
        Me.greyScalePalettePanel1 = greyScalePalettePanel1 : Me.greyScalePalettePanel2 = greyScalePalettePanel2 : Me.greyScalePalettePanel3 = greyScalePalettePanel3
        Me.greyScalePalettePanel4 = greyScalePalettePanel4 : Me.greyScalePalettePanel5 = greyScalePalettePanel5 : Me.greyScalePalettePanel6 = greyScalePalettePanel6
        Me.greyScalePalettePanel7 = greyScalePalettePanel7 : Me.greyScalePalettePanel8 = greyScalePalettePanel8 : Me.greyScalePalettePanel9 = greyScalePalettePanel9
        Me.reflectanceRectangle = reflectanceBounds
        Me.lblHue = lblHue : Me.HueLabelRectangle = hueLabelBounds
        Me.lblSaturation = lblSaturation : Me.SatLabelRectangle = saturationLabelBounds
        Me.lblLuminance = lblLuminance : Me.LumLabelRectangle = luminanceLabelBounds
        Me.ReflectanceIsLocked = reflectanceIsLocked
        Me.TransmittanceIsLocked = transmittanceIsLocked
        Me.trkReflectance = trkReflectance
        Me.trkTransmittance = trkTransmittance
        Me.txtDescription = txtDescription
        Me.StaticDescription = staticDescription
        Me.currentColorChooserMode = mode
        ' The mode is stored in currentColorChooserMode and then passed to SetColorChooserMode, so
        ' both carry the same value when that call runs.
        SetColorChooserMode(mode)

        ' The hue ring: the wheel's circle less its centre.
        colorRectangle = colorWheelBounds
        ' Integer division rounds an odd width down. A 201-pixel-wide wheel at Left 10, Top 10
        ' gets radius 100 and centre (110, 110).
        radius = colorRectangle.Width \ 2
        centerPoint = New Point(colorRectangle.Left + radius, colorRectangle.Top + radius)
        ' The path is used only to build colorRegion, and Using disposes it as soon as the Region
        ' exists.
        Using ring As New Drawing2D.GraphicsPath()
            ring.AddEllipse(colorRectangle)
            colorRegion = New Region(ring)
        End Using
        Using hole As New Drawing2D.GraphicsPath()
            ' Inflating by -RingWidth moves each side 20 pixels inward. A 200 by 200 wheel at (10,
            ' 10) leaves a 160 by 160 hole at (30, 30), and excluding it leaves a band 20 pixels
            ' wide.
            hole.AddEllipse(Rectangle.Inflate(colorRectangle, -RingWidth, -RingWidth))
            colorRegion.Exclude(hole)
        End Using

        ' Saturation grows to the right and luminance upward, each over 0..239.
        satLumRectangle = satLumBounds
        ' The bottom half takes whatever height the top half does not. With Height 241 the top
        ' half gets 120 rows and the bottom half 121, starting at Top + 120, so together they
        ' always cover the whole box.
        satLumRectangleTopHalf = New Rectangle(satLumRectangle.Left, satLumRectangle.Top, satLumRectangle.Width, satLumRectangle.Height \ 2)
        satLumRectangleBottomHalf = New Rectangle(satLumRectangle.Left, satLumRectangleTopHalf.Bottom, satLumRectangle.Width, satLumRectangle.Height - satLumRectangleTopHalf.Height)
        satLumRegion = New Region(satLumRectangle)
        saturationMin = satLumRectangle.Left
        saturationMax = satLumRectangle.Right
        ' The / operator yields a Double, so a 240-pixel-wide box gives 239 / 240 ≈ 0.996 per
        ' pixel rather than 0. The luminance and grey scale factors below follow the same pattern
        ' over their heights.
        saturationScalingFactor = 239 / (saturationMax - saturationMin)
        ' Saturation points are placed on the bottom edge and luminance points on the right edge.
        ' DrawSatLumPointer reads only the X of the first and the Y of the second to place its
        ' crosshair.
        saturationY = satLumRectangle.Bottom
        luminanceMin = satLumRectangle.Top
        luminanceMax = satLumRectangle.Bottom
        luminanceScalingFactor = 239 / (luminanceMax - luminanceMin)
        luminanceX = satLumRectangle.Right

        grayScaleRectangle = grayScaleBounds
        grayScaleRegion = New Region(grayScaleRectangle)
        grayScaleMin = grayScaleRectangle.Top
        grayScaleMax = grayScaleRectangle.Bottom
        grayScaleScalingFactor = 239 / (grayScaleMax - grayScaleMin)
        ' The marker's X is the horizontal middle of the bar. With Left 300 and Width 21 it is 300
        ' + 10 = 310.
        grayScaleX = grayScaleRectangle.Left + grayScaleRectangle.Width \ 2

        selectedColorToolTip = New ToolTip() : previousColorToolTip = New ToolTip()
        iancLowToolTip = New ToolTip() : iancLowMidToolTip = New ToolTip() : iancTypicalToolTip = New ToolTip()
        iancMidHighToolTip = New ToolTip() : iancHighToolTip = New ToolTip()
        iapcLowToolTip = New ToolTip() : iapcLowMidToolTip = New ToolTip() : iapcTypicalToolTip = New ToolTip()
        iapcMidHighToolTip = New ToolTip() : iapcHighToolTip = New ToolTip()

        ' Nine hues around the wheel, and nine greys whose luminance UpdateDisplay sets.
        colorPalette1Color = New ValrefenColor(CByte(0)) : colorPalette2Color = New ValrefenColor(CByte(26)) : colorPalette3Color = New ValrefenColor(CByte(53))
        ' With the line above, the hue bytes run 0, 26, 53, 80, 106, 133, 159, 186, 212, which are
        ' steps of 26 or 27.
        colorPalette4Color = New ValrefenColor(CByte(80)) : colorPalette5Color = New ValrefenColor(CByte(106)) : colorPalette6Color = New ValrefenColor(CByte(133))
        colorPalette7Color = New ValrefenColor(CByte(159)) : colorPalette8Color = New ValrefenColor(CByte(186)) : colorPalette9Color = New ValrefenColor(CByte(212))
        greyScalePalette1Color = New ValrefenColor(CByte(0), CByte(0)) : greyScalePalette2Color = New ValrefenColor(CByte(0), CByte(0)) : greyScalePalette3Color = New ValrefenColor(CByte(0), CByte(0))
        greyScalePalette4Color = New ValrefenColor(CByte(0), CByte(0)) : greyScalePalette5Color = New ValrefenColor(CByte(0), CByte(0)) : greyScalePalette6Color = New ValrefenColor(CByte(0), CByte(0))
        greyScalePalette7Color = New ValrefenColor(CByte(0), CByte(0)) : greyScalePalette8Color = New ValrefenColor(CByte(0), CByte(0)) : greyScalePalette9Color = New ValrefenColor(CByte(0), CByte(0))

        ' CreateGradient runs after every rectangle, region, scaling factor and palette colour
        ' above is set. At this point RGB, selectedColor and fullColor still hold their defaults.
        CreateGradient()

        Me.RGB = RGB
        selectedColor = RGB
        ' fullColor uses the same one-byte constructor as the hue swatches and takes only the hue
        ' of RGB, discarding its saturation and luminance.
        fullColor = New ValrefenColor(RGB.HueByte)
        ' The flag is True only when both the hue byte and the saturation byte are 0. A colour
        ' with saturation 0 but hue 80 leaves it False. DrawSatLumPointer also reads it to choose
        ' a black pen.
        grayScaleMarkerOn = RGB.HueByte = 0 AndAlso RGB.SaturationByte = 0
        ' This is called only after the geometry, the scaling factors and the colour fields have
        ' all been given their values.
        CalcCoordsAndUpdate(RGB, saturationPoint, luminancePoint, grayScalePoint)
        ' Setup ends in the MouseUp state, so no drag is treated as in progress when the wheel
        ' first appears.
        currentState = ColorChooserMouseState.MouseUp
    End Sub

    ''' <summary>
    ''' A bar across the grey scale box at the chosen luminance, white over black.
    ''' </summary>
    Private Sub DrawGrayScaleMarker(ByVal pt As Point)
        ' The black line sits one pixel below the white one, so at least one of the two contrasts
        ' with the grey behind it. Both reach 3 pixels past each side: with Left 300 and Right 320
        ' they run from 297 to 323.
        g.DrawLine(Pens.Black, grayScaleRectangle.Left - 3, pt.Y + 1, grayScaleRectangle.Right + 3, pt.Y + 1)
        g.DrawLine(Pens.White, grayScaleRectangle.Left - 3, pt.Y, grayScaleRectangle.Right + 3, pt.Y)
    End Sub

    ''' <summary>
    ''' Crosshairs at the saturation (X) and luminance (Y) of the colour. At an edge or a corner
    ''' of the box the arms that would leave it are left out.
    ''' </summary>
    Private Sub DrawSatLumPointer(ByVal satPT As Point, ByVal lumPT As Point)
        ' Each arm runs from 2 to 6 pixels out from the centre, so the centre pixel and its
        ' neighbours stay uncovered. At centre (100, 50) the left arm spans X 94 to 98 and the
        ' right arm 102 to 106.
        Const arm As Integer = 6
        Dim center As New Point(satPT.X, lumPT.Y)
        Dim location = CType(GetSatLumPointerLocation(satPT, lumPT), SatLumPointerLocation)
        ' Luminance byte 121 gives a black pen and 120 a white one. A grey-scale selection always
        ' gets black.
        Dim pen = If(grayScaleMarkerOn OrElse selectedColor.LuminanceByte > 120, Pens.Black, Pens.White)
        ' Each arm is skipped for the three locations on its own side. A corner therefore drops
        ' two arms, an edge one, and any other location draws all four.
        If location <> SatLumPointerLocation.TopLeftCorner AndAlso location <> SatLumPointerLocation.LeftEdge AndAlso location <> SatLumPointerLocation.BottomLeftCorner Then
            g.DrawLine(pen, center.X - arm, center.Y, center.X - 2, center.Y)
        End If
        If location <> SatLumPointerLocation.TopRightCorner AndAlso location <> SatLumPointerLocation.RightEdge AndAlso location <> SatLumPointerLocation.BottomRightCorner Then
            g.DrawLine(pen, center.X + 2, center.Y, center.X + arm, center.Y)
        End If
        If location <> SatLumPointerLocation.TopLeftCorner AndAlso location <> SatLumPointerLocation.TopEdge AndAlso location <> SatLumPointerLocation.TopRightCorner Then
            g.DrawLine(pen, center.X, center.Y - arm, center.X, center.Y - 2)
        End If
        If location <> SatLumPointerLocation.BottomLeftCorner AndAlso location <> SatLumPointerLocation.BottomEdge AndAlso location <> SatLumPointerLocation.BottomRightCorner Then
            g.DrawLine(pen, center.X, center.Y + 2, center.X, center.Y + arm)
        End If
    End Sub
End Class
