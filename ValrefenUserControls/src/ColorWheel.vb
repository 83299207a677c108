' Paints an HSL colour chooser onto a Graphics that the caller supplies. The chooser has a hue
' ring, a saturation/luminance box, a grayscale strip, rotated and centred label images, an
' optional reflectance/transmittance bar, illuminated-appearance swatches and palette panels.
' CreateGradient renders the hue ring and the three label bitmaps once, and UpdateDisplay blits
' them on every redraw, so CreateGradient, the rectangles, regions, pixel bounds and scaling
' factors must all be set before any Draw call. Each Draw overload stores the Graphics, the colour
' and the mode flags, then works out marker points from the colour or from the mouse. It writes
' those points back to the fields and ends in UpdateDisplay, which paints everything from the
' shared state. Mouse handling is a small state machine in currentState: SetMouseUp resets it, a
' first Draw with a point picks a region, and later calls keep dragging in that region.
Imports Valrefen.Utilities
Imports Valrefen.Utilities.NumericExtensions

Partial Public Class ColorWheel
    Implements IDisposable
    ' Constants used to draw the color wheel
    Const DEGREES_PER_RADIAN As Double = 180.0 / Math.PI
    ''' <summary>
    ''' 6 × 256 points and colours around the wheel. GetPoints and GetColors arrays both have
    ''' this length; the ring is painted one wedge per colour.
    ''' </summary>
    Const ColorCount As Integer = 6 * 256 ' 1536
    ''' <summary>
    ''' Graphics handed to the latest Draw call; every drawing helper paints through it, and Dispose
    ''' releases it.
    ''' </summary>
    Private g As Graphics
    Private colorImage As Bitmap
    Private colorPoint As Point
    ''' <summary>
    ''' Stays False until the first UpdateDisplay, which then takes previousColor from the colour
    ''' being shown and sets this flag, so later redraws there keep that first colour.
    ''' </summary>
    Private previousColorIsSet As Boolean
    Private luminancePoint As Point
    Private saturationPoint As Point
    Private grayScalePoint As Point
    Private ShowReflectance As Boolean
    Private ShowSRE As Boolean
    Private ShowTransparency As Boolean
    Private ShowFavorites As Boolean
    Private ShowColorPalette As Boolean
    Private currentColorChooserMode As ColorChooserMode
    Private ReflectanceIsLocked As Boolean
    Private TransmittanceIsLocked As Boolean
    Private StaticDescription As Boolean
    ''' <summary>
    ''' True when the colour is treated as gray (hue and saturation bytes both 0): the grayscale
    ''' strip marker and a plain gradient satlum box are drawn instead of the hue ring marker and
    ''' the coloured box.
    ''' </summary>
    Private grayScaleMarkerOn As Boolean

    ' Actual pixel positions for color region
    Private centerPoint As Point
    ''' <summary>
    ''' Hue ring radius in pixels around centerPoint: UpdateColorBandPointer divides the distance
    ''' from the centre by it, and the colour marker is drawn 10 pixels inside it.
    ''' </summary>
    Private radius As Integer
    Private colorRectangle As Rectangle
    Private grayScaleRectangle As Rectangle
    Private satLumRectangle As Rectangle
    Private satLumRectangleTopHalf As Rectangle
    Private satLumRectangleBottomHalf As Rectangle

    ''' <summary>
    ''' Pixel bounds that pointer positions are clamped to: saturation runs along X from
    ''' saturationMin, while luminance and grayscale run along Y, where the Max value is the bottom
    ''' pixel and stands for byte 0.
    ''' </summary>
    Private saturationMin As Integer
    Private saturationMax As Integer
    Private luminanceMin As Integer
    Private luminanceMax As Integer
    Private grayScaleMin As Integer
    Private grayScaleMax As Integer

    Private lblHue As Label
    Private HueLabelImage As Bitmap
    Private HueLabelRectangle As Rectangle
    Private lblSaturation As Label
    Private SatLabelImage As Bitmap
    Private SatLabelRectangle As Rectangle
    Private lblLuminance As Label
    Private LumLabelImage As Bitmap
    Private LumLabelRectangle As Rectangle

    Private reflectanceRectangle As Rectangle
    Private trkReflectance As TrackBar
    Private trkTransmittance As TrackBar

    Private colorRegion As Region
    Private grayScaleRegion As Region
    Private satLumRegion As Region

    Private selectedColorPanel As Panel
    Private previousColorPanel As Panel
    Private iancLowPanel As Panel
    Private iancLowMidPanel As Panel
    Private iancTypicalPanel As Panel
    Private iancMidHighPanel As Panel
    Private iancHighPanel As Panel
    Private iancLowToolTip As ToolTip
    Private iancLowMidToolTip As ToolTip
    Private iancTypicalToolTip As ToolTip
    Private iancMidHighToolTip As ToolTip
    Private iancHighToolTip As ToolTip
    Private iapcLowPanel As Panel
    Private iapcLowMidPanel As Panel
    Private iapcTypicalPanel As Panel
    Private iapcMidHighPanel As Panel
    Private iapcHighPanel As Panel
    Private iapcLowToolTip As ToolTip
    Private iapcLowMidToolTip As ToolTip
    Private iapcTypicalToolTip As ToolTip
    Private iapcMidHighToolTip As ToolTip
    Private iapcHighToolTip As ToolTip

    Private colorPalettePanel1 As Panel
    Private colorPalettePanel2 As Panel
    Private colorPalettePanel3 As Panel
    Private colorPalettePanel4 As Panel
    Private colorPalettePanel5 As Panel
    Private colorPalettePanel6 As Panel
    Private colorPalettePanel7 As Panel
    Private colorPalettePanel8 As Panel
    Private colorPalettePanel9 As Panel

    Private greyScalePalettePanel1 As Panel
    Private greyScalePalettePanel2 As Panel
    Private greyScalePalettePanel3 As Panel
    Private greyScalePalettePanel4 As Panel
    Private greyScalePalettePanel5 As Panel
    Private greyScalePalettePanel6 As Panel
    Private greyScalePalettePanel7 As Panel
    Private greyScalePalettePanel8 As Panel
    Private greyScalePalettePanel9 As Panel

    Private txtDescription As TextBox

    'used to scale the Saturation/Luminance and GrayScale regions
    Private saturationY As Integer
    ''' <summary>
    ''' HSL byte units per pixel: the Update*Pointer methods multiply a pixel offset by these
    ''' factors and the Calc*Point methods divide a byte by them, so a value maps from pixel to byte
    ''' and back.
    ''' </summary>
    Private saturationScalingFactor As Double
    Private luminanceX As Integer
    Private luminanceScalingFactor As Double
    Private grayScaleX As Integer
    Private grayScaleScalingFactor As Double

    ''' <summary>
    ''' selectedColor is the colour being shown, fullColor is built from its hue byte alone to shade
    ''' the satlum box, and previousColor is the first colour UpdateDisplay saw.
    ''' </summary>
    Private selectedColor As ValrefenColor
    Private fullColor As ValrefenColor
    Private previousColor As ValrefenColor
    ''' <summary>
    ''' Set once UpdateDisplay has swapped savedRGB back in for a colour whose reflectance is
    ''' exactly 0.99, so that swap happens a single time per instance.
    ''' </summary>
    Private savedRGBFlag As Boolean

    Public Event ColorChanged(ByVal sender As Object, ByVal e As ColorChangedEventArgs)
    ''' <summary>
    ''' Returns the RGB field, which each Draw overload and OnColorChanged overwrite.
    ''' </summary>
    Public ReadOnly Property currentColor As ValrefenColor
        Get
            currentColor = RGB
        End Get
    End Property
    ''' <summary>
    ''' Returns the colour captured on the first UpdateDisplay, which is also what a
    ''' DoubleClickInColor restores.
    ''' </summary>
    Public ReadOnly Property lastColor As ValrefenColor
        Get
            lastColor = previousColor
        End Get
    End Property
    ''' <summary>
    ''' Plain System.Drawing colour of the selected colour, for callers that do not use
    ''' ValrefenColor.
    ''' </summary>
    Public ReadOnly Property Color As System.Drawing.Color
        Get
            Color = selectedColor.Color
        End Get
    End Property

    ''' <summary>
    ''' Replaced by DrawIlluminatedAppearanceColors on each redraw in Reflectance, SRE and
    ''' Transparency modes: the ianc set holds the selected colour at five luminance levels, the
    ''' iapc set the previous colour.
    ''' </summary>
    Public Property iancLowColor As ValrefenColor
    Public Property iancLowMidColor As ValrefenColor
    Public Property iancTypicalColor As ValrefenColor
    Public Property iancMidHighColor As ValrefenColor
    Public Property iancHighColor As ValrefenColor
    Public Property iapcLowColor As ValrefenColor
    Public Property iapcLowMidColor As ValrefenColor
    Public Property iapcTypicalColor As ValrefenColor
    Public Property iapcMidHighColor As ValrefenColor
    Public Property iapcHighColor As ValrefenColor

    ''' <summary>
    ''' Read by UpdateDisplay only when ShowColorPalette is set, which paints them into the nine
    ''' palette panels; each must be non-null by then.
    ''' </summary>
    Public Property colorPalette1Color As ValrefenColor
    Public Property colorPalette2Color As ValrefenColor
    Public Property colorPalette3Color As ValrefenColor
    Public Property colorPalette4Color As ValrefenColor
    Public Property colorPalette5Color As ValrefenColor
    Public Property colorPalette6Color As ValrefenColor
    Public Property colorPalette7Color As ValrefenColor
    Public Property colorPalette8Color As ValrefenColor
    Public Property colorPalette9Color As ValrefenColor

    ''' <summary>
    ''' UpdateDisplay overwrites the luminance byte of each of these on every palette redraw, so any
    ''' luminance set by a caller does not survive.
    ''' </summary>
    Public Property greyScalePalette1Color As ValrefenColor
    Public Property greyScalePalette2Color As ValrefenColor
    Public Property greyScalePalette3Color As ValrefenColor
    Public Property greyScalePalette4Color As ValrefenColor
    Public Property greyScalePalette5Color As ValrefenColor
    Public Property greyScalePalette6Color As ValrefenColor
    Public Property greyScalePalette7Color As ValrefenColor
    Public Property greyScalePalette8Color As ValrefenColor
    Public Property greyScalePalette9Color As ValrefenColor


    ''' <summary>
    ''' Colour last drawn or reported; currentColor returns it, and UpdateDisplay reads and may
    ''' replace it.
    ''' </summary>
    Private RGB As ValrefenColor
    Private savedRGB As ValrefenColor
    ''' <summary>
    ''' Stores the colour before raising the event, so a handler that reads currentColor sees the
    ''' new value.
    ''' </summary>
    Protected Overridable Sub OnColorChanged(ByRef RGB As ValrefenColor)
        Me.RGB = RGB
        Dim e As ColorChangedEventArgs = New ColorChangedEventArgs(RGB)
        RaiseEvent ColorChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Frees the hue ring bitmap, the three hit-test regions and the Graphics stored by the last
    ''' Draw; the Nothing checks let it run before any drawing has happened.
    ''' </summary>
    Private Sub Dispose() Implements System.IDisposable.Dispose
        If Not colorImage Is Nothing Then colorImage.Dispose()
        If Not colorRegion Is Nothing Then colorRegion.Dispose()
        If Not grayScaleRegion Is Nothing Then grayScaleRegion.Dispose()
        If Not satLumRegion Is Nothing Then satLumRegion.Dispose()
        If Not g Is Nothing Then g.Dispose()
    End Sub

    ''' <summary>
    ''' Maps a mode onto the five Show flags read by UpdateDisplay: only the two Standard modes show
    ''' palettes, and Reflectance, SRE and Transparency turn on the illuminated swatches. A value
    ''' outside these cases leaves the flags from the previous call unchanged.
    ''' </summary>
    Private Sub SetColorChooserMode(ByVal mode As ColorChooserMode)
        Select Case mode
            Case Valrefen.UserControls.ColorChooserMode.Standard
                ShowReflectance = False
                ShowSRE = False
                ShowTransparency = False
                ShowFavorites = False
                ShowColorPalette = True
            Case Valrefen.UserControls.ColorChooserMode.StandardWithFavorites
                ShowReflectance = False
                ShowSRE = False
                ShowTransparency = False
                ShowFavorites = True
                ShowColorPalette = True
            Case Valrefen.UserControls.ColorChooserMode.Reflectance
                ShowReflectance = True
                ShowSRE = False
                ShowTransparency = False
                ShowFavorites = True
                ShowColorPalette = False
            Case Valrefen.UserControls.ColorChooserMode.SpectralRadiantEmittance
                ShowReflectance = False
                ShowSRE = True
                ShowTransparency = False
                ShowFavorites = True
                ShowColorPalette = False
            Case Valrefen.UserControls.ColorChooserMode.Transparency
                ShowReflectance = False
                ShowSRE = False
                ShowTransparency = True
                ShowFavorites = True
                ShowColorPalette = False
        End Select
    End Sub

    ''' <summary>
    ''' Lets the host end a drag: the next Draw that has a mouse point will classify its region
    ''' again instead of continuing the current drag.
    ''' </summary>
    Public Sub SetMouseUp()
        currentState = ColorChooserMouseState.MouseUp
    End Sub

    ''' <summary>
    ''' Gives the rectangle a sunken look. Two dark lines run along the top and left edges, 2 and 1
    ''' pixels outside it, and one white line runs 1 pixel outside the right and bottom edges. The
    ''' pens are disposed at the end.
    ''' </summary>
    Private Sub AddDimensionToRectangle(ByVal subjectRectangle As Rectangle)
        Dim p1 As Pen = New Pen(Color.DarkGray, 1)
        Dim p2 As Pen = New Pen(Color.DimGray, 1)
        Dim p3 As Pen = New Pen(Color.White, 1)

        'draw top border of rectangle
        g.DrawLine(p1, subjectRectangle.Left - 2, subjectRectangle.Top - 2, subjectRectangle.Right + 2, subjectRectangle.Top - 2)
        g.DrawLine(p2, subjectRectangle.Left - 1, subjectRectangle.Top - 1, subjectRectangle.Right + 1, subjectRectangle.Top - 1)

        ' draw left border of rectangle
        g.DrawLine(p1, subjectRectangle.Left - 2, subjectRectangle.Top - 2, subjectRectangle.Left - 2, subjectRectangle.Bottom + 1)
        g.DrawLine(p2, subjectRectangle.Left - 1, subjectRectangle.Top - 1, subjectRectangle.Left - 1, subjectRectangle.Bottom)

        ' draw right border of rectangle
        g.DrawLine(p3, subjectRectangle.Right + 1, subjectRectangle.Top, subjectRectangle.Right + 1, subjectRectangle.Bottom + 1)

        ' draw bottom rectangle
        g.DrawLine(p3, subjectRectangle.Left, subjectRectangle.Bottom + 1, subjectRectangle.Right, subjectRectangle.Bottom + 1)
        p1.Dispose()
        p2.Dispose()
        p3.Dispose()
    End Sub

    ''' <summary>
    ''' Mouse state machine. MouseUp plus a point becomes a Click* state, and the mouse-point Draw
    ''' then promotes it to the matching Drag* state until SetMouseUp resets it.
    ''' </summary>
    Private currentState As ColorChooserMouseState
    Private previousColorToolTip As ToolTip
    Private selectedColorToolTip As ToolTip
    ''' <summary>
    ''' Scratch text for CreateToolTipBalloon; each call overwrites all three strings.
    ''' </summary>
    Private toolTipRGBInfo As String
    Private toolTipHSLInfo As String
    Private toolTipReflectanceInfo As String

    ''' <summary>
    ''' Marker positions for a colour given directly rather than by the mouse. In colour mode it
    ''' sets the ring point from hue and saturation, plus the saturation and luminance pointers. In
    ''' grayscale mode it sets the grayscale and luminance points, and the saturation point is left
    ''' as the caller passed it.
    ''' </summary>
    Private Sub CalcCoordsAndUpdate(ByRef RGB As ValrefenColor, ByRef newSaturationPoint As Point, ByRef newLuminancePoint As Point, ByRef newGrayScalePoint As Point)
        If Not grayScaleMarkerOn Then
            ' Hue bytes run 0 to 239 around a full turn, so for example HueByte 60 gives
            ' 60/239*360, about 90.4 degrees. The saturation byte serves as the distance from the
            ' centre.
            Me.colorPoint = GetPoint(RGB.HueByte / 239 * 360, RGB.SaturationByte, Me.centerPoint)
            newLuminancePoint = CalcLuminancePoint(RGB.LuminanceByte)
            newSaturationPoint = CalcSaturationPoint(RGB.SaturationByte)
        Else
            newGrayScalePoint = CalcGrayScalePoint(RGB.LuminanceByte)
            newLuminancePoint = CalcLuminancePoint(RGB.LuminanceByte)
        End If
    End Sub

    ''' <summary>
    ''' Screen angle of a point relative to the wheel centre, in whole degrees 0 to 359, counted
    ''' counter-clockwise from the right with Y pointing up, which is the same sense as GetPoint and
    ''' the ring wedges.
    ''' </summary>
    Private Shared Function CalcDegrees(ByVal pt As Point) As Integer
        Dim degrees As Integer
        If pt.X = 0 Then
            ' A vertical offset cannot go through Atan (division by zero): straight down (positive
            ' screen Y) is 270 and straight up is 90, and the centre itself also gives 90.
            degrees = If(pt.Y > 0, 270, 90)
        Else
            ' Atan is negated because screen Y grows downward. Left-half points add 180, and the
            ' Mod brings negatives into range. For example (10,10), right and below, gives -45,
            ' which becomes 315, while (-10,-10), left and above, gives -45+180 = 135.
            degrees = CInt(-Math.Atan(pt.Y / pt.X) * DEGREES_PER_RADIAN)
            If pt.X < 0 Then degrees = degrees + 180
            degrees = ((degrees) + 360) Mod 360
        End If

        Return degrees
    End Function

    ''' <summary>
    ''' Inverse of the grayscale drag mapping: luminance 0 lands on grayScaleMax (the bottom), and
    ''' each scaling-factor step of luminance moves one pixel up.
    ''' </summary>
    Private Function CalcGrayScalePoint(ByVal grayScalePt As Integer) As Point
        CalcGrayScalePoint = New Point(grayScaleX, CInt(grayScaleMax - grayScalePt / grayScaleScalingFactor))
    End Function

    ''' <summary>
    ''' Derives four companion luminances around a typical value in 0 to 239, roughly 50 and 100
    ''' below and above it, pulled in near the ends of the range so results stay within 0 to 239.
    ''' The typical value is read-only; the other four are outputs.
    ''' </summary>
    Private Shared Sub CalcIllumAppearanceValues(ByRef lowLumValue As Integer, ByRef lowMidLumValue As Integer, ByVal typicalLumValue As Integer, _
                                                 ByRef midHighLumValue As Integer, ByRef highLumValue As Integer)
        ' Dark case: at 50 or below there is no room for a -50 step, so low is 0 and lowMid is
        ' half the value, for example 30 gives lowMid 30 - 15 = 15.
        If (typicalLumValue - 50) <= 0 Then
            lowLumValue = 0
            lowMidLumValue = CByte(typicalLumValue - (typicalLumValue \ 2))
            If lowMidLumValue < 0 Then
                lowMidLumValue = 0
            End If
        ElseIf (typicalLumValue - 100) <= 0 Then
            lowLumValue = 0
            lowMidLumValue = CByte(typicalLumValue - ((typicalLumValue - 50) \ 2))
            If lowMidLumValue < 20 Then
                lowMidLumValue = 20
            End If
        Else
            ' For values above 100 both steps fit: for example 160 gives low 60 and lowMid 110.
            lowLumValue = typicalLumValue - 100
            lowMidLumValue = typicalLumValue - 50
        End If

        ' Bright case: from 189 upward, high is 239 and midHigh sits halfway to the top, for
        ' example 200 gives 200 + 19 = 219 and 239 gives 239.
        If (typicalLumValue + 50) >= 239 Then
            highLumValue = 239
            midHighLumValue = CByte(typicalLumValue + ((239 - typicalLumValue) \ 2))
            If midHighLumValue > 239 Then
                midHighLumValue = 239
            End If
        ElseIf (typicalLumValue + 100) >= 239 Then
            highLumValue = 239
            midHighLumValue = CByte(typicalLumValue + ((189 - typicalLumValue) \ 2))
            If midHighLumValue > 220 Then
                midHighLumValue = 220
            End If
        Else
            ' Below 139 both steps fit: for example 30 gives midHigh 80 and high 130.
            midHighLumValue = typicalLumValue + 50
            highLumValue = typicalLumValue + 100
        End If

    End Sub


    ''' <summary>
    ''' Luminance 0 is at the bottom bound luminanceMax and higher luminance moves up, so with a
    ''' factor of 1, luminance 239 lands at luminanceMax - 239.
    ''' </summary>
    Private Function CalcLuminancePoint(ByVal luminance As Integer) As Point
        CalcLuminancePoint = New Point(luminanceX, CInt(luminanceMax - luminance / luminanceScalingFactor))
    End Function


    ''' <summary>
    ''' Saturation 0 sits at the left bound and grows rightward on the fixed row saturationY; CInt
    ''' rounds a fractional pixel.
    ''' </summary>
    Private Function CalcSaturationPoint(ByVal saturation As Integer) As Point
        CalcSaturationPoint = New Point(CInt(saturationMin + saturation / saturationScalingFactor), saturationY)
    End Function

    ''' <summary>
    ''' Renders the unchanging images once: the hue ring into colorImage and the three label
    ''' bitmaps, each filled with its label's back colour so it covers the area when blitted.
    ''' UpdateDisplay draws these on every redraw, so this must run first and again whenever the
    ''' rectangles or label text change.
    ''' </summary>
    Private Sub CreateGradient()
        Dim g As Graphics = Nothing
        Dim gL As Graphics = Nothing
        Dim G2 As Graphics = Nothing
        Dim gH As Graphics = Nothing
        Try

            ' Create the color image
            colorImage = New Bitmap(colorRectangle.Width, colorRectangle.Height, Imaging.PixelFormat.Format32bppArgb)
            ' Local g shadows the field, so this Graphics belongs to the bitmap and is disposed in
            ' Finally, while the control's Graphics is left alone.
            g = Graphics.FromImage(colorImage)

            ' Draw the colors image by first filling it with a wedge per hue, counter-clockwise
            ' from 0 degrees as the pick reads it (libgdiplus paints a path gradient brush in its
            ' centre colour only), and then drawing a filled ellipse on top of the image
            Dim colors = GetColors()
            For c = 0 To ColorCount - 1
                Using wedge As New SolidBrush(colors(c))
                    ' GDI+ measures angles clockwise, so a start of -(c+1)*360/1536 with a
                    ' positive sweep covers the counter-clockwise angles c*0.234375 to
                    ' (c+1)*0.234375. Wedge 0 sits just above the right-hand axis, where
                    ' CalcDegrees gives 0 and GetColors puts hue byte 0. The 2 pixel inset on each
                    ' side keeps the ring inside the bitmap.
                    g.FillPie(wedge, 2.0F, 2.0F, colorRectangle.Width - 4.0F, colorRectangle.Height - 4.0F, -(c + 1) * 360.0F / ColorCount, 360.0F / ColorCount)
                End Using
            Next
            Dim myBrush As New SolidBrush(SystemColors.Control)
            Try
                ' The disc is fixed at 110 pixels wide at offset 20, so it is centred at 75,75 in
                ' the image whatever the rectangle size. Only the outer band of the wedges is left
                ' visible as the ring.
                g.FillEllipse(myBrush, 20, 20, 110, 110)
            Finally
                If Not myBrush Is Nothing Then myBrush.Dispose()
            End Try

            ' HSL labels
            Dim lbl As String = lblHue.Text
            Dim saf As StringFormat = New StringFormat()
            Dim i As Integer
            Dim f As Integer

            ' Calculate the size of the text to match it to the rectangle given to DrawString
            Dim sHue As SizeF = New SizeF()
            Dim pHue As Point = New Point()
            HueLabelImage = New Bitmap(HueLabelRectangle.Width, HueLabelRectangle.Height, Imaging.PixelFormat.Format32bppArgb)
            G2 = Graphics.FromImage(HueLabelImage)
            Using labelBrush As New SolidBrush(lblHue.BackColor)
                G2.FillRectangle(labelBrush, 0, 0, HueLabelRectangle.Width, HueLabelRectangle.Height)
            End Using

            ' center and center Hue label
            sHue = G2.MeasureString(lbl, lblHue.Font, New SizeF(HueLabelRectangle.Width, HueLabelRectangle.Height), saf, i, f)
            ' Draw horizontally centered
            pHue = New Point(CInt(HueLabelRectangle.Width / 2 - CInt(sHue.Width / 2)), 0)
            Using labelBrush As New SolidBrush(lblHue.ForeColor)
                G2.DrawString(lbl, lblHue.Font, labelBrush, pHue)
            End Using


            ' center saturation label

            ' Calculate the size of the text to match it to the rectangle given to DrawString
            Dim satLabel As String = lblSaturation.Text
            Dim sSat As SizeF = New SizeF()
            Dim pSat As Point = New Point()
            SatLabelImage = New Bitmap(SatLabelRectangle.Width, SatLabelRectangle.Height, Imaging.PixelFormat.Format32bppArgb)
            gL = Graphics.FromImage(SatLabelImage)
            Using labelBrush As New SolidBrush(lblSaturation.BackColor)
                gL.FillRectangle(labelBrush, 0, 0, SatLabelRectangle.Width, SatLabelRectangle.Height)
            End Using

            ' center and center Saturation label
            sSat = gL.MeasureString(satLabel, lblSaturation.Font, New SizeF(SatLabelRectangle.Width, SatLabelRectangle.Height), saf, i, f)
            ' Draw horizontally centered
            pSat = New Point(CInt((SatLabelRectangle.Width / 2) - CInt(sSat.Width / 2)), 0)
            Using labelBrush As New SolidBrush(lblSaturation.ForeColor)
                gL.DrawString(satLabel, lblSaturation.Font, labelBrush, pSat)
            End Using

            ' center luminance label

            ' Calculate the size of the text to match it to the rectangle given to DrawString
            Dim lumLabel As String = lblLuminance.Text
            Dim sLum As SizeF = New SizeF()
            Dim pLum As Point = New Point()
            LumLabelImage = New Bitmap(LumLabelRectangle.Width, LumLabelRectangle.Height, Imaging.PixelFormat.Format32bppArgb)
            gH = Graphics.FromImage(LumLabelImage)
            Using labelBrush As New SolidBrush(lblLuminance.BackColor)
                gH.FillRectangle(labelBrush, 0, 0, LumLabelRectangle.Width, LumLabelRectangle.Height)
            End Using
            ' Rotating by -90 and then appending a shift by the bitmap height turns text that is
            ' drawn left to right into text running bottom to top, still inside the bitmap.
            gH.RotateTransform(-90)
            gH.TranslateTransform(0, LumLabelRectangle.Height, Drawing2D.MatrixOrder.Append)

            ' center and center Luminance label
            sLum = gH.MeasureString(lumLabel, lblLuminance.Font, New SizeF(LumLabelRectangle.Height, LumLabelRectangle.Width), saf, i, f)
            ' Draw horizontally centered
            pLum = New Point(CInt(LumLabelRectangle.Height / 2 - CInt(sLum.Width / 2)), 5)
            Using labelBrush As New SolidBrush(lblLuminance.ForeColor)
                gH.DrawString(lumLabel, lblLuminance.Font, labelBrush, pLum)
            End Using
            saf.Dispose()
        Finally
            ' Every Graphics made here is released even if a bitmap or text call throws part way
            ' through.
            If Not g Is Nothing Then g.Dispose()
            If Not G2 Is Nothing Then G2.Dispose()
            If Not gL Is Nothing Then gL.Dispose()
            If Not gH Is Nothing Then gH.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Hides the tooltips without painting anything.
    ''' </summary>
    Public Sub Draw()
        HideToolTips()
    End Sub

    ''' <summary>
    ''' Redraws for a colour set by code, not by the mouse: the state machine is left alone and
    ''' ColorChanged is not raised. Points are copied into locals, updated, and written back before
    ''' UpdateDisplay reads them.
    ''' </summary>
    Public Sub Draw(ByVal g As System.Drawing.Graphics, ByRef RGB As ValrefenColor, ByVal mode As ColorChooserMode)
        Dim colorPoint As Point = Me.colorPoint
        Dim grayScalePoint As Point
        Dim luminancePoint As Point = Me.luminancePoint
        Dim saturationPoint As Point = Me.saturationPoint
        grayScalePoint = Me.grayScalePoint

        ' Stored first because every helper below, UpdateDisplay included, paints through the
        ' field.
        Me.g = g
        Me.RGB = RGB
        Me.SetColorChooserMode(mode)

        ' Gray-mode hysteresis: it switches on only when both hue and saturation bytes are 0 and
        ' off only when either is nonzero, so the point calculation below matches the colour.
        If Not grayScaleMarkerOn Then
            If RGB.HueByte = 0 AndAlso RGB.SaturationByte = 0 Then grayScaleMarkerOn = True
        Else
            If RGB.HueByte > 0 OrElse RGB.SaturationByte > 0 Then grayScaleMarkerOn = False
        End If

        ' The locals are passed ByRef, so the recalculated saturation, luminance and grayscale
        ' points come back in them.
        CalcCoordsAndUpdate(RGB, saturationPoint, luminancePoint, grayScalePoint)
        Me.RGB = RGB
        selectedColor = RGB
        fullColor = New ValrefenColor(RGB.HueByte)

        ' The locals go back into the fields here, which UpdateDisplay and the next Draw then
        ' read.
        Me.colorPoint = colorPoint
        Me.luminancePoint = luminancePoint
        Me.saturationPoint = saturationPoint
        Me.grayScalePoint = grayScalePoint

        UpdateDisplay()
    End Sub

    ''' <summary>
    ''' Mouse-driven redraw. The first call after MouseUp picks the region under the point, and that
    ''' and later calls move that region's pointer and recompute RGB, which goes back to the caller
    ''' ByRef. ColorChanged is raised only when a region moved a pointer.
    ''' </summary>
    Public Sub Draw(ByVal g As System.Drawing.Graphics, ByVal mousePoint As Point, ByRef RGB As ValrefenColor, ByVal mode As ColorChooserMode)
        Dim colorPoint As Point = Me.colorPoint
        Dim grayScalePoint As Point
        Dim luminancePoint As Point = Me.luminancePoint
        Dim saturationPoint As Point = Me.saturationPoint
        grayScalePoint = Me.grayScalePoint

        Me.g = g
        Me.RGB = RGB
        Me.SetColorChooserMode(mode)

        Dim updateColorPtr As Boolean

        ' current state is mouse up
        ' this is not possible unless the mouse button is down
        ' if the mouse pointer x,y coordinates are within the color wheel,
        '    the saturation/luminance,GrayScale region, then the click point 
        '    is in the respective region
        ' otherwise, the click point is outside the region
        ' finally, set the current state to the desired state
        If currentState = ColorChooserMouseState.MouseUp Then
            ' Point.IsEmpty is true for (0,0), so a call without a real point leaves the state at
            ' MouseUp and changes nothing.
            If Not mousePoint.IsEmpty Then
                ' Regions are tested in this order, so where they overlap the grayscale strip
                ' beats the satlum box, which beats the hue ring.
                If grayScaleRegion.IsVisible(mousePoint) Then
                    currentState = ColorChooserMouseState.ClickOnGrayScale
                ElseIf satLumRegion.IsVisible(mousePoint) Then
                    currentState = ColorChooserMouseState.ClickOnSatLum
                ElseIf colorRegion.IsVisible(mousePoint) Then
                    currentState = ColorChooserMouseState.ClickOnColor
                Else
                    currentState = ColorChooserMouseState.ClickOutsideRegion
                    ' A press outside every region changes no colour, but the pointers are set
                    ' from the current colour so the redraw shows them where that colour puts
                    ' them.
                    saturationPoint = CalcSaturationPoint(RGB.SaturationByte)
                    luminancePoint = CalcLuminancePoint(RGB.LuminanceByte)
                End If
            End If
        End If

        ' Drag states share their click state's handler, so once a drag starts in a region it
        ' keeps editing that region even if the pointer leaves it; the handlers clamp positions to
        ' the region bounds.
        Select Case currentState
            Case ColorChooserMouseState.ClickOnGrayScale, ColorChooserMouseState.DragInGrayScale
                UpdateGrayScalePointer(mousePoint, RGB, saturationPoint, luminancePoint, grayScalePoint)
                updateColorPtr = True
            Case ColorChooserMouseState.ClickOnSatLum, ColorChooserMouseState.DragInSatLum
                UpdateSatLumPointers(mousePoint, RGB, saturationPoint, luminancePoint, grayScalePoint)
                updateColorPtr = True
            Case ColorChooserMouseState.ClickOnColor, ColorChooserMouseState.DragInColor
                UpdateColorBandPointer(mousePoint, RGB, colorPoint, saturationPoint, luminancePoint)
                updateColorPtr = True
            Case ColorChooserMouseState.ClickOutsideRegion, ColorChooserMouseState.DragOutsideRegion
                ' no action required for click or drags outside of the wheel
            Case Else
                ' no action required for all other states
        End Select

        HideToolTips()

        ' Runs again after the handlers, because a grayscale or ring update may have changed hue
        ' and saturation.
        If Not grayScaleMarkerOn Then
            If RGB.HueByte = 0 AndAlso RGB.SaturationByte = 0 Then grayScaleMarkerOn = True
        Else
            If RGB.HueByte > 0 OrElse RGB.SaturationByte > 0 Then grayScaleMarkerOn = False
        End If

        Me.RGB = RGB
        selectedColor = RGB
        fullColor = New ValrefenColor(RGB.HueByte)
        ' Promotes a click to its drag state, so the next call skips region classification until
        ' SetMouseUp resets the state to MouseUp.
        Select Case currentState
            Case ColorChooserMouseState.ClickOnGrayScale
                currentState = ColorChooserMouseState.DragInGrayScale
            Case ColorChooserMouseState.ClickOnSatLum
                currentState = ColorChooserMouseState.DragInSatLum
            Case ColorChooserMouseState.ClickOnColor
                currentState = ColorChooserMouseState.DragInColor
            Case ColorChooserMouseState.ClickOutsideRegion
                currentState = ColorChooserMouseState.DragOutsideRegion
            Case ColorChooserMouseState.DragInGrayScale,
                ColorChooserMouseState.DragInColor,
                ColorChooserMouseState.DragInSatLum,
                ColorChooserMouseState.DragOutsideRegion
                ' do nothing
            Case ColorChooserMouseState.MouseDown,
                ColorChooserMouseState.MouseUp,
                ColorChooserMouseState.ReleaseOutsideRegion,
                ColorChooserMouseState.DoubleClickInColor,
                ColorChooserMouseState.CalculateTransmittance
                ' do nothing
        End Select

        Me.colorPoint = colorPoint
        Me.luminancePoint = luminancePoint
        Me.saturationPoint = saturationPoint
        Me.grayScalePoint = grayScalePoint

        UpdateDisplay()
        ' ColorChanged fires only when a region handled the point. Clicks outside and other
        ' states redraw silently. It fires once the wheel is drawn: its handler shows or hides the
        ' saturation warning, which under Mono repaints the form at once and ends this Graphics.
        If updateColorPtr Then OnColorChanged(RGB)
    End Sub

    ''' <summary>
    ''' Handles one-shot mouse events that the host reports as a state. It recomputes all three
    ''' pointers from the resulting colour, sets the caller's mouseState back to MouseUp, and raises
    ''' ColorChanged before the display is redrawn.
    ''' </summary>
    Public Sub Draw(ByVal g As Graphics, ByRef mouseState As ColorChooserMouseState, ByRef RGB As ValrefenColor, ByVal mode As ColorChooserMode)
        Dim colorPoint As Point = Me.colorPoint
        Dim grayScalePoint As Point
        Dim luminancePoint As Point = Me.luminancePoint
        Dim saturationPoint As Point = Me.saturationPoint
        grayScalePoint = Me.grayScalePoint

        Me.g = g
        Me.RGB = RGB
        Me.SetColorChooserMode(mode)

        Dim updateColorPtr As Boolean
        Select Case mouseState
            Case ColorChooserMouseState.MouseDown
                ' do nothing
            Case ColorChooserMouseState.MouseUp
                ' do nothing
            Case ColorChooserMouseState.ClickOutsideRegion
                ' do nothing
            Case ColorChooserMouseState.DragOutsideRegion
                ' do nothing
            Case ColorChooserMouseState.ReleaseOutsideRegion
                ' Release outside every region selects mid gray, with hue 0, saturation 0 and
                ' luminance 120, and switches to grayscale marking.
                RGB.SetHsl(0, 0, 120)
                updateColorPtr = True
                grayScaleMarkerOn = True
            Case ColorChooserMouseState.ClickOnGrayScale
                ' do nothing
            Case ColorChooserMouseState.DragInGrayScale
                ' do nothing
            Case ColorChooserMouseState.ClickOnSatLum
                ' do nothing
            Case ColorChooserMouseState.DragInSatLum
                ' do nothing
            Case ColorChooserMouseState.ClickOnColor
                ' do nothing
            Case ColorChooserMouseState.DragInColor
                ' do nothing
            Case ColorChooserMouseState.DoubleClickInColor
                ' Double-click in the ring restores the first colour shown while keeping whatever
                ' description is currently typed in the text box.
                RGB = New ValrefenColor(previousColor)
                RGB.Description = txtDescription.Text
                updateColorPtr = True
            Case ColorChooserMouseState.CalculateTransmittance
                ' do nothing
        End Select

        ' Computed from the colour whatever the event, so pointers match even after a reset or
        ' restore; the grayscale point is set even when gray mode is off.
        saturationPoint = CalcSaturationPoint(RGB.SaturationByte)
        luminancePoint = CalcLuminancePoint(RGB.LuminanceByte)
        grayScalePoint = CalcGrayScalePoint(RGB.LuminanceByte)

        HideToolTips()

        ' Written back ByRef so the host's own state does not repeat the event on the next call.
        mouseState = ColorChooserMouseState.MouseUp

        If Not grayScaleMarkerOn Then
            If RGB.HueByte = 0 AndAlso RGB.SaturationByte = 0 Then grayScaleMarkerOn = True
        Else
            If RGB.HueByte > 0 OrElse RGB.SaturationByte > 0 Then grayScaleMarkerOn = False
        End If
        Me.RGB = RGB
        selectedColor = RGB
        fullColor = New ValrefenColor(RGB.HueByte)
        If updateColorPtr Then OnColorChanged(RGB)

        Me.colorPoint = colorPoint
        Me.luminancePoint = luminancePoint
        Me.saturationPoint = saturationPoint
        Me.grayScalePoint = grayScalePoint

        UpdateDisplay()
    End Sub

    ''' <summary>
    ''' Two concentric rings, white 6 pixels and black 8 pixels across, centred on the point so it
    ''' stays visible on any hue; nothing is drawn in gray mode.
    ''' </summary>
    Private Sub DrawColorMarker(ByVal p1 As Point)
        If Not grayScaleMarkerOn Then
            g.DrawEllipse(Pens.White, p1.X - 3, p1.Y - 3, 6, 6)
            g.DrawEllipse(Pens.Black, p1.X - 4, p1.Y - 4, 8, 8)
        End If
    End Sub

    Private Sub DrawGrayScaleBox(ByVal graySelectorRectangle As Rectangle)
        Dim myBrush As New Drawing2D.LinearGradientBrush(graySelectorRectangle, Color.White, Color.Black, Drawing2D.LinearGradientMode.Vertical)
        Dim p As Pen
        Using (myBrush)
            ' One extra pixel of height makes the gradient reach the bottom row, and the white
            ' line on top lines up with the satlum box's top edge.
            g.FillRectangle(myBrush, graySelectorRectangle.Left, graySelectorRectangle.Top, graySelectorRectangle.Width, graySelectorRectangle.Height + 1)
            p = New Pen(Color.White, 1)
            g.DrawLine(p, graySelectorRectangle.Left, graySelectorRectangle.Top, graySelectorRectangle.Right, graySelectorRectangle.Top)
            p.Dispose()
        End Using

        AddDimensionToRectangle(graySelectorRectangle)
    End Sub

    ''' <summary>
    ''' Fills the ten illuminated-appearance swatches. Each of the two colours is shown at the five
    ''' luminances from CalcIllumAppearanceValues and keeps its own hue and saturation. Each panel's
    ''' tooltip reports the values of its swatch.
    ''' </summary>
    Private Sub DrawIlluminatedAppearanceColors(ByVal selectedColor As ValrefenColor, ByVal previousColor As ValrefenColor)
        Dim lowValue As Integer
        Dim lowMidValue As Integer
        Dim midHighValue As Integer
        Dim highValue As Integer
        Dim illumValue As Integer

        illumValue = selectedColor.LuminanceByte
        CalcIllumAppearanceValues(lowValue, lowMidValue, illumValue, midHighValue, highValue)
        ' Each swatch starts from the source colour and then gets only its own luminance byte, so
        ' all five share hue and saturation.
        Me.iancLowColor = New ValrefenColor(selectedColor)
        Me.iancLowColor.LuminanceByte = CByte(lowValue)
        iancLowPanel.BackColor = iancLowColor.HslColor
        Me.iancLowMidColor = New ValrefenColor(selectedColor)
        Me.iancLowMidColor.LuminanceByte = CByte(lowMidValue)
        iancLowMidPanel.BackColor = iancLowMidColor.HslColor
        Me.iancTypicalColor = New ValrefenColor(selectedColor)
        Me.iancTypicalColor.LuminanceByte = CByte(illumValue)
        iancTypicalPanel.BackColor = iancTypicalColor.HslColor
        Me.iancMidHighColor = New ValrefenColor(selectedColor)
        Me.iancMidHighColor.LuminanceByte = CByte(midHighValue)
        iancMidHighPanel.BackColor = iancMidHighColor.HslColor
        Me.iancHighColor = New ValrefenColor(selectedColor)
        Me.iancHighColor.LuminanceByte = CByte(highValue)
        iancHighPanel.BackColor = iancHighColor.HslColor

        CreateToolTipBalloon(iancLowToolTip, iancLowPanel, selectedColor, lowValue)
        CreateToolTipBalloon(iancLowMidToolTip, iancLowMidPanel, selectedColor, lowMidValue)
        CreateToolTipBalloon(iancTypicalToolTip, iancTypicalPanel, selectedColor, illumValue)
        CreateToolTipBalloon(iancMidHighToolTip, iancMidHighPanel, selectedColor, midHighValue)
        CreateToolTipBalloon(iancHighToolTip, iancHighPanel, selectedColor, highValue)

        ' The same five-step set is worked out again around the previous colour's luminance for
        ' the iapc row.
        illumValue = previousColor.LuminanceByte
        CalcIllumAppearanceValues(lowValue, lowMidValue, illumValue, midHighValue, highValue)

        Me.iapcLowColor = New ValrefenColor(previousColor)
        Me.iapcLowColor.LuminanceByte = CByte(lowValue)
        iapcLowPanel.BackColor = iapcLowColor.HslColor
        Me.iapcLowMidColor = New ValrefenColor(previousColor)
        Me.iapcLowMidColor.LuminanceByte = CByte(lowMidValue)
        iapcLowMidPanel.BackColor = iapcLowMidColor.HslColor
        Me.iapcTypicalColor = New ValrefenColor(previousColor)
        Me.iapcTypicalColor.LuminanceByte = CByte(illumValue)
        iapcTypicalPanel.BackColor = iapcTypicalColor.HslColor
        Me.iapcMidHighColor = New ValrefenColor(previousColor)
        Me.iapcMidHighColor.LuminanceByte = CByte(midHighValue)
        iapcMidHighPanel.BackColor = iapcMidHighColor.HslColor
        Me.iapcHighColor = New ValrefenColor(previousColor)
        Me.iapcHighColor.LuminanceByte = CByte(highValue)
        iapcHighPanel.BackColor = iapcHighColor.HslColor

        CreateToolTipBalloon(iapcLowToolTip, iapcLowPanel, previousColor, lowValue)
        CreateToolTipBalloon(iapcLowMidToolTip, iapcLowMidPanel, previousColor, lowMidValue)
        CreateToolTipBalloon(iapcTypicalToolTip, iapcTypicalPanel, previousColor, illumValue)
        CreateToolTipBalloon(iapcMidHighToolTip, iapcMidHighPanel, previousColor, midHighValue)
        CreateToolTipBalloon(iapcHighToolTip, iapcHighPanel, previousColor, highValue)

        iancLowPanel.Visible = True
        iancLowMidPanel.Visible = True
        iancTypicalPanel.Visible = True
        iancMidHighPanel.Visible = True
        iancHighPanel.Visible = True
        iapcLowPanel.Visible = True
        iapcLowMidPanel.Visible = True
        iapcTypicalPanel.Visible = True
        iapcMidHighPanel.Visible = True
        iapcHighPanel.Visible = True

    End Sub

    ''' <summary>
    ''' Builds a colour equal to the given one with its luminance replaced, and passes it to the
    ''' text-building overload.
    ''' </summary>
    Private Sub CreateToolTipBalloon(ByRef toolTip As ToolTip, ByRef subjectPanel As Panel, ByVal tooltipColor As ValrefenColor, ByVal lumValue As Integer)
        Dim color As ValrefenColor
        color = New ValrefenColor(tooltipColor)
        color.LuminanceByte = CByte(lumValue)
        CreateToolTipBalloon(toolTip, subjectPanel, color)

    End Sub

    ''' <summary>
    ''' Sets a three-line tooltip (RGB bytes, HSL bytes, reflectance to 2 decimals) with a 100 ms
    ''' show and reshow delay and a 5 second display, replacing any text the panel had before.
    ''' </summary>
    Private Sub CreateToolTipBalloon(ByRef toolTip As ToolTip, ByRef subjectPanel As Panel, ByVal tooltipColor As ValrefenColor)
        toolTipRGBInfo = String.Format("RGB: {0}, {1}, {2}{3}", tooltipColor.RedByte, tooltipColor.GreenByte, tooltipColor.BlueByte, vbCrLf)
        toolTipHSLInfo = String.Format("HSL: {0}, {1}, {2}{3}", tooltipColor.HueByte, tooltipColor.SaturationByte, tooltipColor.LuminanceByte, vbCrLf)
        toolTipReflectanceInfo = String.Format("Reflectance: {0}", FormatNumber(tooltipColor.Reflectance, 2))
        toolTip.SetToolTip(subjectPanel, String.Format("{0}{1}{2}", toolTipRGBInfo, toolTipHSLInfo, toolTipReflectanceInfo))
        toolTip.IsBalloon = False
        toolTip.InitialDelay = 100
        toolTip.AutoPopDelay = 5000
        toolTip.ReshowDelay = 100
    End Sub

    ''' <summary>
    ''' Paints the saturation/luminance box. In gray mode it is one white-to-black vertical
    ''' gradient. Otherwise one 1-pixel column per saturation byte from 0 to 239 is drawn in each
    ''' half: the top half fades from white down to the colour at that saturation, and the bottom
    ''' half fades from that colour down to black.
    ''' </summary>
    Private Sub DrawSatLumBox(ByVal SatLumBoxColor As ValrefenColor, ByVal satLumRectTop As Rectangle, ByVal satLumRectBot As Rectangle)
        Dim myBrush1 As Drawing2D.LinearGradientBrush = Nothing
        Dim myBrush2 As Drawing2D.LinearGradientBrush = Nothing
        Try
            If grayScaleMarkerOn Then
                Dim grayScaleBrush As New Drawing2D.LinearGradientBrush(satLumRectangle, Color.White, Color.Black, Drawing2D.LinearGradientMode.Vertical)
                Using grayScaleBrush
                    g.FillRectangle(grayScaleBrush, satLumRectangle)
                End Using
                g.DrawLine(Pens.White, satLumRectangle.Left, satLumRectangle.Top, satLumRectangle.Right, satLumRectangle.Top)
            Else
                Dim satColor As ValrefenColor
                Dim tempColor As Color
                Dim myPoint1 As Point
                Dim p As Pen
                Dim pt2 As Point
                Dim sat As Byte = 0
                ' The column for saturation s sits at Left + s, so the box is filled across 240
                ' columns; the counter is a Byte, and its last step from 239 to 240 still fits and
                ' ends the loop.
                Do
                    satColor = New ValrefenColor(SatLumBoxColor)
                    satColor.SaturationByte = sat
                    tempColor = satColor.HslColor
                    myPoint1 = New Point(satLumRectTop.Left + sat, satLumRectTop.Top)
                    pt2 = New Point(satLumRectTop.Left + sat, satLumRectTop.Bottom)
                    ' The brush runs from the column's top to its bottom, so at the top the column
                    ' is white and at the boundary it is the full colour, matching the top of the
                    ' bottom half.
                    myBrush1 = New Drawing2D.LinearGradientBrush(myPoint1, pt2, Color.White, tempColor)
                    p = New Pen(myBrush1)
                    g.DrawLine(p, satLumRectTop.Left + sat, satLumRectTop.Top, satLumRectTop.Left + sat, satLumRectTop.Bottom)
                    p.Dispose()
                    myBrush1.Dispose()

                    pt2 = New Point(satLumRectBot.Left + sat, satLumRectBot.Top)
                    myPoint1 = New Point(satLumRectBot.Left + sat, satLumRectBot.Bottom)
                    ' The start and end points are reversed against the top half: the colour is at
                    ' the top of the bottom half and black at its bottom, and the line leaves out
                    ' one pixel at each end.
                    myBrush2 = New Drawing2D.LinearGradientBrush(pt2, myPoint1, tempColor, Color.Black)
                    p = New Pen(myBrush2)
                    g.DrawLine(p, satLumRectBot.Left + sat, satLumRectBot.Top + 1, satLumRectBot.Left + sat, satLumRectBot.Bottom - 1)
                    p.Dispose()
                    myBrush2.Dispose()

                    sat += CByte(1)
                Loop While sat <= 239
                ' The white top line covers the first row of both gradients, matching the
                ' grayscale box.
                g.DrawLine(Pens.White, satLumRectangle.Left, satLumRectangle.Top, satLumRectangle.Right, satLumRectangle.Top)
            End If
        Finally
            If Not myBrush1 Is Nothing Then myBrush1.Dispose()
            If Not myBrush2 Is Nothing Then myBrush2.Dispose()
        End Try

        AddDimensionToRectangle(satLumRectangle)
    End Sub

    ''' <summary>
    ''' Draws the reflectance bar growing from the left in the selected colour, and a transmittance
    ''' bar growing from the right in a diagonal hatch, each scaled against MaxRgbReflectance over
    ''' the rectangle width.
    ''' </summary>
    Private Sub DrawReflectanceColorBox(ByVal RGB As ValrefenColor)
        ' Reflectance is turned into pixels: for example half of MaxRgbReflectance on a 200 pixel
        ' rectangle puts x 100 pixels right of Left.
        Dim x As Integer = reflectanceRectangle.Left + CInt((RGB.Reflectance / RGB.MaxRgbReflectance * reflectanceRectangle.Width))
        Using controlBrush As Brush = New SolidBrush(SystemColors.Control)
            g.FillRectangle(controlBrush, reflectanceRectangle.Left, reflectanceRectangle.Top, reflectanceRectangle.Width, reflectanceRectangle.Height)
        End Using
        AddDimensionToRectangle(reflectanceRectangle)

        If x < reflectanceRectangle.Left Then x = reflectanceRectangle.Left
        If x > reflectanceRectangle.Right Then x = reflectanceRectangle.Right


        ' Nothing is filled at zero width. When reflectance is almost at its maximum the full
        ' width is filled, so rounding in the ratio cannot leave a gap on the right.
        If x > reflectanceRectangle.Left Then
            Using tempBrush As Brush = New SolidBrush(selectedColor.Color)
                If RGB.Reflectance.AlmostEquals(RGB.MaxRgbReflectance) Then
                    g.FillRectangle(tempBrush, reflectanceRectangle.Left, reflectanceRectangle.Top, reflectanceRectangle.Width, reflectanceRectangle.Height)
                Else
                    g.FillRectangle(tempBrush, reflectanceRectangle.Left, reflectanceRectangle.Top, _
                                    CInt(RGB.Reflectance / RGB.MaxRgbReflectance * reflectanceRectangle.Width), reflectanceRectangle.Height)
                End If
            End Using
        End If

        ' The transmittance edge is measured leftward from Right, and clamping to Left + 1 still
        ' leaves a bar to draw when transmittance reaches the maximum.
        x = reflectanceRectangle.Right - CInt(RGB.Transmittance / RGB.MaxRgbReflectance * reflectanceRectangle.Width)
        If x <= reflectanceRectangle.Left Then x = reflectanceRectangle.Left + 1

        If x < reflectanceRectangle.Right Then

            Dim sreWidth As Integer
            Dim color1 As ValrefenColor
            Dim color2 As ValrefenColor
            Dim value1 As Integer
            Dim value2 As Integer
            Dim value3 As Integer
            Dim value4 As Integer
            Dim value5 As Integer

            ' The hatched width is taken again from the unclamped ratio and drawn leftward from
            ' the right edge.
            sreWidth = CInt(RGB.Transmittance / RGB.MaxRgbReflectance * reflectanceRectangle.Width)
            value3 = selectedColor.LuminanceByte
            CalcIllumAppearanceValues(value1, value2, value3, value4, value5)

            color1 = New ValrefenColor(selectedColor)
            ' The hatch pairs a darker and a lighter luminance of the selected colour. For example
            ' luminance 100 gives lowMid 75 for the first colour and midHigh 150 for the second,
            ' while above 120 the first colour uses the low value.
            If selectedColor.LuminanceByte <= 120 Then
                color1.LuminanceByte = CByte(value2)
            Else
                color1.LuminanceByte = CByte(value1)
            End If
            color2 = New ValrefenColor(selectedColor)
            color2.LuminanceByte = CByte(value4)

            Using myBrush As Brush = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DiagonalCross, color1.Color, color2.Color)
                g.FillRectangle(myBrush, reflectanceRectangle.Right - sreWidth, reflectanceRectangle.Top, sreWidth, reflectanceRectangle.Height)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Converts reflectance to a pixel offset from the rectangle's left, clamped to the width, so
    ''' the track bar's range must cover 0 to that width or setting its Value throws.
    ''' </summary>
    Private Function GetTrackBarReflectanceValue(ByVal RGB As ValrefenColor) As Integer
        Dim x As Integer = reflectanceRectangle.Left + CInt(RGB.Reflectance / RGB.MaxRgbReflectance * reflectanceRectangle.Width)
        If x < reflectanceRectangle.Left Then x = reflectanceRectangle.Left + 1
        If x > reflectanceRectangle.Right Then x = reflectanceRectangle.Right
        Return x - reflectanceRectangle.Left
    End Function

    ''' <summary>
    ''' Same as the reflectance mapping but measured from the right edge, so the value is the
    ''' transmittance bar's width in pixels.
    ''' </summary>
    Private Function GetTrackBarTransmittanceValue(ByVal RGB As ValrefenColor) As Integer
        Dim x As Integer = reflectanceRectangle.Right - CInt(RGB.Transmittance / RGB.MaxRgbReflectance * reflectanceRectangle.Width)
        If x < reflectanceRectangle.Left Then x = reflectanceRectangle.Left + 1
        If x > reflectanceRectangle.Right Then x = reflectanceRectangle.Right
        Return reflectanceRectangle.Right - x
    End Function

    ''' <summary>
    ''' One colour per wedge: index c gets hue byte (c*239)\1536, so the bytes rise from 0 at index
    ''' 0 to 238 at index 1535, with each byte shared by about six neighbouring wedges.
    ''' </summary>
    Private Shared Function GetColors() As Color()
        Dim currentColor As Integer
        Dim colors = New Color(ColorCount - 1) {}
        For currentColor = 0 To 6 * 256 - 1
            colors(currentColor) = ValrefenColor.PrimaryColor(CByte((currentColor * 239) \ (6 * 256)), CByte(239), CByte(239))
        Next
        Return colors
    End Function

    ' Returns the location of a point in the color region at a given angle
    Private Shared Function GetPoint(ByVal degrees As Double, ByVal radius As Double, ByVal centerPoint As Point) As Point
        ' Degrees are converted to radians. The screen Y offset is subtracted because Y grows
        ' downward, and Floor keeps each offset on the lower integer before CInt.
        Dim theta As Double = degrees / DEGREES_PER_RADIAN
        GetPoint = New Point(CInt(centerPoint.X + Math.Floor(radius * Math.Cos(theta))), _
                                   CInt(centerPoint.Y - Math.Floor(radius * Math.Sin(theta))))
    End Function

    ' Returns an array of all points in the color region around the full circle
    Private Shared Function GetPoints(ByVal radius As Double, ByVal centerPoint As Point) As Point()
        Dim currentDegree As Integer
        ' Index i is placed at i*360/1536 degrees, about 0.234 degrees apart, the same angles as
        ' the wedges painted in CreateGradient.
        Dim points = New Point(ColorCount - 1) {}
        For currentDegree = 0 To ColorCount - 1
            points(currentDegree) = GetPoint((CDbl(currentDegree * 360) / (6 * 256)), radius, centerPoint)
        Next
        Return points
    End Function

    ' returns a value from 0 to 8 depending on the location 
    ' of the cursor within the Saturation/Luminance Box
    Private Function GetSatLumPointerLocation(ByVal satPT As Point, ByVal lumPT As Point) As Integer
        ' Codes are compared against the exact edge pixels: 1 to 3 run along the top from left to
        ' right, 4 is the right edge, 5 to 7 run along the bottom from right to left, 8 is the
        ' left edge and 0 is anywhere off the border.
        GetSatLumPointerLocation = 0
        If satPT.X = satLumRectangle.Left Then
            If lumPT.Y = satLumRectangle.Top Then
                GetSatLumPointerLocation = 1
            ElseIf lumPT.Y = satLumRectangle.Bottom Then
                GetSatLumPointerLocation = 7
            Else
                GetSatLumPointerLocation = 8
            End If
        ElseIf satPT.X = satLumRectangle.Right Then
            If lumPT.Y = satLumRectangle.Top Then
                GetSatLumPointerLocation = 3
            ElseIf lumPT.Y = satLumRectangle.Bottom Then
                GetSatLumPointerLocation = 5
            Else
                GetSatLumPointerLocation = 4
            End If
        ElseIf lumPT.Y = satLumRectangle.Top Then
            GetSatLumPointerLocation = 2
        ElseIf lumPT.Y = satLumRectangle.Bottom Then
            GetSatLumPointerLocation = 6
        End If
    End Function

    ''' <summary>
    ''' Sets the hue from the mouse angle around the centre and leaves saturation and luminance
    ''' unchanged, except when coming from gray. The ring marker point follows the mouse, and the
    ''' satlum pointers are re-placed for the new colour.
    ''' </summary>
    Private Sub UpdateColorBandPointer(ByVal mousePoint As Point, ByRef RGB As ValrefenColor, ByRef newColorPoint As Point, ByRef newSaturationPoint As Point, ByRef newLuminancePoint As Point)
        newColorPoint = mousePoint

        Dim pt As New Point(mousePoint.X - centerPoint.X, mousePoint.Y - centerPoint.Y)
        Dim degrees As Integer = CalcDegrees(pt)

        ' Ratio is the distance from the centre divided by the radius, so a value above 1 means
        ' the pointer is beyond the ring.
        Dim ratio As Double = Math.Sqrt(pt.X * pt.X + pt.Y * pt.Y) / radius

        ' Only during a drag is a point outside the ring pulled back onto it along the same angle;
        ' a first click is already inside colorRegion.
        If currentState = ColorChooserMouseState.DragInColor AndAlso ratio > 1 Then
            ' user has dragged outside of color hue ring i.e. may have crossed over the saturation region
            newColorPoint = GetPoint(degrees, radius, centerPoint)
        End If

        ' Leaving gray mode needs a new colour with a nonzero saturation, so a new colour is made
        ' from the hue byte and 120 and the gray flag is cleared.
        If grayScaleMarkerOn Then
            RGB = New ValrefenColor(CByte(degrees * 239 / 360), CByte(120))
            grayScaleMarkerOn = False
        Else
            ' Degrees become a hue byte: 90 gives 59.75, which CByte rounds to 60, and 359 gives
            ' 238.
            RGB.HueByte = CByte(degrees * 239 / 360)
        End If
        newSaturationPoint = CalcSaturationPoint(RGB.SaturationByte)
        newLuminancePoint = CalcLuminancePoint(RGB.LuminanceByte)
    End Sub

    ''' <summary>
    ''' Paints the whole chooser from shared state through the stored Graphics. Order matters:
    ''' cached images first, then colour bookkeeping, panels, the satlum and grayscale boxes, and
    ''' finally markers and pointers drawn over those boxes.
    ''' </summary>
    Private Sub UpdateDisplay()
        g.DrawImage(colorImage, colorRectangle)

        '  HSL labels
        g.DrawImage(HueLabelImage, HueLabelRectangle)
        g.DrawImage(SatLabelImage, SatLabelRectangle)
        g.DrawImage(LumLabelImage, LumLabelRectangle)

        ' When a colour arrives with reflectance exactly 0.99 and the swap has not happened yet,
        ' the colour recorded on the previous redraw replaces it. In every other case the current
        ' colour is recorded for that purpose.
        If (RGB.Reflectance = 0.99) AndAlso Not savedRGBFlag Then
            RGB = savedRGB
            selectedColor = savedRGB
            savedRGBFlag = True
        Else
            savedRGB = RGB
        End If

        ' With StaticDescription set, the text box keeps what the user typed instead of being
        ' reloaded from the colour.
        If Not StaticDescription Then
            txtDescription.Text = RGB.Description
        End If

        selectedColorPanel.BackColor = selectedColor.HslColor

        If Not previousColorIsSet Then
            previousColor = New ValrefenColor(RGB)
            previousColorIsSet = True
            ' Not x <> 0 means x = 0, so a first colour with zero hue and saturation starts in
            ' gray mode with its grayscale marker placed.
            If Not previousColor.HueByte <> 0 AndAlso Not previousColor.SaturationByte <> 0 Then
                grayScaleMarkerOn = True
                grayScalePoint = CalcGrayScalePoint(previousColor.LuminanceByte)
            End If
        End If
        previousColorPanel.BackColor = previousColor.HslColor

        If ShowReflectance Then
            DrawReflectanceColorBox(RGB)
            ' Track bar values come from the same pixel mapping as the bar just drawn, so the
            ' thumbs line up with the bar edges.
            trkReflectance.Value = GetTrackBarReflectanceValue(RGB)
            trkTransmittance.Value = GetTrackBarTransmittanceValue(RGB)
        End If

        CreateToolTipBalloon(selectedColorToolTip, selectedColorPanel, selectedColor)
        CreateToolTipBalloon(previousColorToolTip, previousColorPanel, previousColor)

        ' The illuminated swatches are refreshed only in the three modes that show them; in the
        ' Standard modes their panels keep whatever they last showed.
        If ShowReflectance OrElse ShowSRE OrElse ShowTransparency Then
            DrawIlluminatedAppearanceColors(selectedColor, previousColor)
        End If

        ' The box is shaded from the hue-only colour, so it keeps showing the full range of
        ' saturation and luminance for the current hue.
        DrawSatLumBox(fullColor, satLumRectangleTopHalf, satLumRectangleBottomHalf)
        DrawGrayScaleBox(grayScaleRectangle)

        If ShowColorPalette Then
            colorPalettePanel1.BackColor = colorPalette1Color.Color
            colorPalettePanel2.BackColor = colorPalette2Color.Color
            colorPalettePanel3.BackColor = colorPalette3Color.Color
            colorPalettePanel4.BackColor = colorPalette4Color.Color
            colorPalettePanel5.BackColor = colorPalette5Color.Color
            colorPalettePanel6.BackColor = colorPalette6Color.Color
            colorPalettePanel7.BackColor = colorPalette7Color.Color
            colorPalettePanel8.BackColor = colorPalette8Color.Color
            colorPalettePanel9.BackColor = colorPalette9Color.Color
            colorPalettePanel1.Visible = True
            colorPalettePanel2.Visible = True
            colorPalettePanel3.Visible = True
            colorPalettePanel4.Visible = True
            colorPalettePanel5.Visible = True
            colorPalettePanel6.Visible = True
            colorPalettePanel7.Visible = True
            colorPalettePanel8.Visible = True
            colorPalettePanel9.Visible = True

            '239 , 210, 180, 150, 120, 90, 60, 30, 0
            greyScalePalette1Color.LuminanceByte = CByte(239)
            ' Each grey palette step sets a luminance byte on the stored colour and then reads its
            ' colour back for the panel.
            greyScalePalettePanel1.BackColor = greyScalePalette1Color.Color
            greyScalePalette2Color.LuminanceByte = CByte(210)
            greyScalePalettePanel2.BackColor = greyScalePalette2Color.Color
            greyScalePalette3Color.LuminanceByte = CByte(180)
            greyScalePalettePanel3.BackColor = greyScalePalette3Color.Color
            greyScalePalette4Color.LuminanceByte = CByte(150)
            greyScalePalettePanel4.BackColor = greyScalePalette4Color.Color
            greyScalePalette5Color.LuminanceByte = CByte(120)
            greyScalePalettePanel5.BackColor = greyScalePalette5Color.Color
            greyScalePalette6Color.LuminanceByte = CByte(90)
            greyScalePalettePanel6.BackColor = greyScalePalette6Color.Color
            greyScalePalette7Color.LuminanceByte = CByte(60)
            greyScalePalettePanel7.BackColor = greyScalePalette7Color.Color
            greyScalePalette8Color.LuminanceByte = CByte(30)
            greyScalePalettePanel8.BackColor = greyScalePalette8Color.Color
            greyScalePalette9Color.LuminanceByte = CByte(0)
            greyScalePalettePanel9.BackColor = greyScalePalette9Color.Color

            greyScalePalettePanel1.Visible = True
            greyScalePalettePanel2.Visible = True
            greyScalePalettePanel3.Visible = True
            greyScalePalettePanel4.Visible = True
            greyScalePalettePanel5.Visible = True
            greyScalePalettePanel6.Visible = True
            greyScalePalettePanel7.Visible = True
            greyScalePalettePanel8.Visible = True
            greyScalePalettePanel9.Visible = True

        End If

        ' Draw the point at the given color
        If grayScaleMarkerOn Then
            DrawGrayScaleMarker(grayScalePoint)
        Else
            ' The ring marker is placed from the hue alone, 10 pixels inside the radius, so it
            ' stays on the band whatever the saturation.
            DrawColorMarker(GetPoint(RGB.HueByte / 239 * 360, radius - 10, centerPoint))
        End If

        ' Draw the crosshairs at the given location
        DrawSatLumPointer(saturationPoint, luminancePoint)

        ' Reactivated at the end, after each Draw has turned them off at its start.
        ShowToolTips()
        selectedColorPanel.Visible = True
        previousColorPanel.Visible = True

    End Sub

    ''' <summary>
    ''' Sets a pure gray from the vertical position in the grayscale strip and turns gray mode on.
    ''' Hue and saturation become 0, but the previous colour's transmittance is kept.
    ''' </summary>
    Private Sub UpdateGrayScalePointer(ByVal mousePoint As Point, ByRef RGB As ValrefenColor,
                                       ByRef newSaturationPoint As Point, ByRef newLuminancePoint As Point, ByRef newGrayScalePoint As Point)
        '  update the luminance 
        Dim pt As Point = mousePoint
        ' Y is clamped to the strip, so a drag that leaves it still yields a luminance between the
        ' two ends.
        pt.Y = Math.Max(Math.Min(pt.Y, grayScaleMax), grayScaleMin)
        ' The value read is Transmittance, saved so the new gray keeps it.
        Dim reflectance As Double = RGB.Transmittance
        RGB = New ValrefenColor(CByte(0), CByte(0))
        ' Pixel to luminance: 50 pixels above the bottom with a factor of 2 gives luminance 100,
        ' and CalcGrayScalePoint then divides it back to 50 pixels above grayScaleMax.
        RGB.LuminanceByte = CByte((grayScaleMax - pt.Y) * grayScaleScalingFactor)
        RGB.Transmittance = reflectance
        newSaturationPoint = CalcSaturationPoint(RGB.SaturationByte)
        newLuminancePoint = CalcLuminancePoint(RGB.LuminanceByte)
        newGrayScalePoint = CalcGrayScalePoint(RGB.LuminanceByte)
        grayScaleMarkerOn = True
    End Sub

    Private Sub UpdateLuminancePointer(ByVal mousePoint As Point, ByRef RGB As ValrefenColor, ByRef newLuminancePoint As Point, ByRef newGrayScalePoint As Point)
        '  update the luminance
        Dim pt As Point = mousePoint
        pt.Y = Math.Max(Math.Min(pt.Y, luminanceMax), luminanceMin)
        ' Y is clamped to the luminance bounds and the offset from the bottom is scaled into a
        ' byte; the grayscale marker follows when gray mode is on.
        RGB.LuminanceByte = CByte((luminanceMax - pt.Y) * luminanceScalingFactor)
        newLuminancePoint = CalcLuminancePoint(RGB.LuminanceByte)
        If grayScaleMarkerOn Then
            newGrayScalePoint = CalcGrayScalePoint(RGB.LuminanceByte)
        End If
    End Sub

    Private Sub UpdateSaturationPointer(ByVal mousePoint As Point, ByRef RGB As ValrefenColor, ByRef newSaturationPoint As Point)
        '  update the saturation
        Dim pt As Point = mousePoint
        ' In gray mode saturation must stay 0, so horizontal movement in the box is ignored.
        If Not grayScaleMarkerOn Then
            pt.X = Math.Max(Math.Min(pt.X, saturationMax), saturationMin)
            ' X is clamped to the saturation bounds and the offset from the left is scaled into a
            ' byte, which CalcSaturationPoint then maps back onto the row.
            RGB.SaturationByte = CByte((pt.X - saturationMin) * saturationScalingFactor)
            newSaturationPoint = CalcSaturationPoint(RGB.SaturationByte)
        End If
    End Sub

    ''' <summary>
    ''' One press in the box sets both values: luminance from Y always, and saturation from X unless
    ''' in gray mode, where the grayscale marker is moved to match the new luminance instead.
    ''' </summary>
    Private Sub UpdateSatLumPointers(ByVal mousePoint As Point, ByRef RGB As ValrefenColor, ByRef newSaturationPoint As Point, ByRef newLuminancePoint As Point, ByRef newGrayScalePoint As Point)
        UpdateLuminancePointer(mousePoint, RGB, newLuminancePoint, newGrayScalePoint)
        If Not grayScaleMarkerOn Then
            UpdateSaturationPointer(mousePoint, RGB, newSaturationPoint)
        Else
            newGrayScalePoint = CalcGrayScalePoint(RGB.LuminanceByte)
        End If
    End Sub

    ''' <summary>
    ''' Each Draw turns these tooltips off while the panels are being repainted.
    ''' </summary>
    Private Sub HideToolTips()

        selectedColorToolTip.Active = False
        previousColorToolTip.Active = False
        iancLowToolTip.Active = False
        iancLowMidToolTip.Active = False
        iancTypicalToolTip.Active = False
        iancMidHighToolTip.Active = False
        iancHighToolTip.Active = False
        iapcLowToolTip.Active = False
        iapcLowMidToolTip.Active = False
        iapcTypicalToolTip.Active = False
        iapcMidHighToolTip.Active = False
        iapcHighToolTip.Active = False

    End Sub

    ''' <summary>
    ''' Turns the same twelve tooltips back on once UpdateDisplay has given them fresh text.
    ''' </summary>
    Private Sub ShowToolTips()
        selectedColorToolTip.Active = True
        previousColorToolTip.Active = True
        iancLowToolTip.Active = True
        iancLowMidToolTip.Active = True
        iancTypicalToolTip.Active = True
        iancMidHighToolTip.Active = True
        iancHighToolTip.Active = True
        iapcLowToolTip.Active = True
        iapcLowMidToolTip.Active = True
        iapcTypicalToolTip.Active = True
        iapcMidHighToolTip.Active = True
        iapcHighToolTip.Active = True
    End Sub

End Class
