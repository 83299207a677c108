' Builds lists of line segments and text labels for lighting plots and turns a finished line list
' into bitmap bytes. The plotting routines fill the parallel arrays PlotX1, PlotY1, PlotX2, PlotY2
' and PlotColor through repeated gsbAddPlotLine calls, and the label arrays through
' gsbAddPlotLabel. BuildPlotImage then reads entries 1 to UBound(PlotX1), draws them on a white
' square with Y flipped so that plot Y grows upward, and returns BMP bytes through BmptoByte.
' PlotPolarLCS and PlotLCSData derive the same centre and radius from PlotSize and PlotOffset, so
' the grid and the zone wedges line up. Both resize PlotX1 on entry, while PlotTypeBCartesian only
' appends and reads the shared angle tables gsnHorAngles and gsnVertAngles.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Math

Partial Public Class utilities
    Implements IDisposable

#Region "Graph Plots of Photopic Data"

    'This subroutine plots Photopic Data in the horizontal or the vertical plane
    Public Sub PlotTypeBCartesian(ByRef PlotSize As Single, ByRef Axis As Short, ByRef AxisColor As Integer, ByRef PlotX1() As Single, ByRef PlotY1() As Single, ByRef PlotX2() As Single, ByRef PlotY2() As Single, ByRef PlotColor() As Integer, ByRef InclLabels As Boolean, ByRef LabelColor As Integer, ByRef LabelFontFlag As Integer, ByRef LabelStr As String, ByRef MaxCD As Double, ByRef PlotLabel() As String, ByRef PlotLabelX() As Single, ByRef PlotLabelY() As Single, ByRef PlotLabelColor() As Integer, ByRef PlotLabelFontFlag() As Integer)
        'This Subroutine plots the Photopic candela distribution graph

        'ARGUMENTS
        'PlotX1(), PlotY1(), PlotX2(), PlotY2() - Photopic candela distribution plot line structures
        'PlotColor() - Array of color codes corresponding to the combinations of coordinates defined by the plot line structures PlotX1, PlotX2 etc
        'MaxCD - Maximum candela value scale

        Dim Start, InMin As Short
        Dim OldRadius, Radius, Radians, OldRadians As Single
        Dim InArray As Integer
        Dim OldCD As Double
        Dim CurrentRadius, OldCurrentRadius As Single
        Dim X1, Y1, X2, Y2 As Single
        Dim InLabels As Boolean
        Dim ciScalepct As Short
        Dim w, x, y, z, ArrowMetric, ScaleSize As Single
        Dim ArrowAdd As Single
        Dim LabelColorI As Integer

        ciScalepct = 4

        ' ArrowAdd is MaxCD / 4 / 4, a sixteenth of MaxCD. It is added to every candela value
        ' before scaling, so zero candela plots above Y = 0 instead of on it.
        ArrowAdd = CSng(MaxCD / ciScalepct / 4)

        w = -PlotSize / 2
        x = PlotSize / 2
        z = 0
        y = PlotSize

        ' ScaleSize gives PlotSize/180 units per degree, so -90 to 90 spans PlotSize centred on X
        ' = 0. For example, PlotSize 360 puts 45 degrees at X = 90.
        ScaleSize = PlotSize / 180
        ' ArrowMetric maps MaxCD + ArrowAdd onto PlotSize, so Y runs from PlotSize/17 at 0 cd up
        ' to PlotSize at MaxCD. For example, PlotSize 170 and MaxCD 1600 give ArrowAdd 100 and
        ' ArrowMetric 0.1, so 0 cd lands at Y 10 and 1600 cd at Y 170.
        ArrowMetric = CSng(PlotSize / (MaxCD + ArrowAdd))

        ' Axis 0 walks the horizontal angle table; any other value walks the vertical table.
        If Axis = 0 Then

            ' When the first horizontal angle is not -90, the loop starts at -N and the table is
            ' mirrored: negative indices plot the same angles negated, ahead of the positive ones,
            ' giving a symmetric curve. When the table already starts at -90, only indices 1 to N
            ' are used.
            If Not gsnHorAngles(1) = -90 Then
                InMin = -ginNumberofHorAngles
            Else
                InMin = 1
            End If

            OldRadius = 0

            InLabels = False
            For InArray = InMin To ginNumberofHorAngles
                'Set any angular location set to 0 degrees to 1 to avoid duplication
                If InArray = -1 Then InArray = 1
                ' Jumping from -1 to 1 inside the For also skips index 0. The mirrored copy of
                ' entry 1 is therefore never drawn, and the sweep continues 1, 2 and so on up to
                ' N.
                Start = Abs(InArray)

                Radius = gsnHorAngles(Start)
                If InArray < 0 Then Radius = -Radius
                Radians = Radius
                ' The horizontal angle is passed first, with the second argument set to 0 before
                ' the loop; the vertical branch swaps these roles. Only OldCD is read back, as the
                ' candela value for this point.
                gsbGetCDValue(Radius, OldRadius, OldCD)
                CurrentRadius = Radians
                OldCurrentRadius = CSng(OldCD)
                ' Radians holds the angle in degrees, not radians. X is that angle times
                ' ScaleSize, and Y is the offset candela times ArrowMetric.
                X2 = CurrentRadius * ScaleSize
                Y2 = (OldCurrentRadius + ArrowAdd) * ArrowMetric

                ' The first point only seeds X1/Y1. Each later point closes a segment from the
                ' previous one, so a sweep of N points appends N-1 lines in AxisColor.
                If InArray > InMin Then
                    gsbAddPlotLine(AxisColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, X1, Y1, X2, Y2)
                End If

                X1 = X2
                Y1 = Y2

                ' Only one label is placed: at the first point past 20 degrees, and in AxisColor
                ' when LabelColor is -1.
                If InclLabels = True And InLabels = False Then
                    If Radians > 20 Then
                        If LabelColor = -1 Then
                            LabelColorI = AxisColor
                        Else
                            LabelColorI = LabelColor
                        End If
                        gsbAddPlotLabel(LabelColorI, LabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor, PlotLabelFontFlag, X1, Y1, LabelStr)
                        InLabels = True
                    End If
                End If

            Next InArray

        Else

            ' The vertical sweep decides on mirroring the same way, based on gsnVertAngles(1).
            If Not gsnVertAngles(1) = -90 Then
                InMin = -ginNumberofVertAngles
            Else
                InMin = 1
            End If

            Radius = 0

            InLabels = False
            For InArray = InMin To ginNumberofVertAngles
                'Set any angular location set to 0 degrees to 1 to avoid duplication
                If InArray = -1 Then InArray = 1
                Start = Abs(InArray)

                OldRadius = gsnVertAngles(Start)
                If InArray < 0 Then OldRadius = -OldRadius
                OldRadians = OldRadius
                ' Here the first argument stays 0 and the vertical angle is passed second, the
                ' reverse of the horizontal call.
                gsbGetCDValue(Radius, OldRadius, OldCD)
                CurrentRadius = OldRadians
                OldCurrentRadius = CSng(OldCD)
                X2 = CurrentRadius * ScaleSize
                Y2 = (OldCurrentRadius + ArrowAdd) * ArrowMetric

                If InArray > InMin Then
                    gsbAddPlotLine(AxisColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, X1, Y1, X2, Y2)
                End If

                X1 = X2
                Y1 = Y2

                If InclLabels = True And InLabels = False Then
                    ' The vertical label goes at the first point whose angle exceeds -30 degrees.
                    If OldRadians > -30 Then
                        If LabelColor = -1 Then
                            LabelColorI = AxisColor
                        Else
                            LabelColorI = LabelColor
                        End If
                        gsbAddPlotLabel(LabelColorI, LabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor, PlotLabelFontFlag, X1, Y1, LabelStr)
                        InLabels = True
                    End If
                End If

            Next InArray

        End If

    End Sub

    'Graphs the polar grid, scale labels and zone labels for luminaire lumen zone data
    Public Sub PlotPolarLCS(ByRef PlotSize As Single, ByRef PlotOffset As Single, ByRef NumberPolarRings As Short, ByRef LCSDataType As Short, ByRef MaxLCSValue As Single, ByRef LineColor As Integer, ByRef InclBorder As Boolean, ByRef PlotX1() As Single, ByRef PlotY1() As Single, ByRef PlotX2() As Single, ByRef PlotY2() As Single, ByRef PlotColor() As Integer, ByRef InclGraphLabels As Boolean, ByRef GraphLabelColor As Integer, ByRef GraphLabelFontFlag As Integer, ByRef InclZoneLabels As Boolean, ByRef ZoneLabelColor As Integer, ByRef ZoneLabelFontFlag As Integer, ByRef InclDataTypeLabel As Boolean, ByRef DataTypeLabelColor As Integer, ByRef DataTypeLabelFontFlag As Integer, ByRef PlotLabel() As String, ByRef PlotLabelX() As Single, ByRef PlotLabelY() As Single, ByRef PlotLabelColor() As Integer, ByRef PlotLabelFontFlag() As Integer)
        ' PlotX1 and PlotLabel are cut back to a single slot 0, which BuildPlotImage never draws.
        ' Lines from an earlier call on the same PlotX1 are not kept.
        ReDim PlotX1(0)
        ReDim PlotLabel(0)
        Dim X1, Y1, X2, Y2, MinX, MinY, MaxX, MaxY, BoxMidX, BoxMidY, SideLength, LabelOffset As Single
        Dim PlotMinX, PlotMaxX, PlotMaxY, Radius As Single
        Dim ArrayLCS As Integer
        Dim Ring, Angle As Short
        Dim Radians, RingWidth, MaxLCSWidth As Single
        Dim LabelValue As String
        MinX = 0
        MaxX = PlotSize
        MinY = 0
        MaxY = PlotSize
        PlotMinX = PlotOffset
        PlotMaxX = PlotSize - PlotOffset
        LabelOffset = PlotOffset
        PlotMaxY = PlotSize - PlotOffset
        SideLength = (PlotMaxX - PlotMinX) / 2
        BoxMidX = (MaxX - MinX) / 2
        BoxMidY = (MaxY - MinY) / 2
        ' RingWidth splits the inset radius into equal bands. For example, PlotSize 1000,
        ' PlotOffset 50 and 4 rings give a radius of 450 and a RingWidth of 112.5.
        RingWidth = (PlotMaxX - PlotMinX) / NumberPolarRings / 2
        MaxLCSWidth = RingWidth * NumberPolarRings
        ' The border runs round the full 0..PlotSize square: (0,0), (Max,0), (Max,Max), (0,Max)
        ' and back. Each segment starts where the last ended because X2/Y2 are copied into X1/Y1.
        If InclBorder = True Then
            X1 = MinX
            Y1 = MinY
            X2 = MaxX
            Y2 = MinY
            gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, X1, Y1, X2, Y2)
            X1 = X2
            Y1 = Y2
            X2 = MaxX
            Y2 = MaxY
            gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, X1, Y1, X2, Y2)
            X1 = X2
            Y1 = Y2
            X2 = MinX
            Y2 = MaxY
            gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, X1, Y1, X2, Y2)
            X1 = X2
            Y1 = Y2
            X2 = MinX
            Y2 = MinY
            gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, X1, Y1, X2, Y2)
        End If
        ' The horizontal axis crosses the inset width through the centre. Y1 uses BoxMidX, which
        ' equals BoxMidY because the box is square.
        X1 = PlotMinX
        Y1 = BoxMidX
        X2 = PlotMaxX
        Y2 = BoxMidY
        gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, X1, Y1, X2, Y2)
        X1 = BoxMidX
        Y1 = LabelOffset
        X2 = BoxMidX
        Y2 = PlotMaxY
        gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, X1, Y1, X2, Y2)
        Radius = (PlotMaxX - PlotMinX) / 2
        ' Spokes are measured counterclockwise from +X, and BuildPlotImage's Y flip makes a
        ' positive sine point up. Each spoke starts one unit from the centre, because cos/sin are
        ' not scaled there, and ends at the inset radius. The 0, 90, 180 and 270 directions are
        ' covered by the two axis lines.
        Radians = 10 / 180 * PI
        X1 = CSng(BoxMidX + Cos(Radians))
        Y1 = CSng(BoxMidY + Sin(Radians))
        X2 = CSng(BoxMidX + Cos(Radians) * Radius)
        Y2 = CSng(BoxMidY + Sin(Radians) * Radius)
        gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, X1, Y1, X2, Y2)
        Radians = 170 / 180 * PI
        X1 = CSng(BoxMidX + Cos(Radians))
        Y1 = CSng(BoxMidY + Sin(Radians))
        X2 = CSng(BoxMidX + Cos(Radians) * Radius)
        Y2 = CSng(BoxMidY + Sin(Radians) * Radius)
        gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, X1, Y1, X2, Y2)
        Radians = 190 / 180 * PI
        X1 = CSng(BoxMidX + Cos(Radians))
        Y1 = CSng(BoxMidY + Sin(Radians))
        X2 = CSng(BoxMidX + Cos(Radians) * Radius)
        Y2 = CSng(BoxMidY + Sin(Radians) * Radius)
        gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, X1, Y1, X2, Y2)
        Radians = 210 / 180 * PI
        X1 = CSng(BoxMidX + Cos(Radians))
        Y1 = CSng(BoxMidY + Sin(Radians))
        X2 = CSng(BoxMidX + Cos(Radians) * Radius)
        Y2 = CSng(BoxMidY + Sin(Radians) * Radius)
        gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, X1, Y1, X2, Y2)
        Radians = 240 / 180 * PI
        X1 = CSng(BoxMidX + Cos(Radians))
        Y1 = CSng(BoxMidY + Sin(Radians))
        X2 = CSng(BoxMidX + Cos(Radians) * Radius)
        Y2 = CSng(BoxMidY + Sin(Radians) * Radius)
        gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, X1, Y1, X2, Y2)
        Radians = 300 / 180 * PI
        X1 = CSng(BoxMidX + Cos(Radians))
        Y1 = CSng(BoxMidY + Sin(Radians))
        X2 = CSng(BoxMidX + Cos(Radians) * Radius)
        Y2 = CSng(BoxMidY + Sin(Radians) * Radius)
        gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, X1, Y1, X2, Y2)
        Radians = 330 / 180 * PI
        X1 = CSng(BoxMidX + Cos(Radians))
        Y1 = CSng(BoxMidY + Sin(Radians))
        X2 = CSng(BoxMidX + Cos(Radians) * Radius)
        Y2 = CSng(BoxMidY + Sin(Radians) * Radius)
        gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, X1, Y1, X2, Y2)
        Radians = 350 / 180 * PI
        X1 = CSng(BoxMidX + Cos(Radians))
        Y1 = CSng(BoxMidY + Sin(Radians))
        X2 = CSng(BoxMidX + Cos(Radians) * Radius)
        Y2 = CSng(BoxMidY + Sin(Radians) * Radius)
        gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, X1, Y1, X2, Y2)
        ' Each ring is a 36-sided polygon of 37 points at 10-degree steps. Angle 0 only seeds the
        ' start, because X1/Y1 still hold the previous ring's last point, and 360 closes the loop.
        For Ring = 1 To NumberPolarRings
            For Angle = 0 To 360 Step 10
                ' agiRadians converts degrees to radians.
                Radians = CSng(Angle * agiRadians)
                X2 = CSng(RingWidth * Ring * Cos(Radians) + BoxMidX)
                Y2 = CSng(RingWidth * Ring * Sin(Radians) + BoxMidY)
                If Angle > 0 Then
                    gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, X1, Y1, X2, Y2)
                End If
                X1 = X2
                Y1 = Y2
            Next
        Next
        ' Ring labels sit on the upward vertical axis at each ring radius. Each value is that
        ' ring's share of MaxLCSValue rounded to a whole number; for example, 800 with 4 rings
        ' gives 200, 400, 600 and 800.
        If InclGraphLabels = True Then
            For ArrayLCS = 1 To NumberPolarRings
                X1 = BoxMidX
                Y1 = BoxMidY + RingWidth * ArrayLCS

                LabelValue = CStr(gfnRoundOverloadS((MaxLCSValue * (ArrayLCS / NumberPolarRings)), 0))
                ' Types 1 and 2 are titled as percentages below, so any non-zero type gets a %
                ' suffix.
                If LCSDataType <> 0 Then LabelValue = LabelValue & "%"

                gsbAddPlotLabel(GraphLabelColor, GraphLabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor, PlotLabelFontFlag, X1, Y1, LabelValue)
            Next
            ' Angle labels use fixed offsets from the centre and the inset, not values derived
            ' from PlotSize or RingWidth.
            X1 = BoxMidX - 10
            Y1 = LabelOffset
            LabelValue = "0"
            gsbAddPlotLabel(GraphLabelColor, GraphLabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor, PlotLabelFontFlag, X1, Y1, LabelValue)
            X1 = BoxMidX + 220
            Y1 = LabelOffset + 50
            LabelValue = "30"
            gsbAddPlotLabel(GraphLabelColor, GraphLabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor, PlotLabelFontFlag, X1, Y1, LabelValue)
            X1 = BoxMidX + 400
            Y1 = LabelOffset + 230
            LabelValue = "60"
            gsbAddPlotLabel(GraphLabelColor, GraphLabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor, PlotLabelFontFlag, X1, Y1, LabelValue)
            X1 = BoxMidX + 435
            Y1 = LabelOffset + 380
            LabelValue = "80"
            gsbAddPlotLabel(GraphLabelColor, GraphLabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor, PlotLabelFontFlag, X1, Y1, LabelValue)
            X1 = PlotMaxX
            Y1 = BoxMidY + 10
            LabelValue = "90"
            gsbAddPlotLabel(GraphLabelColor, GraphLabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor, PlotLabelFontFlag, X1, Y1, LabelValue)
            X1 = BoxMidX + 420
            Y1 = LabelOffset + 560
            LabelValue = "100"
            gsbAddPlotLabel(GraphLabelColor, GraphLabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor, PlotLabelFontFlag, X1, Y1, LabelValue)
            X1 = BoxMidX - 250
            Y1 = LabelOffset + 50
            LabelValue = "30"
            gsbAddPlotLabel(GraphLabelColor, GraphLabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor, PlotLabelFontFlag, X1, Y1, LabelValue)
            X1 = BoxMidX - 440
            Y1 = LabelOffset + 230
            LabelValue = "60"
            gsbAddPlotLabel(GraphLabelColor, GraphLabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor, PlotLabelFontFlag, X1, Y1, LabelValue)
            X1 = BoxMidX - 485
            Y1 = LabelOffset + 380
            LabelValue = "80"
            gsbAddPlotLabel(GraphLabelColor, GraphLabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor, PlotLabelFontFlag, X1, Y1, LabelValue)
            X1 = MinX + 5
            Y1 = BoxMidY + 10
            LabelValue = "90"
            gsbAddPlotLabel(GraphLabelColor, GraphLabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor, PlotLabelFontFlag, X1, Y1, LabelValue)
            X1 = BoxMidX - 500
            Y1 = LabelOffset + 560
            LabelValue = "100"
            gsbAddPlotLabel(GraphLabelColor, GraphLabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor, PlotLabelFontFlag, X1, Y1, LabelValue)
        End If
        ' The title is chosen by LCSDataType 0, 1 or 2. Any other value leaves LabelValue holding
        ' whatever it last held.
        If InclDataTypeLabel Then
            X1 = MinX + 20
            Y1 = MaxY - 10
            Select Case LCSDataType
                Case 0
                    LabelValue = "Luminaire Lumens"
                Case 1
                    LabelValue = "% Luminaire Lumens"
                Case 2
                    LabelValue = "% Lamp Lumens"
            End Select
            gsbAddPlotLabel(DataTypeLabelColor, DataTypeLabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor, PlotLabelFontFlag, X1, Y1, LabelValue)
        End If
        ' Front sits toward the right and Back toward the left, both near the low-Y edge; Uplight
        ' sits on the MaxY edge.
        If InclZoneLabels = True Then
            X1 = PlotMaxX - 100
            Y1 = LabelOffset + 5
            LabelValue = "Front"
            gsbAddPlotLabel(ZoneLabelColor, ZoneLabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor, PlotLabelFontFlag, X1, Y1, LabelValue)
            X1 = MinX + 20
            Y1 = LabelOffset + 5
            LabelValue = "Back"
            gsbAddPlotLabel(ZoneLabelColor, ZoneLabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor, PlotLabelFontFlag, X1, Y1, LabelValue)
            X1 = BoxMidX - 60
            Y1 = MaxY
            LabelValue = "Uplight"
            gsbAddPlotLabel(ZoneLabelColor, ZoneLabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor, PlotLabelFontFlag, X1, Y1, LabelValue)
        End If

    End Sub

    ''' <summary>
    ''' Draws the lumen zone values as coloured spans about the same centre that PlotPolarLCS uses,
    ''' with one gsbAddLCSLines call per zone passing that zone's value and colour.
    ''' </summary>
    Public Sub PlotLCSData(ByRef PlotSize As Single, ByRef PlotOffset As Single, ByRef NumberPolarRings As Short, ByRef LCSDataType As Short, ByRef MaxLCSValue As Single, ByRef Fl As Single, ByRef FLColor As Integer, ByRef FM As Single, ByRef FMColor As Integer, ByRef FH As Single, ByRef FHColor As Integer, ByRef FVH As Single, ByRef FVHColor As Integer, ByRef UL As Single, ByRef ULColor As Integer, ByRef UH As Single, ByRef UHColor As Integer, ByRef BVH As Single, ByRef BVHColor As Integer, ByRef BH As Single, ByRef BHColor As Integer, ByRef BM As Single, ByRef BMColor As Integer, ByRef BL As Single, ByRef BLColor As Integer, ByRef PlotX1() As Single, ByRef PlotY1() As Single, ByRef PlotX2() As Single, ByRef PlotY2() As Single, ByRef PlotColor() As Integer)
        ' PlotX1 is reset here too, so grid lines that PlotPolarLCS put into the same PlotX1 are
        ' not kept in it.
        ReDim PlotX1(0)
        Dim MinX, MinY, MaxX, MaxY, BoxMidX, BoxMidY, SideLength, LabelOffset As Single
        Dim PlotMinX, PlotMaxX, PlotMaxY As Single
        Dim ColorI As Integer
        Dim RadianStart, RadianStop, LCSData As Single

        Dim RingWidth, MaxLCSWidth As Single

        MinX = 0
        MaxX = PlotSize
        MinY = 0
        MaxY = PlotSize

        PlotMinX = PlotOffset
        PlotMaxX = PlotSize - PlotOffset
        LabelOffset = PlotOffset
        PlotMaxY = PlotSize - PlotOffset
        ' SideLength is half the inset width, equal to the grid's outer radius. It goes to every
        ' gsbAddLCSLines call together with MaxLCSValue.
        SideLength = (PlotMaxX - PlotMinX) / 2
        BoxMidX = (MaxX - MinX) / 2
        BoxMidY = (MaxY - MinY) / 2
        RingWidth = (PlotMaxX - PlotMinX) / NumberPolarRings / 2
        MaxLCSWidth = RingWidth * NumberPolarRings


        ' The start and stop values are degrees despite their names. The eleven ranges meet end to
        ' end and cover 0 to 360 without gaps or overlaps.
        RadianStart = 0
        RadianStop = 30
        LCSData = Fl
        ColorI = FLColor
        gsbAddLCSLines(RadianStart, RadianStop, BoxMidX, BoxMidY, SideLength, MaxLCSValue, LCSData, ColorI, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor)

        RadianStart = 30
        RadianStop = 60
        LCSData = FM
        ColorI = FMColor
        gsbAddLCSLines(RadianStart, RadianStop, BoxMidX, BoxMidY, SideLength, MaxLCSValue, LCSData, ColorI, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor)

        RadianStart = 60
        RadianStop = 80
        LCSData = FH
        ColorI = FHColor
        gsbAddLCSLines(RadianStart, RadianStop, BoxMidX, BoxMidY, SideLength, MaxLCSValue, LCSData, ColorI, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor)

        RadianStart = 80
        RadianStop = 90
        LCSData = FVH
        ColorI = FVHColor
        gsbAddLCSLines(RadianStart, RadianStop, BoxMidX, BoxMidY, SideLength, MaxLCSValue, LCSData, ColorI, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor)

        ' UL is drawn twice, over 90-100 and 260-270, in ULColor, on both sides of the UH span
        ' from 100 to 260.
        RadianStart = 90
        RadianStop = 100
        LCSData = UL
        ColorI = ULColor
        gsbAddLCSLines(RadianStart, RadianStop, BoxMidX, BoxMidY, SideLength, MaxLCSValue, LCSData, ColorI, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor)

        RadianStart = 100
        RadianStop = 260
        LCSData = UH
        ColorI = UHColor
        gsbAddLCSLines(RadianStart, RadianStop, BoxMidX, BoxMidY, SideLength, MaxLCSValue, LCSData, ColorI, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor)

        RadianStart = 260
        RadianStop = 270
        LCSData = UL
        ColorI = ULColor
        gsbAddLCSLines(RadianStart, RadianStop, BoxMidX, BoxMidY, SideLength, MaxLCSValue, LCSData, ColorI, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor)

        RadianStart = 270
        RadianStop = 280
        LCSData = BVH
        ColorI = BVHColor
        gsbAddLCSLines(RadianStart, RadianStop, BoxMidX, BoxMidY, SideLength, MaxLCSValue, LCSData, ColorI, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor)

        RadianStart = 280
        RadianStop = 300
        LCSData = BH
        ColorI = BHColor
        gsbAddLCSLines(RadianStart, RadianStop, BoxMidX, BoxMidY, SideLength, MaxLCSValue, LCSData, ColorI, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor)

        RadianStart = 300
        RadianStop = 330
        LCSData = BM
        ColorI = BMColor
        gsbAddLCSLines(RadianStart, RadianStop, BoxMidX, BoxMidY, SideLength, MaxLCSValue, LCSData, ColorI, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor)

        RadianStart = 330
        RadianStop = 360
        LCSData = BL
        ColorI = BLColor
        gsbAddLCSLines(RadianStart, RadianStop, BoxMidX, BoxMidY, SideLength, MaxLCSValue, LCSData, ColorI, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor)

    End Sub

#End Region

#Region "Combine Photometric Data"


    ''' <summary>
    ''' Passes every argument unchanged to gsbCombinePhotoData. Because all parameters are ByRef,
    ''' anything it reassigns is seen by this method's caller.
    ''' </summary>
    Public Sub CombinePhotoData(ByRef NewCandlePW() As Double, ByRef LatConvert As String, ByRef VertConvert As String, ByRef ConvertType As Short, ByRef TestDistance As Single, ByRef RelativeX() As Double, ByRef RelativeY() As Double, ByRef RelativeZ() As Double, ByRef RelativeOrient() As Single, ByRef Tilt() As Single, ByRef Roll() As Single, ByRef Spin() As Single, ByRef Factor() As Single, ByRef CutOffAngle() As Single)

        gsbCombinePhotoData(NewCandlePW, LatConvert, VertConvert, ConvertType, TestDistance, RelativeX, RelativeY, RelativeZ, RelativeOrient, Tilt, Roll, Spin, Factor, CutOffAngle)

    End Sub

#End Region

#Region "Graph Plots"

    ''' <summary>
    ''' Renders the line list to an ImageSize square and returns it as BMP file bytes. Entries 1 to
    ''' UBound(PlotX1) are drawn, so PlotY1, PlotX2, PlotY2 and PlotColor need at least that many
    ''' entries.
    ''' </summary>
    Public Function BuildPlotImage(ByRef ImageSize As Integer, ByRef PlotX1() As Single, ByRef PlotY1() As Single, ByRef PlotX2() As Single, ByRef PlotY2() As Single, ByRef PlotColor() As Integer) As Byte()
        'ARGUMENTS
        'PlotX1(), PlotY1(), PlotX2(), PlotY2() - Plot line structures
        'PlotColor() - Array of color codes corresponding to the combinations of coordinates defined by the plot line structures PlotX1, PlotX2 etc

        Dim PlotImage As New Bitmap(ImageSize, ImageSize, PixelFormat.Format32bppArgb)
        Dim g As Graphics = Graphics.FromImage(PlotImage)
        Dim CurrentColor As Color
        Dim iArrayCount As Long


        ' The white fill must come before the loop so that lines are drawn over it.
        g.Clear(Color.White)


        For iArrayCount = 1 To UBound(PlotX1)
            ' PlotColor holds Win32 colour integers in 0x00BBGGRR order, which FromWin32 turns
            ' into a Color.
            CurrentColor = ColorTranslator.FromWin32(PlotColor(iArrayCount))
            Using LinePen As New Pen(CurrentColor)
                ' Subtracting from ImageSize makes plot Y grow upward; for example, Y 10 in a
                ' 500-pixel image is drawn on pixel row 490.
                g.DrawLine(LinePen, PlotX1(iArrayCount), ImageSize - PlotY1(iArrayCount), PlotX2(iArrayCount), ImageSize - PlotY2(iArrayCount))
            End Using
        Next
        ' Graphics is disposed before encoding so that all drawing is in the bitmap. The bitmap is
        ' disposed only after BmptoByte has copied it out.
        g.Dispose()


        BuildPlotImage = BmptoByte(PlotImage)
        PlotImage.Dispose()


    End Function

    ''' <summary>
    ''' Encodes any bitmap as a complete BMP file, header included, in memory.
    ''' </summary>
    Public Function BmptoByte(ByVal _bitmap As Bitmap) As Byte()

        ''Initialize Memorystream
        Dim ms As New IO.MemoryStream()

        ''Save the bitmap onto the MemoryStream ms
        _bitmap.Save(ms, System.Drawing.Imaging.ImageFormat.Bmp)

        ''Convert mempory stream to byte()
        Dim arr As Byte() = ms.ToArray
        ' ToArray copies the whole stream regardless of its position, so arr already holds every
        ' byte before Flush runs.
        ms.Flush()

        ''Return Data
        Return arr

    End Function

#End Region

#Region "IDisposable Support"

    ''' <summary>
    ''' The disposing branch releases nothing. disposedValue is set on every call, so the guarded
    ''' block is entered only the first time.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
            End If
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' After explicit disposal, SuppressFinalize tells the runtime not to call a finalizer for
        ' this object.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
