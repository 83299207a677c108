Option Strict Off
Option Explicit On

Partial Public Class utilities
    Implements IDisposable

    '--FUNCTION: gfnCalcPtxPtSemiIllum()--
    '--PURPOSE:  Calculates illuminance in candela value at Point X,Y,Z
    '   Formerly used for Semi-Cylindrical illuminance calculations but
    '   now only used for test photometry calculations (at this time).
    '--INPUTS:   As defined in parameter list
    '   PtX, PtY, PtZ are used to define location of Point, along with
    '   Meter location's Orientation and orientation of plane thru
    '   the point's vertical-facing Tilt angle.
    'NOTE:   This routine is used for calculation of the illuminance
    'point predominately for test photometry mode (when 1 luminaire
    'in view).  In those cases, this function is called from lamp 1
    'after position has been redefined for each new test lamp.  Lamps
    'of type NORMAL are not redefined and lamp 1's position
    'and orientation is used for them.  Currently, no other modes
    'use this function.
    'NOTE2: in lamp type NORMAL photometry data file was not clockwise,
    'lamp x-axis is opposite z from seeing mirror...reversed here
    '--OUTPUT:  Candela valued at defined Point X, Y and Z's location
    '---------------------------------------------------------------------------
    Function CalcPtxPtSemiIllum(ByRef PtX As Double, ByRef PtY As Double,
                                   ByRef PtZ As Double,
                                   ByRef MtrOrient As Single,
                                   ByRef MtrTilt As Single,
                                   Optional ByRef CandelaValue As Double = 0,
                                  Optional ByRef CdValSet As Boolean = False,
                                  Optional ByRef NoRounding As Boolean = False) As Single


        ' All arguments go on to gfnCalcPtxPtSemiIllum in the same order, and its result is
        ' returned as is.
        Return gfnCalcPtxPtSemiIllum(PtX, PtY, PtZ, MtrOrient, MtrTilt, CandelaValue, CdValSet, NoRounding)

    End Function
    ''' <summary>
    ''' Plots the polar diagram, responds to PlotInfoPolar object
    ''' </summary>
    ''' <param name="PlotSize">Size of the plot</param>
    ''' <param name="NumberPolarRings">Number of polar rings from the origin to edge</param>
    ''' <param name="LineColor">Color for the lines created</param>
    ''' <param name="InclBorder">Indicates if border is desired</param>
    ''' <param name="PlotX1">First X coordinate for total plot lines</param>
    ''' <param name="PlotY1">First Y coordinate for total plot lines</param>
    ''' <param name="PlotX2">Last X coordinate for total plot lines</param>
    ''' <param name="PlotY2">Last Y coordinate for total plot lines</param>
    ''' <param name="PlotColor">Color for each plot line</param>
    ''' <param name="InclLabels">Indicates if labels are desired</param>
    ''' <param name="MaxCD">Maximum candela value</param>
    ''' <param name="LabelColor">Color for each line's labels</param>
    ''' <param name="LabelFontFlag">Indicates if line backgrounds are to be included ( 0 = no; 1 = yes)</param>
    ''' <param name="PlotLabel">Labels to be plotted</param>
    ''' <param name="PlotLabelX">X coordinate for Labels to be </param>
    ''' <param name="PlotLabelY">Y coordinate for Labels to be plotted</param>
    ''' <param name="PlotLabelColor">Color of each line's label</param>
    ''' <param name="PlotLabelFontFlag">Label backgroud color flag for each label</param>
    ''' <remarks></remarks>
    Public Sub PlotPolar(ByRef PlotSize As Single,
                         ByRef NumberPolarRings As Short,
                         ByRef LineColor As Integer,
                         ByRef InclBorder As Boolean,
                         ByRef PlotX1() As Single,
                         ByRef PlotY1() As Single,
                         ByRef PlotX2() As Single,
                         ByRef PlotY2() As Single,
                         ByRef PlotColor() As Integer,
                         ByRef InclLabels As Boolean,
                         ByRef MaxCD As Double,
                         ByRef LabelColor As Integer,
                         ByRef LabelFontFlag As Integer,
                         ByRef PlotLabel() As String,
                         ByRef PlotLabelX() As Single,
                         ByRef PlotLabelY() As Single,
                         ByRef PlotLabelColor() As Integer,
                         ByRef PlotLabelFontFlag() As Integer)
        'PURPOSE: Plot a Polar Diagram
        Dim fxcoord, fycoord, txcoord, tycoord As Single
        ' Builds the polar grid as line and label entries handed to gsbAddPlotLine and
        ' gsbAddPlotLabel; no drawing happens here.
        Dim xmin, ymin, xmax, ymax As Single
        Dim xcenter, ycenter As Single
        Dim Diameter As Single

        '*** Define a standard coordinate system of 0-100 for x and y

        'CodeTidy - 1-30-09
        xmin = 0.0#
        ' Both centres come out as PlotSize / 2 because the plot is square.
        ymin = 0.0#
        xmax = PlotSize
        ymax = PlotSize
        xcenter = (xmax - xmin) / 2
        ycenter = (ymax - ymin) / 2
        ' Diameter is the radial spacing between rings. PlotSize 100 with 5 rings gives 10, so the
        ' outer ring lands at 50, the plot edge.
        Diameter = xmax / NumberPolarRings / 2

        '*** Plot border if required
        'CodeTidy - 1-30-09
        If InclBorder = True Then

            ' Plot the four sides of the rectangular border
            fxcoord = xmin
            fycoord = ymin
            txcoord = xmax
            tycoord = ymin
            gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, fxcoord,
                                fycoord, txcoord, tycoord)

            ' Each side starts where the last one ended, so the four sides must keep this order to
            ' close the rectangle.
            fxcoord = txcoord
            fycoord = tycoord
            txcoord = xmax
            tycoord = ymax
            gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, fxcoord,
                                fycoord, txcoord, tycoord)

            fxcoord = txcoord
            fycoord = tycoord
            txcoord = xmin
            tycoord = ymax
            gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, fxcoord,
                                fycoord, txcoord, tycoord)

            fxcoord = txcoord
            fycoord = tycoord
            txcoord = xmin
            tycoord = ymin
            gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, fxcoord,
                                fycoord, txcoord, tycoord)
        End If

        '=== Draw 0-180 degree Center Line
        fxcoord = xmin
        ' Uses xcenter for a y value; it is the same number because the plot is square.
        fycoord = xcenter
        txcoord = xmax
        tycoord = ycenter
        gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, fxcoord,
                            fycoord, txcoord, tycoord)

        '=== Draw 90-270 degree Center Line
        fxcoord = xcenter
        fycoord = ymin
        txcoord = xcenter
        tycoord = ymax
        gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, fxcoord,
                            fycoord, txcoord, tycoord)

        Dim VectorLength As Single
        ' Half the plot size; the spokes and the outermost ring both end here.
        VectorLength = xmax / 2

        '=== Draw spokes every 10 degrees
        Dim AngleDegrees As Integer
        Dim AngleRadians As Single
        For AngleDegrees = 0 To 360 Step 10
            ' agiRadians is pi / 180, which turns degrees into radians.
            AngleRadians = AngleDegrees * agiRadians
            '*** Draw spokes except on very top and bottom
            'CodeTidy - 1-30-09
            If AngleDegrees <> 0 And AngleDegrees <> 90 And AngleDegrees <> 180 _
                    And AngleDegrees <> 270 And AngleDegrees <> 360 Then
                ' Spokes start at the first ring, leaving the centre clear. The four axis
                ' directions are skipped because the center lines already cover them.
                fxcoord = xcenter + Math.Cos(AngleRadians) * Diameter
                fycoord = ycenter + Math.Sin(AngleRadians) * Diameter
                txcoord = xcenter + Math.Cos(AngleRadians) * VectorLength
                tycoord = ycenter + Math.Sin(AngleRadians) * VectorLength
                gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, fxcoord,
                                fycoord, txcoord, tycoord)
            End If
        Next AngleDegrees

        '=== Draw concentric rings and Labels
        Dim i, I2 As Integer
        Dim LabelStr As String
        ' With NumberPolarRings of 0 or less, no rings or labels are drawn.
        For i = 1 To NumberPolarRings
            ' Draw concentric ring
            For I2 = 0 To 360 Step 10
                ' 37 points from 0 to 360 make 36 chords, and the point at 360 repeats the one at
                ' 0, closing the ring. The first point only seeds the from coordinates, so the
                ' leftover point from the previous ring or spoke is never joined.
                AngleRadians = I2 * agiRadians

                '*** Draw even concentric rings
                txcoord = (Diameter * i) * Math.Cos(AngleRadians) + xcenter
                tycoord = (Diameter * i) * Math.Sin(AngleRadians) + ycenter

                'CodeTidy (1-23-19) - 1-30-09 below is like PolarDiagram from Plotting
                'Handle first time through on turning
                If I2 > 0 Then

                    'Draw the line 
                    gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor,
                                        fxcoord, fycoord, txcoord, tycoord)
                End If

                'this will be the last beginning 
                fxcoord = txcoord
                fycoord = tycoord
            Next I2

            '*** Draw Label
            If InclLabels = True Then
                ' The label sits on the vertical axis at this ring's radius.
                fxcoord = xcenter
                fycoord = ycenter + Diameter * i

                '*** Define Plot Line Label
                LabelStr = Trim(Str(gfnRoundOverloadD(MaxCD * (i / NumberPolarRings), 0)))

                ' LabelStr above is this ring's candela, MaxCD * i / NumberPolarRings rounded to
                ' whole numbers; with MaxCD 1000 and 4 rings, ring 2 reads 500. Str puts a leading
                ' space before positive numbers, which Trim removes.
                gsbAddPlotLabel(LabelColor, LabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel,
                                    PlotLabelColor, PlotLabelFontFlag, fxcoord, fycoord, LabelStr)
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Plots the type B or C diagrams; responds to PlotInfoTypeC object
    ''' </summary>
    ''' <param name="PlotSize">Size of plot in points, typically 100</param>
    ''' <param name="PlotType">Determines type 0=B definition, 1=C definition</param>
    ''' <param name="PlotAngles">Plane angles to be included in the plot</param>
    ''' <param name="AngleColor">Color of the line for each plane angle</param>
    ''' <param name="PlotX1">First X coordinate for total plot lines</param>
    ''' <param name="PlotY1">First Y coordinate for total plot lines</param>
    ''' <param name="PlotX2">Last X coordinate for total plot lines</param>
    ''' <param name="PlotY2">Last Y coordinate for total plot lines</param>
    ''' <param name="PlotColor">Color for each plot line</param>
    ''' <param name="InclLabels">Indicates if labels are desired</param>
    ''' <param name="LabelColor">Color for each line's labels</param>
    ''' <param name="LabelFontFlag">Indicates if line backgrounds are to be included ( 0 = no; 1 = yes)</param>
    ''' <param name="LabelStr">Array of label strings to be plotted</param>
    ''' <param name="MaxCD">maximum candela value</param>
    ''' <param name="PlotLabel">Labels to be plotted</param>
    ''' <param name="PlotLabelX">X coordinate for Labels to be </param>
    ''' <param name="PlotLabelY">Y coordinate for Labels to be plotted</param>
    ''' <param name="PlotLabelColor">Color of each line's label</param>
    ''' <param name="PlotLabelFontFlag">Label backgroud color flag for each label</param>
    ''' <remarks></remarks>
    Public Sub PlotTypeC(ByRef PlotSize As Single,
                            ByRef PlotType As Short,
                            ByRef PlotAngles() As Single,
                            ByRef AngleColor() As Integer,
                            ByRef PlotX1() As Single,
                            ByRef PlotY1() As Single,
                            ByRef PlotX2() As Single,
                            ByRef PlotY2() As Single,
                            ByRef PlotColor() As Integer,
                            ByRef InclLabels As Boolean,
                            ByRef LabelColor As Integer,
                            ByRef LabelFontFlag As Integer,
                            ByRef LabelStr() As String,
                            ByRef MaxCD As Double,
                            ByRef PlotLabel() As String,
                            ByRef PlotLabelX() As Single,
                            ByRef PlotLabelY() As Single,
                            ByRef PlotLabelColor() As Integer,
                            ByRef PlotLabelFontFlag() As Integer)
        '===   PlotTypeC Determines candela plot lines of verticals for
        '   type A (angle=0,360), B (angle=90,270) &
        '   C(angle=180) diagrams.  Need to convert to lines rather
        '   than to raw X/Y candelas now because we have different
        '   coordinate sets for each angle.

        '-- Define local variables
        Dim fxcoord, fycoord, txcoord, tycoord As Single
        ' All output goes into the PlotX1, PlotY1, PlotX2, PlotY2 and PlotColor arrays and the
        ' PlotLabel arrays through gsbAddPlotLine and gsbAddPlotLabel; nothing is drawn here.
        ' PlotType 0 takes the type A path, and any other value takes the type C path.
        Dim eyecoord As Single
        Dim WorkCandela As Double
        Dim WorkAngle, PlotAngle, PlotRadians, PlotRadius As Single
        Dim AngleIndex, NumberAngles As Integer
        Dim LineNum As Single
        Dim VertAngleIndex, HorIndex, TotalNumberLines As Integer
        Dim LabelPlotted As Boolean

        'Local variable for adding type C labels
        Dim VertLabeltoP As Single
        Dim TypeCLabelColor As Integer

        '*** Define a standard coordinate system asdcd of 0-100 for x and y
        Dim xmin, ymin, xmax, ymax As Single
        Dim xcenter, ycenter As Single
        xmin = 0.0#
        ymin = 0.0#
        xmax = PlotSize
        ymax = PlotSize
        xcenter = (xmax - xmin) / 2
        ycenter = (ymax - ymin) / 2

        '*** Setup Types 0/B/C Parameters unique to the type
        If PlotType = 0 Then
            'This section handles the Type A diagram and adds C=180 mirrors oh

            'Add 180 degree angles to allow for the 180 degree mirror
            NumberAngles = UBound(PlotAngles)
            TotalNumberLines = NumberAngles * 2
            ' Each plane needs room for an original line and a mirrored line, at indices 1 to 2 *
            ' NumberAngles. Index 0 stays unused.
            Dim LinePlotAngles(TotalNumberLines) As Single
            Dim LineAngleColor(TotalNumberLines) As Integer
            Dim LineLabelStr(TotalNumberLines) As String

            ' Reused as the fill position. After the loop it is back at 2 * NumberAngles.
            TotalNumberLines = 0
            For AngleIndex = 1 To NumberAngles

                '*** Add 180 degree rotations
                TotalNumberLines = TotalNumberLines + 1
                LinePlotAngles(TotalNumberLines) = PlotAngles(AngleIndex) 'original
                LineAngleColor(TotalNumberLines) = AngleColor(AngleIndex)
                LineLabelStr(TotalNumberLines) = LabelStr(AngleIndex)
                TotalNumberLines = TotalNumberLines + 1
                ' Each plane is followed by its opposite half, so odd indices hold the given
                ' planes and even ones their mirrors. Both share colour and label.
                LinePlotAngles(TotalNumberLines) = PlotAngles(AngleIndex) + 180.0! 'rotated 180
                LineAngleColor(TotalNumberLines) = AngleColor(AngleIndex)

                ' Brought back into 0 to 360: plane 270 gives 450, stored as 90, and 180 gives
                ' 360, stored as 0.
                If LinePlotAngles(TotalNumberLines) >= 360 Then
                    LinePlotAngles(TotalNumberLines) = LinePlotAngles(TotalNumberLines) - 360
                End If
                LineLabelStr(TotalNumberLines) = LabelStr(AngleIndex)
            Next AngleIndex

            'PROCESSING FOR TYPE A
            For AngleIndex = 1 To TotalNumberLines
                'label only once per pair of planes
                If AngleIndex / 2 <> Int(AngleIndex / 2) Then  'is odd = once
                    ' Only the given plane, at an odd index, may take a label. Its mirror starts
                    ' as already labelled, so each pair is labelled once.
                    LabelPlotted = False
                Else
                    LabelPlotted = True
                End If

                '*** Get Actual Angle (0-360) 
                WorkAngle = LinePlotAngles(AngleIndex)
                PlotAngle = WorkAngle

                ' The vertical angles come from the loaded data in ginNumberofVertAngles and
                ' gsnVertAngles, not from any argument.
                For VertAngleIndex = 1 To ginNumberofVertAngles
                    'Get candela in this direction at full radius
                    eyecoord = gsnVertAngles(VertAngleIndex)
                    ' WorkCandela is read right after this call as the candela for this plane and
                    ' vertical angle.
                    gsbGetCDValue(WorkAngle, eyecoord, WorkCandela)

                    '*** Convert vert angles to radians for calc
                    PlotRadians = eyecoord * agiRadians

                    ' Scales so that MaxCD reaches half the plot size. With PlotSize 100 and MaxCD
                    ' 2000, 1000 cd lands 25 from centre.
                    PlotRadius = WorkCandela * (xcenter / MaxCD)

                    ' And binds tighter than Or, so this reads as 0 to 90 inclusive, or above 270
                    ' up to 360. Those planes go to the right of centre and all others are
                    ' mirrored to the left. A plane of exactly 90 goes right, and one of exactly
                    ' 270 goes left.
                    If PlotAngle >= 0 And PlotAngle <= 90 Or PlotAngle > 270 And PlotAngle <= 360 Then
                        txcoord = xcenter + (Math.Sin(PlotRadians) * (PlotRadius))
                    Else 'between 90 and 270 so 180 rotations
                        txcoord = xcenter - (Math.Sin(PlotRadians) * (PlotRadius))
                    End If
                    ' Vertical angle 0 falls on the vertical axis and 90 on the horizontal one.
                    ' Only the sideways offset depends on which side the plane is on.
                    tycoord = ycenter - (Math.Cos(PlotRadians) * (PlotRadius))

                    'plot lines, need 2 points so start on 2nd one
                    If VertAngleIndex > 1 Then
                        ' The first vertical angle only seeds the from point. Each plane gives one
                        ' segment fewer than there are vertical angles, and the last point of the
                        ' previous plane is never joined to this one.
                        gsbAddPlotLine(LineAngleColor(AngleIndex), PlotX1, PlotY1, PlotX2, PlotY2,
                                        PlotColor, fxcoord, fycoord, txcoord, tycoord)
                    End If

                    ' Any label below is placed at this newly reached point.
                    fxcoord = txcoord
                    fycoord = tycoord

                    'NEW CodeTidy - 1-30-09 below put in after the above for C planes
                    'If type is C then, since lines used two points, 
                    '   set the "TO" point as the "FROM" point for the next time
                    '  do we add Type C Labels
                    If InclLabels = True And LabelPlotted = False Then

                        If gsnVertAngles(1) = 90.0! Then
                            ' When the vertical data starts at 90, the label goes on the first
                            ' point past 90 + AngleIndex * 10. Plane 1 is labelled after 100
                            ' degrees and plane 3 after 120, which staggers the labels along the
                            ' curves. If no vertical angle passes the mark, that plane gets no
                            ' label.
                            If eyecoord > 90 + (AngleIndex * 10) Then
                                ' A LabelColor of -1 means each label takes its own line's colour;
                                ' the type C labels follow the same rule.
                                If LabelColor = -1 Then
                                    TypeCLabelColor = LineAngleColor(AngleIndex)
                                Else
                                    TypeCLabelColor = LabelColor
                                End If

                                gsbAddPlotLabel(TypeCLabelColor, LabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor,
                                                PlotLabelFontFlag, fxcoord, fycoord, LineLabelStr(AngleIndex))


                                LabelPlotted = True
                            End If
                        Else
                            'for regular candela values are pretty far apart meaning vert angles low
                            'block out portion that should not get a label via continuum 
                            ' for example 330 will have 350 70 90 ...on plane belwo 180
                            VertLabeltoP = (Int(AngleIndex / 2) + 1) * 20
                            ' With the line above, this sets the vertical angle past which the
                            ' label goes. AngleIndex 1 gives 20, 3 gives 40 - 10 = 30, 5 gives 60
                            ' - 10 = 50, and 7 gives 70. Int floors the Double from /, so 3 / 2
                            ' counts as 1. Only odd indices reach here, because even ones start
                            ' with LabelPlotted True.
                            If VertLabeltoP > 20 Then VertLabeltoP = VertLabeltoP - 10 'check if first...symetric between .. 20-10

                            If eyecoord > VertLabeltoP Then
                                If LabelColor = -1 Then
                                    TypeCLabelColor = LineAngleColor(AngleIndex)
                                Else
                                    TypeCLabelColor = LabelColor
                                End If

                                gsbAddPlotLabel(TypeCLabelColor, LabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor,
                                                PlotLabelFontFlag, fxcoord, fycoord, LineLabelStr(AngleIndex))


                                LabelPlotted = True
                            End If
                        End If
                    End If
                Next VertAngleIndex
            Next AngleIndex
            'END PROCESSING FOR TYPE A - PLOT ALL THE LINES AND HANDLE LABELS
        Else
            'PROCESSING FOR **TYPE C ONLY**

            'Setup Type C parameters
            NumberAngles = UBound(PlotAngles)

            '*** For Type C plot the array of iso candela lab bss
            'Plot curve for each plane of "horizontal angles" C=0-360
            For AngleIndex = 1 To NumberAngles
                ' Reset for each plane, so each plane gets at most one label.
                LabelPlotted = False

                'Define the current angle for the plot line
                WorkAngle = PlotAngles(AngleIndex) 'WorkAngle is the vertical angle passed

                ' The last loaded horizontal angle shows how much of the distribution is stored,
                ' and the rest is drawn by mirroring: 0 means data ending at 0, 90 one quadrant,
                ' 180 one half, 270 three quarters, 360 the full set. Any other last angle matches
                ' no Case, so nothing is drawn for any plane.
                Select Case gsnHorAngles(ginNumberofHorAngles)
                    Case 0.0!
                        ' Horizontal data ends at 0, so the curve is sampled every 10 degrees all
                        ' round, from 0 to 360. The 37 points close the circle, with 360 repeating
                        ' 0.
                        For HorIndex = 0 To 360 Step 10
                            'Get Rotate AngleValue into equivilent Horiz Angles (0-360)
                            LineNum = HorIndex
                            PlotAngle = LineNum

                            'CodeTidy - 1-30-09 - 9 lines instead of old 25
                            'Get the candela value at the WorkAngle and HorAngle "on the curve"
                            gsbGetCDValue(LineNum, WorkAngle, WorkCandela)
                            PlotRadians = PlotAngle * agiRadians
                            PlotRadius = WorkCandela * (xcenter / MaxCD)

                            txcoord = xcenter + (Math.Cos(PlotRadians) * PlotRadius)
                            tycoord = ycenter + (Math.Sin(PlotRadians) * PlotRadius)
                            ' HorIndex runs 0, 10, 20 and so on here, so > 1 skips only the first
                            ' point, which seeds the from coordinates.
                            If HorIndex > 1 Then
                                gsbAddPlotLine(AngleColor(AngleIndex), PlotX1, PlotY1, PlotX2, PlotY2,
                                                PlotColor, fxcoord, fycoord, txcoord, tycoord)
                            End If
                            fxcoord = txcoord
                            fycoord = tycoord

                            'NEW CodeTidy - 1-30-09 below put in after the above for C planes
                            'If type is C then, since lines used two points, 
                            '   set the "TO" point as the "FROM" point for the next time
                            '  do we add Type C Labels
                            If InclLabels = True And LabelPlotted = False Then
                                ' The label goes on the first horizontal angle past AngleIndex *
                                ' 20. With 10 degree steps, plane 1 is labelled at 30 and plane 2
                                ' at 50, spreading the labels round the curves.
                                If LineNum > AngleIndex * 20 Then
                                    If LabelColor = -1 Then
                                        TypeCLabelColor = AngleColor(AngleIndex)
                                    Else
                                        TypeCLabelColor = LabelColor
                                    End If

                                    gsbAddPlotLabel(TypeCLabelColor, LabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor,
                                                    PlotLabelFontFlag, fxcoord, fycoord, LabelStr(AngleIndex))


                                    LabelPlotted = True

                                End If
                            End If
                        Next HorIndex

                    ' Data covers 0 to 90, so the same values are drawn four times: at H, 180 - H,
                    ' 180 + H and 360 - H, mirroring across both axes. Each pass starts a fresh
                    ' polyline, so no segment joins one quadrant to the next. Only this first pass
                    ' can place the label.
                    Case 90.0!
                        For HorIndex = 1 To ginNumberofHorAngles
                            'CodeTidy - 1-30-09 - 9 lines instead of old 25
                            'Get the candela value at the WorkAngle and HorAngle "on the curve"
                            LineNum = gsnHorAngles(HorIndex)
                            PlotAngle = LineNum
                            gsbGetCDValue(LineNum, WorkAngle, WorkCandela)

                            PlotRadians = PlotAngle * agiRadians
                            PlotRadius = WorkCandela * (xcenter / MaxCD)
                            txcoord = xcenter + Math.Cos(PlotRadians) * PlotRadius
                            tycoord = ycenter + Math.Sin(PlotRadians) * PlotRadius

                            'CodeTidy 1-23-19
                            'Handle first time through on plot
                            If HorIndex > 1 Then

                                'Draw the line 
                                gsbAddPlotLine(AngleColor(AngleIndex), PlotX1, PlotY1, PlotX2, PlotY2,
                                                PlotColor, fxcoord, fycoord, txcoord, tycoord)
                            End If

                            'this will be the last beginning 
                            fxcoord = txcoord
                            fycoord = tycoord


                            'NEW CodeTidy - 1-30-09 below put in after the above for C planes
                            'If type is C then, since lines used two points, 
                            '   set the "TO" point as the "FROM" point for the next time
                            '  do we add Type C Labels
                            If InclLabels = True And LabelPlotted = False Then
                                If LineNum > AngleIndex * 20 Then
                                    If LabelColor = -1 Then
                                        TypeCLabelColor = AngleColor(AngleIndex)
                                    Else
                                        TypeCLabelColor = LabelColor
                                    End If

                                    gsbAddPlotLabel(TypeCLabelColor, LabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor,
                                                    PlotLabelFontFlag, fxcoord, fycoord, LabelStr(AngleIndex))


                                    LabelPlotted = True

                                End If
                            End If
                        Next HorIndex

                        ' Second quadrant, drawn from 180 back toward 90 as H rises.
                        For HorIndex = 1 To ginNumberofHorAngles
                            'CodeTidy - 1-30-09 - 9 lines instead of old 25
                            'Get the candela value at the WorkAngle and HorAngle "on the curve"
                            LineNum = gsnHorAngles(HorIndex)
                            PlotAngle = 180.0! - LineNum 'this is NOT typo...180 -
                            gsbGetCDValue(LineNum, WorkAngle, WorkCandela)

                            PlotRadians = PlotAngle * agiRadians
                            PlotRadius = WorkCandela * (xcenter / MaxCD)
                            txcoord = xcenter + Math.Cos(PlotRadians) * PlotRadius
                            tycoord = ycenter + Math.Sin(PlotRadians) * PlotRadius

                            'CodeTidy 1-23-19
                            'Handle first time through on plot
                            If HorIndex > 1 Then
                                'Draw the Line 
                                gsbAddPlotLine(AngleColor(AngleIndex), PlotX1, PlotY1, PlotX2, PlotY2,
                                                PlotColor, fxcoord, fycoord, txcoord, tycoord)
                            End If

                            'this will be the last beginning 
                            fxcoord = txcoord
                            fycoord = tycoord
                        Next HorIndex

                        ' Third quadrant, 180 toward 270.
                        For HorIndex = 1 To ginNumberofHorAngles
                            'CodeTidy - 1-30-09 - 9 lines instead of old 25
                            'Get the candela value at the WorkAngle and HorAngle "on the curve"
                            LineNum = gsnHorAngles(HorIndex)
                            PlotAngle = LineNum + 180.0!
                            gsbGetCDValue(LineNum, WorkAngle, WorkCandela)

                            PlotRadians = PlotAngle * agiRadians
                            PlotRadius = WorkCandela * (xcenter / MaxCD)
                            txcoord = xcenter + Math.Cos(PlotRadians) * PlotRadius
                            tycoord = ycenter + Math.Sin(PlotRadians) * PlotRadius

                            'CodeTidy 1-23-19
                            'Handle first time through on plot
                            If HorIndex > 1 Then

                                'Draw the line 
                                gsbAddPlotLine(AngleColor(AngleIndex), PlotX1, PlotY1, PlotX2, PlotY2,
                                                PlotColor, fxcoord, fycoord, txcoord, tycoord)
                            End If

                            'this will be the last beginning 
                            fxcoord = txcoord
                            fycoord = tycoord
                        Next HorIndex

                        ' Fourth quadrant, 360 back toward 270.
                        For HorIndex = 1 To ginNumberofHorAngles
                            'CodeTidy - 1-30-09 - 9 lines instead of old 25
                            'Get the candela value at the WorkAngle and HorAngle "on the curve"
                            LineNum = gsnHorAngles(HorIndex)
                            PlotAngle = 360.0! - LineNum
                            gsbGetCDValue(LineNum, WorkAngle, WorkCandela)

                            PlotRadians = PlotAngle * agiRadians
                            PlotRadius = WorkCandela * (xcenter / MaxCD)
                            txcoord = xcenter + Math.Cos(PlotRadians) * PlotRadius
                            tycoord = ycenter + Math.Sin(PlotRadians) * PlotRadius

                            'CodeTidy 1-23-19
                            'Handle first time through on plot
                            If HorIndex > 1 Then
                                'Draw the Line 
                                gsbAddPlotLine(AngleColor(AngleIndex), PlotX1, PlotY1, PlotX2, PlotY2,
                                                PlotColor, fxcoord, fycoord, txcoord, tycoord)
                            End If

                            'this will be the last beginning 
                            fxcoord = txcoord
                            fycoord = tycoord
                        Next HorIndex

                    ' Data covers 0 to 180. It is drawn at H, then mirrored at 360 - H across the
                    ' 0 to 180 axis, and only this first pass places a label.
                    Case 180.0!
                        For HorIndex = 1 To ginNumberofHorAngles
                            'CodeTidy - 1-30-09 - 9 lines instead of old 25
                            'Get the candela value at the WorkAngle and HorAngle "on the curve"
                            LineNum = gsnHorAngles(HorIndex)
                            PlotAngle = LineNum
                            gsbGetCDValue(LineNum, WorkAngle, WorkCandela)

                            PlotRadians = PlotAngle * agiRadians
                            PlotRadius = WorkCandela * (xcenter / MaxCD)
                            txcoord = xcenter + Math.Cos(PlotRadians) * PlotRadius
                            tycoord = ycenter + Math.Sin(PlotRadians) * PlotRadius

                            'CodeTidy 1-23-19
                            'Handle first time through on plot
                            If HorIndex > 1 Then

                                'Draw the line 
                                gsbAddPlotLine(AngleColor(AngleIndex), PlotX1, PlotY1, PlotX2, PlotY2,
                                                PlotColor, fxcoord, fycoord, txcoord, tycoord)
                            End If

                            'this will be the last beginning 
                            fxcoord = txcoord
                            fycoord = tycoord


                            'NEW CodeTidy - 1-30-09 below put in after the above for C planes
                            'If type is C then, since lines used two points, 
                            '   set the "TO" point as the "FROM" point for the next time
                            '  do we add Type C Labels
                            If InclLabels = True And LabelPlotted = False Then
                                If LineNum > AngleIndex * 20 Then
                                    If LabelColor = -1 Then
                                        TypeCLabelColor = AngleColor(AngleIndex)
                                    Else
                                        TypeCLabelColor = LabelColor
                                    End If

                                    gsbAddPlotLabel(TypeCLabelColor, LabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor,
                                                    PlotLabelFontFlag, fxcoord, fycoord, LabelStr(AngleIndex))


                                    LabelPlotted = True

                                End If
                            End If
                        Next HorIndex

                        For HorIndex = 1 To ginNumberofHorAngles
                            'CodeTidy - 1-30-09 - 9 lines instead of old 25
                            'Get the candela value at the WorkAngle and HorAngle "on the curve"
                            LineNum = gsnHorAngles(HorIndex)
                            PlotAngle = 360.0! - LineNum
                            gsbGetCDValue(LineNum, WorkAngle, WorkCandela)

                            PlotRadians = PlotAngle * agiRadians
                            PlotRadius = WorkCandela * (xcenter / MaxCD)
                            txcoord = xcenter + Math.Cos(PlotRadians) * PlotRadius
                            tycoord = ycenter + Math.Sin(PlotRadians) * PlotRadius

                            'CodeTidy 1-23-19
                            'Handle first time through on plot
                            If HorIndex > 1 Then
                                'Draw the Line 
                                gsbAddPlotLine(AngleColor(AngleIndex), PlotX1, PlotY1, PlotX2, PlotY2,
                                                PlotColor, fxcoord, fycoord, txcoord, tycoord)
                            End If

                            'this will be the last beginning 
                            fxcoord = txcoord
                            fycoord = tycoord
                        Next HorIndex

                    ' Data covers 0 to 270. This first pass draws it as stored and places no
                    ' label; the label can only come from the second, mirrored pass.
                    Case 270.0!
                        For HorIndex = 1 To ginNumberofHorAngles
                            'CodeTidy - 1-30-09 - 9 lines instead of old 25
                            'Get the candela value at the WorkAngle and HorAngle "on the curve"
                            LineNum = gsnHorAngles(HorIndex)
                            PlotAngle = LineNum
                            gsbGetCDValue(LineNum, WorkAngle, WorkCandela)

                            PlotRadians = PlotAngle * agiRadians
                            PlotRadius = WorkCandela * (xcenter / MaxCD)
                            txcoord = xcenter + Math.Cos(PlotRadians) * PlotRadius
                            tycoord = ycenter + Math.Sin(PlotRadians) * PlotRadius

                            'CodeTidy 1-23-19
                            'Handle first time through on plot
                            If HorIndex > 1 Then

                                'Draw the line 
                                gsbAddPlotLine(AngleColor(AngleIndex), PlotX1, PlotY1, PlotX2, PlotY2,
                                                PlotColor, fxcoord, fycoord, txcoord, tycoord)
                            End If

                            'this will be the last beginning 
                            fxcoord = txcoord
                            fycoord = tycoord
                        Next HorIndex
                        For HorIndex = 1 To ginNumberofHorAngles
                            'CodeTidy - 1-30-09 - 9 lines instead of old 25
                            'Get the candela value at the WorkAngle and HorAngle "on the curve"
                            LineNum = gsnHorAngles(HorIndex)
                            ' 540 - H, brought back under 360 when larger, equals 180 - H kept
                            ' within 0 to 360. This pass therefore mirrors the 0 to 270 data
                            ' across the 90 to 270 axis: H = 0 plots at 180, H = 90 at 90, and H =
                            ' 270 at 270. A result of exactly 360 is kept, and it points the same
                            ' way as 0.
                            PlotAngle = 540.0! - LineNum
                            If PlotAngle > 360 Then PlotAngle = PlotAngle - 360
                            gsbGetCDValue(LineNum, WorkAngle, WorkCandela)

                            PlotRadians = PlotAngle * agiRadians
                            PlotRadius = WorkCandela * (xcenter / MaxCD)
                            txcoord = xcenter + Math.Cos(PlotRadians) * PlotRadius
                            tycoord = ycenter + Math.Sin(PlotRadians) * PlotRadius

                            'CodeTidy 1-23-19
                            'Handle first time through on plot
                            If HorIndex > 1 Then

                                'Draw the line 
                                gsbAddPlotLine(AngleColor(AngleIndex), PlotX1, PlotY1, PlotX2, PlotY2,
                                                PlotColor, fxcoord, fycoord, txcoord, tycoord)
                            End If

                            'this will be the last beginning 
                            fxcoord = txcoord
                            fycoord = tycoord


                            'NEW CodeTidy - 1-30-09 below put in after the above for C planes
                            'If type is C then, since lines used two points, 
                            '   set the "TO" point as the "FROM" point for the next time
                            '  do we add Type C Labels
                            If InclLabels = True And LabelPlotted = False Then
                                If LineNum > AngleIndex * 20 Then
                                    If LabelColor = -1 Then
                                        TypeCLabelColor = AngleColor(AngleIndex)
                                    Else
                                        TypeCLabelColor = LabelColor
                                    End If

                                    gsbAddPlotLabel(TypeCLabelColor, LabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor,
                                                    PlotLabelFontFlag, fxcoord, fycoord, LabelStr(AngleIndex))


                                    LabelPlotted = True

                                End If
                            End If
                        Next HorIndex

                    ' Full data: a single pass, drawn as stored.
                    Case 360.0!
                        For HorIndex = 1 To ginNumberofHorAngles
                            'CodeTidy - 1-30-09 - 9 lines instead of old 25
                            'Get the candela value at the WorkAngle and HorAngle "on the curve"
                            LineNum = gsnHorAngles(HorIndex)
                            PlotAngle = LineNum
                            gsbGetCDValue(LineNum, WorkAngle, WorkCandela)

                            PlotRadians = PlotAngle * agiRadians
                            PlotRadius = WorkCandela * (xcenter / MaxCD)
                            txcoord = xcenter + Math.Cos(PlotRadians) * PlotRadius
                            tycoord = ycenter + Math.Sin(PlotRadians) * PlotRadius

                            'CodeTidy 1-23-19
                            'Handle first time through on plot
                            If HorIndex > 1 Then

                                'Draw the line 
                                gsbAddPlotLine(AngleColor(AngleIndex), PlotX1, PlotY1, PlotX2, PlotY2,
                                                PlotColor, fxcoord, fycoord, txcoord, tycoord)
                            End If

                            'this will be the last beginning 
                            fxcoord = txcoord
                            fycoord = tycoord


                            'NEW CodeTidy - 1-30-09 below put in after the above for C planes
                            'If type is C then, since lines used two points, 
                            '   set the "TO" point as the "FROM" point for the next time
                            '  do we add Type C Labels
                            If InclLabels = True And LabelPlotted = False Then
                                If LineNum > AngleIndex * 20 Then
                                    If LabelColor = -1 Then
                                        TypeCLabelColor = AngleColor(AngleIndex)
                                    Else
                                        TypeCLabelColor = LabelColor
                                    End If

                                    gsbAddPlotLabel(TypeCLabelColor, LabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor,
                                                    PlotLabelFontFlag, fxcoord, fycoord, LabelStr(AngleIndex))

                                    LabelPlotted = True
                                End If
                            End If
                        Next HorIndex
                End Select
            Next AngleIndex 'end of plot C = angle 
            'END OF PROCESSING FOR TYPE C
        End If


    End Sub

    ''' <summary>
    ''' Sums the straight distances between consecutive points 1 to UBound(X), giving the length of
    ''' the path through them. Element 0 is ignored, and with fewer than two points the loop does
    ''' not run and 0 is returned. Y and Z must reach at least UBound(X). Example: (0,0,0), (3,4,0),
    ''' (3,4,12) gives 5 + 12 = 17.
    ''' </summary>
    Public Function CalcTotalLength(ByRef X() As Double,
                                    ByRef Y() As Double,
                                    ByRef Z() As Double) As Double
        'Finds the maximum displacement for each
        'light vector from the ending point coordinates

        'Set-up for displacement: total length for resulting light vector position
        Dim UB, i As Integer
        Dim DisplacementX, DisplacementY, DisplacementZ, TotalLength As Double

        'Find the total length for the result light vector
        UB = UBound(X)
        For i = 1 To UB - 1
            DisplacementX = X(i + 1) - X(i)
            DisplacementY = Y(i + 1) - Y(i)
            DisplacementZ = Z(i + 1) - Z(i)
            TotalLength = TotalLength + Math.Sqrt(DisplacementX * DisplacementX + DisplacementY * DisplacementY + DisplacementZ * DisplacementZ)
        Next i

        Return TotalLength

    End Function

    Public Function DumpFormattedPhotoFile(ByRef PhotoFilename As String,
                                              ByRef RtnErrMsg As String) As Boolean


        ' Passes straight through to gfnDumpFormattedPhotofile and returns its result.
        Return gfnDumpFormattedPhotofile(PhotoFilename, RtnErrMsg)

    End Function

    Public Function CalcZonalLumensCustom(ByRef ZoneLowerLimit As Single, ByRef ZoneUpperLimit As Single) As Single

        ' Passes both zone limits to gfnCalcZonalLumensCustom and returns its result as is.
        Return gfnCalcZonalLumensCustom(ZoneLowerLimit, ZoneUpperLimit)

    End Function


    ''' <summary>
    ''' Chooses the reader by file extension alone, not by content. It hands every argument on
    ''' unchanged and returns that reader's result.
    ''' </summary>
    Public Function InputPhotoFileUniversal(ByRef FileName As String,
                                    ByRef Keywords() As String,
                                    ByRef TiltInclude As Boolean,
                                    ByRef LampGeo As Short,
                                    ByRef TiltAngles() As Single,
                                    ByRef TiltFactors() As Single,
                                    ByRef NumberLamps As Short,
                                    ByRef LumensPerLamp As Single,
                                    ByRef Multiplier As Single,
                                    ByRef PhotoType As Short,
                                    ByRef UnitsType As Short,
                                    ByRef LumWidth As Single,
                                    ByRef LumLength As Single,
                                    ByRef LumHeight As Single,
                                    ByRef BallastFactor As Single,
                                    ByRef Watts As Single,
                                    ByRef VertAngles() As Single,
                                    ByRef HorAngles() As Single,
                                    ByRef Candela(,) As Double,
                                    ByRef MaxCD As Double,
                                    ByRef MaxCdVertAngle As Single,
                                    ByRef MaxCdHorAngle As Single,
    ByRef RtnErrMsg As String) As Boolean

        'Determine if TM-14 or EULUMDAT file by the extension
        Dim tmpFileName As String
        Dim fpath, ext As String
        ' FileName itself is passed to the readers below, so it stays as given whatever
        ' gsbSplitFilename does with its first argument.
        tmpFileName = FileName
        gsbSplitFilename(tmpFileName, fpath, ext)

        ' UCase makes the match case-insensitive. The case labels include the leading dot, so ext
        ' must come back in that form or every file falls to Case Else.
        Select Case UCase(ext)
            Case ".CIB", ".TML", ".C1S", ".CC"
                'TM14
                Return InputPhotoFileTM14(FileName, Keywords, TiltInclude, LampGeo,
                    TiltAngles, TiltFactors, NumberLamps,
                    LumensPerLamp, Multiplier, PhotoType, UnitsType,
                    LumWidth, LumLength, LumHeight, BallastFactor, Watts,
                    VertAngles, HorAngles, Candela, MaxCD, MaxCdVertAngle, MaxCdHorAngle,
                    RtnErrMsg)

            Case ".EXL", ".LDT"

                'Eulumdat
                Return InputPhotoFileEulumdat(FileName, Keywords, TiltInclude, LampGeo,
                    TiltAngles, TiltFactors, NumberLamps,
                    LumensPerLamp, Multiplier, PhotoType, UnitsType,
                    LumWidth, LumLength, LumHeight, BallastFactor, Watts,
                    VertAngles, HorAngles, Candela, MaxCD, MaxCdVertAngle, MaxCdHorAngle,
                    RtnErrMsg)

            ' Every other extension, including none at all, goes to this reader.
            Case Else
                'CIE
                Return InputPhotoFile(FileName, Keywords, TiltInclude, LampGeo,
                    TiltAngles, TiltFactors, NumberLamps,
                    LumensPerLamp, Multiplier, PhotoType, UnitsType,
                    LumWidth, LumLength, LumHeight, BallastFactor, Watts,
                    VertAngles, HorAngles, Candela, MaxCD, MaxCdVertAngle, MaxCdHorAngle,
                    RtnErrMsg)

        End Select

    End Function
End Class
