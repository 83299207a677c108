' Builds parallel offset copies of a chain of 3D line segments, tests segments for zero length,
' writes the loaded photometric tables to a text file, sums zonal lumens, and interpolates candela
' values from those tables. The photometric routines read module-level state (angle counts,
' gsnVertAngles, gsnHorAngles, gdbCandela, type and luminaire fields), which must be filled before
' they are called, and they use every angle array from index 1. Coordinate comparisons go through
' gfnRoundSysResOverloadD, so points that agree to three decimals count as equal.
' gfnCalcOffsetLine relies on gfnNoLine to drop empty segments and on gsbCalcOrientTilt and
' gsbCalcOffsetXY for headings and displacements. The plot helpers grow caller-owned parallel
' arrays one entry at a time.
Option Strict Off
Option Explicit On

Partial Module Module1

    'PHT FILE VARIABLES

    Private SpareValues() As Single

	''' <summary>
	''' Returns up to NoOffset copies of a segment chain, each shifted by Offset times its copy
	''' number, into 2D arrays indexed (copy, segment). Input segments run from index 1, and each
	''' segment's end should meet the next segment's start for the corner math to line up.
	''' OffsetDirection 2 lifts the copies in Z, while 0 and 1 pick the two sides in plan. Returns
	''' True when every copy is built and False if the length check stops it early; in that case the
	''' return arrays hold only what was written so far.
	''' </summary>
	Public Function gfnCalcOffsetLine(ByRef LineX() As Double,ByRef LineY() As Double,ByRef LineZ() As Double, _
    		ByRef LineX2() As Double,ByRef LineY2() As Double,ByRef LineZ2() As Double, _
	 	ByRef NoOffset As Short, ByRef Offset As Single, ByRef OffsetDirection As Short, ByRef RtnLineX(,) As Double, _
		ByRef RtnLineY(,) As Double,ByRef RtnLineZ(,) As Double, ByRef RtnLineX2(,) As Double, _
		ByRef RtnLineY2(,) As Double,ByRef RtnLineZ2(,) As Double) As Boolean

        Dim intLoop As Integer
        Dim intLoopInner As Integer
        Dim intLoopOuter As Integer
        Dim sngOffsetAngle As Single
        Dim sngOffsetSize As Single
        Dim dbOffsetX As Double
        Dim dbOffsetY As Double
        Dim dbLine1X As Double
        Dim dbLine1Y As Double
        Dim dbLine1Z As Double
        Dim dbLine1X2 As Double
        Dim dbLine1Y2 As Double
        Dim dbLine1Z2 As Double
        Dim dbLine2X As Double
        Dim dbLine2Y As Double
        Dim dbLine2Z As Double
        Dim dbLine2X2 As Double
        Dim dbLine2Y2 As Double
        Dim dbLine2Z2 As Double
        Dim sngLine1Orientation As Single
        Dim sngLine1Tilt As Single
        Dim sngLine1Length As Single
        Dim sngLine1Height As Single
        Dim sngLine2Orientation As Single
        Dim sngLine2Tilt As Single
        Dim sngLine2Length As Single
        Dim sngLine2Height As Single
        Dim sngAngleIntersect As Single
        Dim sngOffsetLimitResult As Single
        Dim sngOffsetLimit As Single
        Dim sngOffsetLengthFactor As Single
		Dim intNewCount As Integer
        Dim intNumberofPoints As Integer
        Dim dbLineTempX() As Double
        Dim dbLineTempY() As Double
        Dim dbLineTempZ() As Double
        Dim dbLineTempX2() As Double
        Dim dbLineTempY2() As Double
        Dim dbLineTempZ2() As Double
        Dim blnNoOrientation As Boolean = False

        'check for no activity
        intNumberofPoints = UBound(LineX)

        ' Collects every segment whose endpoints differ at three decimals into the temp arrays, so
        ' later orientation calls never see a zero-length segment. For example, five segments with
        ' the third one collapsed give intNewCount = 4.
        For intLoop = 1 To intNumberofPoints
            If gfnNoLine(LineX(intLoop), LineY(intLoop), LineZ(intLoop), LineX2(intLoop), LineY2(intLoop), LineZ2(intLoop)) = False Then
                intNewCount = intNewCount + 1
                ReDim Preserve dbLineTempX(intNewCount)
                ReDim Preserve dbLineTempY(intNewCount)
                ReDim Preserve dbLineTempZ(intNewCount)
                ReDim Preserve dbLineTempX2(intNewCount)
                ReDim Preserve dbLineTempY2(intNewCount)
                ReDim Preserve dbLineTempZ2(intNewCount)
                dbLineTempX(intNewCount) = LineX(intLoop)
                dbLineTempY(intNewCount) = LineY(intLoop)
                dbLineTempZ(intNewCount) = LineZ(intLoop)
                dbLineTempX2(intNewCount) = LineX2(intLoop)
                dbLineTempY2(intNewCount) = LineY2(intLoop)
                dbLineTempZ2(intNewCount) = LineZ2(intLoop)
            End If
        Next intLoop

        ' The caller's ByRef arrays are rebuilt only when something was dropped, so the caller
        ' sees the compacted chain afterwards; element 0 of the rebuilt arrays starts at zero.
        If intNumberofPoints <> intNewCount Then
            intNumberofPoints = intNewCount
            ReDim LineX(intNewCount)
            ReDim LineY(intNewCount)
            ReDim LineZ(intNewCount)
            ReDim LineX2(intNewCount)
            ReDim LineY2(intNewCount)
            ReDim LineZ2(intNewCount)
            For intLoop = 1 To intNewCount
                LineX(intLoop) = dbLineTempX(intLoop)
                LineY(intLoop) = dbLineTempY(intLoop)
                LineZ(intLoop) = dbLineTempZ(intLoop)
                LineX2(intLoop) = dbLineTempX2(intLoop)
                LineY2(intLoop) = dbLineTempY2(intLoop)
                LineZ2(intLoop) = dbLineTempZ2(intLoop)
            Next intLoop
        End If

        intNumberofPoints = UBound(LineX)
        ' Row and column 0 of the return arrays stay unused, except that the closed-chain branch
        ' writes end points into column 0 as a by-product.
        ReDim RtnLineX(NoOffset, intNumberofPoints)
        ReDim RtnLineY(NoOffset, intNumberofPoints)
        ReDim RtnLineZ(NoOffset, intNumberofPoints)
        ReDim RtnLineX2(NoOffset, intNumberofPoints)
        ReDim RtnLineY2(NoOffset, intNumberofPoints)
        ReDim RtnLineZ2(NoOffset, intNumberofPoints)

        ' Direction 2 is a pure vertical stack: X and Y are copied and both Z values rise by
        ' Offset*k, so Offset 0.5 gives copies at +0.5, +1.0 and +1.5.
        If OffsetDirection = 2 Then
            For intLoopOuter = 1 To NoOffset
                sngOffsetSize = Offset * intLoopOuter
                For intLoopInner = 1 To intNumberofPoints
                    RtnLineX(intLoopOuter, intLoopInner) = LineX(intLoopInner)
                    RtnLineY(intLoopOuter, intLoopInner) = LineY(intLoopInner)
                    RtnLineZ(intLoopOuter, intLoopInner) = LineZ(intLoopInner) + sngOffsetSize
                    RtnLineX2(intLoopOuter, intLoopInner) = LineX2(intLoopInner)
                    RtnLineY2(intLoopOuter, intLoopInner) = LineY2(intLoopInner)
                    RtnLineZ2(intLoopOuter, intLoopInner) = LineZ2(intLoopInner) + sngOffsetSize
                Next intLoopInner
            Next intLoopOuter
        Else
            ' A lone segment has no corners, so both of its ends move the same distance
            ' perpendicular to its heading.
            If intNumberofPoints = 1 Then
                dbLine1X = LineX(1)
                dbLine1Y = LineY(1)
                dbLine1Z = LineZ(1)
                dbLine1X2 = LineX2(1)
                dbLine1Y2 = LineY2(1)
                dbLine1Z2 = LineZ2(1)
                blnNoOrientation = False
                gsbCalcOrientTilt(dbLine1X, dbLine1Y, dbLine1Z, dbLine1X2, dbLine1Y2, dbLine1Z2, sngLine1Orientation, sngLine1Tilt, sngLine1Length, sngLine1Height, blnNoOrientation)
                ' Direction 0 takes the heading minus 90 degrees and any other value takes plus
                ' 90, giving the two sides of the segment.
                If OffsetDirection = 0 Then
                    sngOffsetAngle = sngLine1Orientation - 90
                Else
                    sngOffsetAngle = sngLine1Orientation + 90
                End If
                For intLoopOuter = 1 To NoOffset
                    sngOffsetSize = Offset * intLoopOuter
                    ' gsbCalcOffsetXY is given the origin, so dbOffsetX and dbOffsetY come back as
                    ' a pure displacement that is then added to each endpoint; Z is left
                    ' untouched.
                    gsbCalcOffsetXY(0, 0, sngOffsetAngle, sngOffsetSize, dbOffsetX, dbOffsetY)
                    RtnLineX(intLoopOuter, 1) = dbLine1X + dbOffsetX
                    RtnLineY(intLoopOuter, 1) = dbLine1Y + dbOffsetY
                    RtnLineZ(intLoopOuter, 1) = dbLine1Z
                    RtnLineX2(intLoopOuter, 1) = dbLine1X2 + dbOffsetX
                    RtnLineY2(intLoopOuter, 1) = dbLine1Y2 + dbOffsetY
                    RtnLineZ2(intLoopOuter, 1) = dbLine1Z2
                Next intLoopOuter
            ElseIf (gfnRoundSysResOverloadD(LineX(1)) = gfnRoundSysResOverloadD(LineX2(intNumberofPoints))) And (gfnRoundSysResOverloadD(LineY(1)) = gfnRoundSysResOverloadD(LineY2(intNumberofPoints))) And (gfnRoundSysResOverloadD(LineZ(1)) = gfnRoundSysResOverloadD(LineZ2(intNumberofPoints))) Then
                ' Copies the last segment into slot 0 of the caller's arrays, so the loop starting
                ' at 0 treats the wrap-around corner (last into first) like any other pair; this
                ' overwrites the caller's element 0.
                LineX(0) = LineX(intNumberofPoints)
                LineY(0) = LineY(intNumberofPoints)
                LineZ(0) = LineZ(intNumberofPoints)
                LineX2(0) = LineX2(intNumberofPoints)
                LineY2(0) = LineY2(intNumberofPoints)
                LineZ2(0) = LineZ2(intNumberofPoints)
                ' Each pass handles the corner between segment i and segment i+1, with i = N
                ' pairing back to segment 1. The wrap corner is therefore computed twice: at i = 0
                ' to give segment 1 its start, and at i = N to give segment N its end.
                For intLoopInner = 0 To intNumberofPoints
                    dbLine1X = LineX(intLoopInner)
                    dbLine1Y = LineY(intLoopInner)
                    dbLine1Z = LineZ(intLoopInner)
                    dbLine1X2 = LineX2(intLoopInner)
                    dbLine1Y2 = LineY2(intLoopInner)
                    dbLine1Z2 = LineZ2(intLoopInner)
                    If (intLoopInner + 1) > intNumberofPoints Then
                        dbLine2X = LineX(1)
                        dbLine2Y = LineY(1)
                        dbLine2Z = LineZ(1)
                        dbLine2X2 = LineX2(1)
                        dbLine2Y2 = LineY2(1)
                        dbLine2Z2 = LineZ2(1)
                    Else
                        dbLine2X = LineX(intLoopInner + 1)
                        dbLine2Y = LineY(intLoopInner + 1)
                        dbLine2Z = LineZ(intLoopInner + 1)
                        dbLine2X2 = LineX2(intLoopInner + 1)
                        dbLine2Y2 = LineY2(intLoopInner + 1)
                        dbLine2Z2 = LineZ2(intLoopInner + 1)
                    End If

                    ' If the first segment has no extent in plan (same X and Y, with Z ignored by
                    ' passing 0), there is no corner angle, so the next segment's heading and a
                    ' plain ±90 offset are used instead.
                    If gfnNoLine(dbLine1X, dbLine1Y, 0, dbLine1X2, dbLine1Y2, 0) = True Then
                        blnNoOrientation = False
                        gsbCalcOrientTilt(dbLine2X, dbLine2Y, dbLine2Z, dbLine2X2, dbLine2Y2, dbLine2Z2, sngLine1Orientation, sngLine1Tilt, sngLine1Length, sngLine1Height, blnNoOrientation)
                        If OffsetDirection = 0 Then
                            sngOffsetAngle = sngLine1Orientation - 90
                        Else
                            sngOffsetAngle = sngLine1Orientation + 90
                        End If
                        sngOffsetLimit = Offset
                    Else
                        'get orientation
                        blnNoOrientation = False
                        ' The first segment's heading is taken from its end back to its start, so
                        ' both headings leave the shared point and half the angle between them
                        ' gives the bisector.
                        gsbCalcOrientTilt(dbLine1X2, dbLine1Y2, dbLine1Z2, dbLine1X, dbLine1Y, dbLine1Z, sngLine1Orientation, sngLine1Tilt, sngLine1Length, sngLine1Height, blnNoOrientation)
                        blnNoOrientation = False
                        gsbCalcOrientTilt(dbLine2X, dbLine2Y, dbLine2Z, dbLine2X2, dbLine2Y2, dbLine2Z2, sngLine2Orientation, sngLine2Tilt, sngLine2Length, sngLine2Height, blnNoOrientation)
                        ' The difference is folded into (0, 360] and halved, so the bisector lies
                        ' between 0 and 180 degrees past the reversed first heading.
                        sngAngleIntersect = sngLine2Orientation - sngLine1Orientation
                        If sngAngleIntersect <= 0 Then sngAngleIntersect = sngAngleIntersect + 360
                        sngAngleIntersect = sngAngleIntersect / 2
                        sngOffsetAngle = sngLine1Orientation + sngAngleIntersect
                        ' Moving along the bisector by Offset / cos(90 - half) keeps the
                        ' perpendicular gap to both segments equal to Offset. Worked examples: a
                        ' straight run gives half = 90 and a factor of 1; a right-angle turn gives
                        ' half = 45 or 135, and cos 45 = 0.707, so Offset 1 moves 1.414 along the
                        ' bisector.
                        sngOffsetLimitResult = Math.Cos((90 - sngAngleIntersect) * agiRadians)
                        ' When the cosine is exactly 0 (half = 180, a full reversal),
                        ' sngOffsetLimit keeps whatever value the previous pass left.
                        If sngOffsetLimitResult <> 0 Then
                            sngOffsetLimit = Offset / sngOffsetLimitResult
                        End If
                        ' Direction 1 points the bisector the other way and direction 0 keeps it,
                        ' so the side chosen here follows the turn of the headings rather than the
                        ' ±90 rule used at free ends.
                        If OffsetDirection = 1 Then
                            sngOffsetAngle = sngOffsetAngle + 180
                        End If

                        ' sngOffsetLengthFactor is |1 / cos(half)|, which grows as the corner
                        ' sharpens; a 90 degree turn gives about 1.414.
                        sngOffsetLimitResult = Math.Sin((90 - sngAngleIntersect) * agiRadians)
                        If sngOffsetLimitResult <> 0 Then
                            sngOffsetLengthFactor = Math.Abs(1 / sngOffsetLimitResult)
                        End If
                    End If

                    For intLoopOuter = 1 To NoOffset
                        ' Copy k moves the corner k times the mitred distance, so corner
                        ' displacement scales linearly with the copy number.
                        sngOffsetSize = sngOffsetLimit * intLoopOuter

                        'check first to see if length of new line is too long
                        If Math.Abs(sngOffsetAngle - sngLine1Orientation) < 90 Then
                            ' When the bisector lies within 90 degrees of the reversed first
                            ' heading, the mitred move is checked against the Height values from
                            ' gsbCalcOrientTilt for both segments. If either is exceeded, the
                            ' function returns False at once, leaving later copies and corners
                            ' unset.
                            If (sngOffsetSize > (sngOffsetLengthFactor * sngLine1Height)) Or (sngOffsetSize > (sngOffsetLengthFactor * sngLine2Height)) Then Exit Function
                        End If

                        ' The corner point goes to the end of segment i and to the start of
                        ' segment i+1, so adjacent offset segments share the same mitred vertex.
                        gsbCalcOffsetXY(0, 0, sngOffsetAngle, sngOffsetSize, dbOffsetX, dbOffsetY)
                        RtnLineX2(intLoopOuter, intLoopInner) = dbLine1X2 + dbOffsetX
                        RtnLineY2(intLoopOuter, intLoopInner) = dbLine1Y2 + dbOffsetY
                        RtnLineZ2(intLoopOuter, intLoopInner) = dbLine1Z2
                        ' At i = N the start of segment 1 was already written at i = 0, and this
                        ' guard keeps the write inside the last column.
                        If (intLoopInner + 1) <= intNumberofPoints Then RtnLineX(intLoopOuter, intLoopInner + 1) = dbLine2X + dbOffsetX
                        If (intLoopInner + 1) <= intNumberofPoints Then RtnLineY(intLoopOuter, intLoopInner + 1) = dbLine2Y + dbOffsetY
                        If (intLoopInner + 1) <= intNumberofPoints Then RtnLineZ(intLoopOuter, intLoopInner + 1) = dbLine2Z
                    Next intLoopOuter
                Next intLoopInner

            Else 'not a closed line
                ' An open chain gets square ends: the start of segment 1 moves straight out at ±90
                ' from its own heading by Offset*k.
                dbLine1X = LineX(1)
                dbLine1Y = LineY(1)
                dbLine1Z = LineZ(1)
                dbLine1X2 = LineX2(1)
                dbLine1Y2 = LineY2(1)
                dbLine1Z2 = LineZ2(1)
                blnNoOrientation = False
                gsbCalcOrientTilt(dbLine1X, dbLine1Y, dbLine1Z, dbLine1X2, dbLine1Y2, dbLine1Z2, sngLine1Orientation, sngLine1Tilt, sngLine1Length, sngLine1Height, blnNoOrientation)
                If OffsetDirection = 0 Then
                    sngOffsetAngle = sngLine1Orientation - 90
                Else
                    sngOffsetAngle = sngLine1Orientation + 90
                End If
                For intLoopOuter = 1 To NoOffset
                    sngOffsetSize = Offset * intLoopOuter
                    gsbCalcOffsetXY(0, 0, sngOffsetAngle, sngOffsetSize, dbOffsetX, dbOffsetY)
                    RtnLineX(intLoopOuter, 1) = dbLine1X + dbOffsetX
                    RtnLineY(intLoopOuter, 1) = dbLine1Y + dbOffsetY
                    RtnLineZ(intLoopOuter, 1) = dbLine1Z
                    RtnLineX2(intLoopOuter, 1) = dbLine1X2 + dbOffsetX
                    RtnLineY2(intLoopOuter, 1) = dbLine1Y2 + dbOffsetY
                    RtnLineZ2(intLoopOuter, 1) = dbLine1Z2
                Next intLoopOuter

                ' Interior corners between segments i and i+1, for i from 1 to N-1, use the same
                ' bisector rule as the closed case.
                For intLoopInner = 1 To intNumberofPoints - 1
                    dbLine1X = LineX(intLoopInner)
                    dbLine1Y = LineY(intLoopInner)
                    dbLine1Z = LineZ(intLoopInner)
                    dbLine1X2 = LineX2(intLoopInner)
                    dbLine1Y2 = LineY2(intLoopInner)
                    dbLine1Z2 = LineZ2(intLoopInner)

                    dbLine2X = LineX(intLoopInner + 1)
                    dbLine2Y = LineY(intLoopInner + 1)
                    dbLine2Z = LineZ(intLoopInner + 1)
                    dbLine2X2 = LineX2(intLoopInner + 1)
                    dbLine2Y2 = LineY2(intLoopInner + 1)
                    dbLine2Z2 = LineZ2(intLoopInner + 1)

                    If gfnNoLine(dbLine1X, dbLine1Y, 0, dbLine1X2, dbLine1Y2, 0) = True Then
                        blnNoOrientation = False
                        gsbCalcOrientTilt(dbLine2X, dbLine2Y, dbLine2Z, dbLine2X2, dbLine2Y2, dbLine2Z2, sngLine1Orientation, sngLine1Tilt, sngLine1Length, sngLine1Height, blnNoOrientation)
                        If OffsetDirection = 0 Then
                            sngOffsetAngle = sngLine1Orientation - 90
                        Else
                            sngOffsetAngle = sngLine1Orientation + 90
                        End If
                        sngOffsetLimit = Offset
                    Else
                        'get orientation
                        blnNoOrientation = False
                        gsbCalcOrientTilt(dbLine1X2, dbLine1Y2, dbLine1Z2, dbLine1X, dbLine1Y, dbLine1Z, sngLine1Orientation, sngLine1Tilt, sngLine1Length, sngLine1Height, blnNoOrientation)
                        blnNoOrientation = False
                        gsbCalcOrientTilt(dbLine2X, dbLine2Y, dbLine2Z, dbLine2X2, dbLine2Y2, dbLine2Z2, sngLine2Orientation, sngLine2Tilt, sngLine2Length, sngLine2Height, blnNoOrientation)
                        sngAngleIntersect = sngLine2Orientation - sngLine1Orientation
                        If sngAngleIntersect <= 0 Then sngAngleIntersect = sngAngleIntersect + 360
                        sngAngleIntersect = sngAngleIntersect / 2
                        sngOffsetAngle = sngLine1Orientation + sngAngleIntersect
                        sngOffsetLimitResult = Math.Cos((90 - sngAngleIntersect) * agiRadians)
                        ' Here the cosine counts as zero when it rounds to 0 at three decimals, so
                        ' near-reversal corners also keep the previous sngOffsetLimit.
                        If gfnRoundSysResOverloadS(sngOffsetLimitResult) <> 0 Then
                            sngOffsetLimit = Offset / sngOffsetLimitResult
                        End If
                        If OffsetDirection = 1 Then
                            sngOffsetAngle = sngOffsetAngle + 180
                        End If
                        sngOffsetLimitResult = Math.Sin((90 - sngAngleIntersect) * agiRadians)
                        If sngOffsetLimitResult <> 0 Then
                            sngOffsetLengthFactor = Math.Abs(1 / sngOffsetLimitResult)
                        End If
                    End If

                    For intLoopOuter = 1 To NoOffset
                        sngOffsetSize = sngOffsetLimit * intLoopOuter

                        'check first to see if length of new line is too long
                        If Math.Abs(sngOffsetAngle - sngLine1Orientation) < 90 Then
                            If (sngOffsetSize > (sngOffsetLengthFactor * sngLine1Height)) Or (sngOffsetSize > (sngOffsetLengthFactor * sngLine2Height)) Then Exit Function
                        End If

                        gsbCalcOffsetXY(0, 0, sngOffsetAngle, sngOffsetSize, dbOffsetX, dbOffsetY)
                        RtnLineX2(intLoopOuter, intLoopInner) = dbLine1X2 + dbOffsetX
                        RtnLineY2(intLoopOuter, intLoopInner) = dbLine1Y2 + dbOffsetY
                        RtnLineZ2(intLoopOuter, intLoopInner) = dbLine1Z2
                        RtnLineX(intLoopOuter, intLoopInner + 1) = dbLine2X + dbOffsetX
                        RtnLineY(intLoopOuter, intLoopInner + 1) = dbLine2Y + dbOffsetY
                        RtnLineZ(intLoopOuter, intLoopInner + 1) = dbLine2Z
                    Next intLoopOuter
                Next intLoopInner

                ' This uses the orientation of the last segment.
                blnNoOrientation = False
                ' After the loop dbLine2 still holds segment N, so its end is offset at ±90 from
                ' its own heading, matching how the chain's start was treated.
                gsbCalcOrientTilt(dbLine2X, dbLine2Y, dbLine2Z, dbLine2X2, dbLine2Y2, dbLine2Z2, sngLine2Orientation, sngLine2Tilt, sngLine2Length, sngLine2Height, blnNoOrientation)
                If OffsetDirection = 0 Then
                    sngOffsetAngle = sngLine2Orientation - 90
                Else
                    sngOffsetAngle = sngLine2Orientation + 90
                End If
                For intLoopOuter = 1 To NoOffset
                    sngOffsetSize = Offset * intLoopOuter
                    gsbCalcOffsetXY(0, 0, sngOffsetAngle, sngOffsetSize, dbOffsetX, dbOffsetY)
                    RtnLineX2(intLoopOuter, intNumberofPoints) = dbLine2X2 + dbOffsetX
                    RtnLineY2(intLoopOuter, intNumberofPoints) = dbLine2Y2 + dbOffsetY
                    RtnLineZ2(intLoopOuter, intNumberofPoints) = dbLine2Z2
                Next intLoopOuter
            End If
        End If

		' Reached only when no length check stopped the build.
		gfnCalcOffsetLine = True
        Exit Function

	End Function

	''' <summary>
	''' Returns True when both points agree at three decimals in X, Y and Z, and False by default
	''' otherwise. Callers pass 0 for both Z values to test only the plan position.
	''' </summary>
	Public Function gfnNoLine(ByRef X1 As Double, ByRef Y1 As Double, ByRef Z1 As Double, ByRef X2 As Double, ByRef Y2 As Double, ByRef z2 As Double) As Boolean

		If (gfnRoundSysResOverloadD(X1) = gfnRoundSysResOverloadD(X2)) And (gfnRoundSysResOverloadD(Y1) = gfnRoundSysResOverloadD(Y2)) And (gfnRoundSysResOverloadD(Z1) = gfnRoundSysResOverloadD(z2)) Then
			gfnNoLine = True
		End If

	End Function


	''' <summary>
	''' Writes the current photometric tables to PhotoFilename as text. The file holds a TILT line;
	''' a header with lamp count, lumens per lamp, a constant 1, the two angle counts, photometric
	''' type, units and three luminaire dimensions rounded to three decimals; then ballast factor, 1
	''' and watts. The vertical angles, the horizontal angles and one candela block per horizontal
	''' angle follow. Returns False and fills RtnErrMsg if any step throws.
	''' </summary>
	Public Function gfnDumpFormattedPhotofile(ByRef PhotoFilename As String, ByRef RtnErrMsg As String) As Boolean

        Dim PhotoFile As Short
        Dim intLoopLine As Integer
        Dim intLoopAngle As Integer

		Try
	        ' FreeFile supplies an unused file number, and the same number is closed on both the
	        ' success path and the error path.
	        PhotoFile = FreeFile()

			FileOpen(PhotoFile, PhotoFilename, OpenMode.Output)

			PrintLine(PhotoFile, "TILT=NONE")
			PrintLine(PhotoFile, CStr(ginNumberLamps) & " " & gsnLumensPerLamp & " " & 1 & " " & ginNumberofVertAngles & " " & ginNumberofHorAngles & " " & ginPhotoType & " " & ginLumUnitsType & " " & gfnRoundSysResOverloadS(LuminaireWidth) & " " & gfnRoundSysResOverloadS(gsnLumLength) & " " & gfnRoundSysResOverloadS(gsnLumHeight))
			PrintLine(PhotoFile, CStr(gsnBallastFactor) & " " & 1 & " " & gsnWatts)

			For intLoopLine = 1 To ginNumberofVertAngles
				Print(PhotoFile, gsnVertAngles(intLoopLine))
				' Starts a new line after every tenth value except the last, so 25 angles print as
				' lines of 10, 10 and 5; the PrintLine after the loop ends the final line.
				If intLoopLine <> ginNumberofVertAngles And Int(intLoopLine / 10) = (intLoopLine / 10) Then
					PrintLine(PhotoFile)
				End If
			Next

			PrintLine(PhotoFile)

			For intLoopLine = 1 To ginNumberofHorAngles
				Print(PhotoFile, gsnHorAngles(intLoopLine))
				If intLoopLine <> ginNumberofHorAngles And Int(intLoopLine / 10) = (intLoopLine / 10) Then
					PrintLine(PhotoFile)
				End If
			Next

	        PrintLine(PhotoFile)

	        For intLoopLine = 1 To ginNumberofHorAngles
				For intLoopAngle = 1 To ginNumberofVertAngles
					' Candela values are rounded to three decimals through gfnRoundOverloadD, and
					' gdbCandela is indexed (horizontal, vertical).
					Print(PhotoFile, gfnRoundOverloadD(gdbCandela(intLoopLine, intLoopAngle), 3))
					If intLoopAngle <> ginNumberofVertAngles And Int(intLoopAngle / 10) = (intLoopAngle / 10) Then
						PrintLine(PhotoFile)
					End If
				Next
				PrintLine(PhotoFile)
			Next

			FileClose(PhotoFile)
			gfnDumpFormattedPhotofile = True

		Catch ex As Exception
			gfnDumpFormattedPhotofile = False
			RtnErrMsg = Err.Description
			FileClose(PhotoFile)
		End Try

	End Function

	''' <summary>
	''' Sums lumens over the bands whose upper vertical angle lies in (ZoneLowerLimit,
	''' ZoneUpperLimit]. Each band adds its solid angle times its average candela, and the total
	''' builds up directly in the return value, which starts at 0.
	''' </summary>
	Public Function gfnCalcZonalLumensCustom(ByRef ZoneLowerLimit As Single, ByRef ZoneUpperLimit As Single) As Single

		Dim intHorLoop1 As Integer
		Dim intVertLoop1 As Integer
		Dim intVertLoop As Integer
		Dim intHorLoop As Integer
		Dim dbDelta As Double
		Dim dbCand As Double
		Dim sngResult As Single
		Dim sngSymCorrect As Single

		' sngSymCorrect is 1 for a single horizontal angle or when the horizontal angles start at
		' 0, and 0.6667 otherwise; every band result is divided by it.
		If ginNumberofHorAngles = 1 Then
			sngSymCorrect = 1
		Else
			If gsnHorAngles(1) = 0 Then
				If gsnHorAngles(ginNumberofHorAngles) = 90 Then
					sngSymCorrect = 1
				ElseIf gsnHorAngles(ginNumberofHorAngles) = 180 Then
					sngSymCorrect = 1
				Else
					sngSymCorrect = 1
				End If
			Else
				sngSymCorrect = 0.6667
			End If
		End If

		If ginNumberofHorAngles = 1 Then
			intVertLoop1 = ginNumberofVertAngles - 1
			For intVertLoop = 1 To intVertLoop1
				' 6.283185308 is 2π, so dbDelta is the solid angle of the full ring between two
				' vertical angles: for 0 and 10 degrees, 2π(1 − 0.9848) ≈ 0.0955 steradians. With
				' one horizontal angle, the two bordering candela values are averaged.
				dbDelta = Math.Abs(6.283185308 * (Math.Cos(gsnVertAngles(intVertLoop + 1) * agiRadians) - Math.Cos(gsnVertAngles(intVertLoop) * agiRadians)))
				dbCand = (gdbCandela(1, intVertLoop) + gdbCandela(1, intVertLoop + 1)) / 2
				sngResult = dbDelta * dbCand / sngSymCorrect
				If gsnVertAngles(intVertLoop + 1) <= ZoneUpperLimit Then
					If gsnVertAngles(intVertLoop + 1) > ZoneLowerLimit Then
						gfnCalcZonalLumensCustom = gfnCalcZonalLumensCustom + sngResult
					End If
				End If

			Next

		Else
			intHorLoop1 = ginNumberofHorAngles - 1

			For intHorLoop = 1 To intHorLoop1
				intVertLoop1 = ginNumberofVertAngles - 1
				For intVertLoop = 1 To intVertLoop1
					dbDelta = Math.Abs(6.283185308 * (Math.Cos(gsnVertAngles(intVertLoop + 1) * agiRadians) - Math.Cos(gsnVertAngles(intVertLoop) * agiRadians)))
					' With several horizontal planes, each ring is scaled by the horizontal step
					' divided by the last horizontal angle. Planes from 0 to 90 in 22.5 degree
					' steps give a quarter ring per cell, so four cells cover the ring; each cell
					' averages its four corner candela values.
					dbDelta = dbDelta / (gsnHorAngles(ginNumberofHorAngles) / (gsnHorAngles(intHorLoop + 1) - gsnHorAngles(intHorLoop)))
					dbCand = (gdbCandela(intHorLoop, intVertLoop) + gdbCandela(intHorLoop, intVertLoop + 1) + gdbCandela(intHorLoop + 1, intVertLoop) + gdbCandela(intHorLoop + 1, intVertLoop + 1)) / 4
					sngResult = dbDelta * dbCand / sngSymCorrect
					If gsnVertAngles(intVertLoop + 1) <= ZoneUpperLimit Then
						If gsnVertAngles(intVertLoop + 1) > ZoneLowerLimit Then
							gfnCalcZonalLumensCustom = gfnCalcZonalLumensCustom + sngResult
						End If
					End If
				Next
			Next
		End If

	End Function

	''' <summary>
	''' Linear interpolation at ActAngle between (Angle1, Value1) and (Angle2, Value2), with the
	''' result written to ActValue. Worked example: values 100 at 10 and 200 at 20, angle 14, give a
	''' proportion of (14 − 10)/(10 − 20) = −0.4, so the result is 100 + (−0.4)(−100) = 140. Equal
	''' angles give proportion 0 and return Value1.
	''' </summary>
	Public Sub gsbInterpolateOverloadSS(ByRef Value1 As Single, ByRef Angle1 As Single, ByRef Value2 As Single, ByRef Angle2 As Single, ByRef ActValue As Single, ByRef ActAngle As Single)

		Dim sngProportion As Single

		If (Angle1 - Angle2) = 0 Then
			sngProportion = 0
		Else
			sngProportion = (ActAngle - Angle1) / (Angle1 - Angle2)
		End If

		ActValue = Value1 + (sngProportion * (Value1 - Value2))

	End Sub

	''' <summary>
	''' Same interpolation as gsbInterpolateOverloadSS but with Double angles; an ActAngle outside
	''' the two angles extrapolates along the same line.
	''' </summary>
	Public Sub gsbInterpolateOverloadSD(ByRef Value1 As Single, ByRef Angle1 As Double, ByRef Value2 As Single, ByRef Angle2 As Double, ByRef ActValue As Single, ByRef ActAngle As Double)

		Dim sngProportion As Single

		If (Angle1 - Angle2) = 0 Then
			sngProportion = 0
		Else
			sngProportion = (ActAngle - Angle1) / (Angle1 - Angle2)
		End If

		ActValue = Value1 + (sngProportion * (Value1 - Value2))

	End Sub


	''' <summary>
	''' Same interpolation for Double values and Single angles; the proportion is computed in
	''' Single, so it carries Single precision into the Double result.
	''' </summary>
	Public Sub gsbInterpolateOverloadDS(ByRef Value1 As Double, ByRef Angle1 As Single, ByRef Value2 As Double, ByRef Angle2 As Single, ByRef ActValue As Double, ByRef ActAngle As Single)

		Dim sngProportion As Single

		If (Angle1 - Angle2) = 0 Then
			sngProportion = 0
		Else
			sngProportion = (ActAngle - Angle1) / (Angle1 - Angle2)
		End If

		ActValue = Value1 + (sngProportion * (Value1 - Value2))

	End Sub


	''' <summary>
	''' Rounds half up to NumberDecimals places after adding 0.00001 to absorb values stored just
	''' below a half. Int floors, so 2.345 at 2 decimals gives Int(234.501 + 0.5) / 100 = 2.35.
	''' </summary>
	Public Function gfnRoundOverloadS(ByRef Value As Single, ByRef NumberDecimals As Short) As Single

		Dim sngTemp2 As Integer

		If Value = 0 Then
			gfnRoundOverloadS = 0
		Else
			sngTemp2 = 10 ^ NumberDecimals
			gfnRoundOverloadS = Int(((Value + 0.00001) * sngTemp2) + 0.5) / sngTemp2
		End If

	End Function


	''' <summary>
	''' Double version of the same rounding. Because Int floors toward negative infinity, −2.345 at
	''' 2 decimals becomes Int(−233.999) / 100 = −2.34.
	''' </summary>
	Public Function gfnRoundOverloadD(ByRef Value As Double, ByRef NumberDecimals As Short) As Double

		Dim dbTemp2 As Integer

		If Value = 0 Then
			gfnRoundOverloadD = 0
		Else
			dbTemp2 = 10 ^ NumberDecimals
			gfnRoundOverloadD = Int(((Value + 0.00001) * dbTemp2) + 0.5) / dbTemp2
		End If

	End Function


	''' <summary>
	''' Rounds to three decimals, the resolution the module uses for equality tests: 1.2344 gives
	''' Int(1234.9) / 1000 = 1.234, and 1.2346 gives 1.235.
	''' </summary>
	Public Function gfnRoundSysResOverloadS(ByRef Value As Single) As Single

		If Value = 0 Then
			gfnRoundSysResOverloadS = 0
		Else
			gfnRoundSysResOverloadS = Int((Value * 1000) + 0.5) / 1000
		End If

	End Function

	''' <summary>
	''' Double form used for the coordinate comparisons in gfnNoLine and gfnCalcOffsetLine; two
	''' values that round to the same thousandth compare equal.
	''' </summary>
	Public Function gfnRoundSysResOverloadD(ByRef Value As Double) As Double

		If Value = 0 Then
			gfnRoundSysResOverloadD = 0
		Else
			gfnRoundSysResOverloadD = Int((Value * 1000) + 0.5) / 1000
		End If

	End Function

	''' <summary>
	''' Appends one segment and its color at index UBound + 1 of the caller's parallel plot arrays,
	''' so an array dimensioned to 0 receives its first entry at 1. The count comes from PlotX1
	''' alone, so all five arrays must already be allocated and kept the same length.
	''' </summary>
	Public Sub gsbAddPlotLine(ByRef LineColor As Integer, ByRef PlotX1() As Single, ByRef PlotY1() As Single, ByRef PlotX2() As Single, ByRef PlotY2() As Single, ByRef PlotColor() As Integer, ByRef X1 As Single, ByRef Y1 As Single, ByRef X2 As Single, ByRef Y2 As Single)

		Dim intCount As Integer
		intCount = UBound(PlotX1) + 1
		ReDim Preserve PlotX1(intCount)
		ReDim Preserve PlotY1(intCount)
		ReDim Preserve PlotX2(intCount)
		ReDim Preserve PlotY2(intCount)
		ReDim Preserve PlotColor(intCount)
		PlotX1(intCount) = X1
		PlotY1(intCount) = Y1
		PlotX2(intCount) = X2
		PlotY2(intCount) = Y2
		PlotColor(intCount) = LineColor

	End Sub

	''' <summary>
	''' Appends one label with its color and font flag at UBound(PlotLabel) + 1; the other four
	''' arrays are resized to match, so they must already be allocated.
	''' </summary>
	Public Sub gsbAddPlotLabel(ByRef LabelColor As Integer, ByRef LabelFontFlag As Integer, ByRef PlotLabelX() As Single, ByRef PlotLabelY() As Single, ByRef PlotLabel() As String, ByRef PlotLabelColor() As Integer, ByRef PlotLabelFontFlag() As Integer, ByRef X1 As Single, ByRef Y1 As Single, ByRef Label As String)

		Dim intCount As Integer
		intCount = UBound(PlotLabel) + 1
		ReDim Preserve PlotLabelX(intCount)
		ReDim Preserve PlotLabelY(intCount)
		ReDim Preserve PlotLabel(intCount)
		ReDim Preserve PlotLabelColor(intCount)
		ReDim Preserve PlotLabelFontFlag(intCount)
		PlotLabelX(intCount) = X1
		PlotLabelY(intCount) = Y1
		PlotLabel(intCount) = Label
		PlotLabelColor(intCount) = LabelColor
		PlotLabelFontFlag(intCount) = LabelFontFlag

	End Sub


	''' <summary>
	''' Returns in CDValue the candela at a requested horizontal and vertical angle. It folds the
	''' angles into the range the tables cover, brackets each angle between two table angles, and
	''' interpolates bilinearly. CurHorAngle and CurVertAngle are ByRef and come back folded.
	''' </summary>
	Public Sub gsbGetCDValue(ByRef CurHorAngle As Single, ByRef CurVertAngle As Single, ByRef CDValue As Double)

		Dim intHorUpper As Short
		Dim intHorLower As Short
		Dim intVertLower As Short
		Dim intVertUpper As Short
		Dim intLoop As Integer
		Dim dbTemp1 As Double
		Dim dbTemp2 As Double
		Dim sngProportion As Single

		'convert angles if necessary
		Select Case ginPhotoType
			' For photometric type 1, the last horizontal angle decides the folding: with 90, 135
			' maps to 45, 200 to 20 and 300 to 60; with 180, 250 maps to 110; with 270, 45 maps to
			' 135 and 300 to 240.
			Case 1
				Select Case gsnHorAngles(ginNumberofHorAngles)
					Case 90
						If CurHorAngle > 90 And CurHorAngle <= 180 Then
							CurHorAngle = 180 - CurHorAngle
						ElseIf CurHorAngle > 180 And CurHorAngle < 270 Then
							CurHorAngle = CurHorAngle - 180
						ElseIf CurHorAngle >= 270 And CurHorAngle <= 360 Then
							CurHorAngle = 360 - CurHorAngle
						End If
					Case 180
						If CurHorAngle > 180 And CurHorAngle <= 360 Then
							CurHorAngle = 360 - CurHorAngle
						End If
					Case 270
						If CurHorAngle >= 0 And CurHorAngle < 90 Then
							CurHorAngle = 180 - CurHorAngle
						ElseIf CurHorAngle > 270 And CurHorAngle <= 360 Then
							CurHorAngle = 270 - (CurHorAngle - 270)
						End If
				End Select

				' Tables that start at vertical 90 return 0 for angles below it. Tables that end
				' at 90 return 0 for angles between 90 and 270, and mirror angles from 270 to 360
				' back into 0 to 90.
				If CurVertAngle < 90 And gsnVertAngles(1) = 90 Then
					CDValue = 0
					Exit Sub
				End If

				Select Case gsnVertAngles(ginNumberofVertAngles)
					Case 90
						If CurVertAngle > 90 And CurVertAngle < 270 Then
							CDValue = 0
							Exit Sub
						ElseIf CurVertAngle >= 270 And CurVertAngle <= 360 Then
							CurVertAngle = 360 - CurVertAngle
						End If
					Case 180
						If CurVertAngle > 180 And CurVertAngle <= 360 Then
							CurVertAngle = 360 - CurVertAngle
						End If
				End Select
			Case 2
				' For type 2, negative angles are mirrored to positive when the table starts at 0.
				If CurHorAngle <= 0 And gsnHorAngles(1) = 0 Then
					CurHorAngle = System.Math.Abs(CurHorAngle)
				End If
				If CurVertAngle <= 0 And gsnVertAngles(1) = 0 Then
					CurVertAngle = System.Math.Abs(CurVertAngle)
				End If
		End Select

		'find surrounding values
		intHorLower = ginNumberofHorAngles
		intHorUpper = ginNumberofHorAngles
		' Finds the first table angle greater than the request; the entry before it becomes the
		' lower bracket and that angle the upper. If the lower entry is within 0.1 degree of the
		' request, both use it and no interpolation happens. If no angle is greater, both stay at
		' the last entry, and if the first angle already is, both are 1, which clamps to the table
		' ends.
		For intLoop = 1 To ginNumberofHorAngles
			If gsnHorAngles(intLoop) > CurHorAngle Then
				If intLoop = 1 Then
					intHorLower = 1
					intHorUpper = 1
				Else
					intHorLower = intLoop - 1
					If System.Math.Abs(gsnHorAngles(intLoop - 1) - CurHorAngle) > 0.1 Then
						intHorUpper = intLoop
					Else
						intHorUpper = intLoop - 1
					End If
				End If
				Exit For
			End If
		Next

		intVertLower = ginNumberofVertAngles
		intVertUpper = ginNumberofVertAngles
		For intLoop = 1 To ginNumberofVertAngles
			If gsnVertAngles(intLoop) > CurVertAngle Then
				' For agiTypeC, reaching a table angle of 0 returns gdbCandela(1, 1) directly.
				If ginPhotoType = agiTypeC And gsnVertAngles(intLoop) = 0 Then
					CDValue = gdbCandela(1, 1)
					Exit Sub
				End If
				If intLoop = 1 Then
					intVertLower = 1
					intVertUpper = 1
				Else
					intVertLower = intLoop - 1
					If System.Math.Abs(gsnVertAngles(intLoop - 1) - CurVertAngle) > 0.1 Then
						intVertUpper = intLoop
					Else
						intVertUpper = intLoop - 1
					End If
				End If
				Exit For
			End If
		Next

		'interpolate for CD at vert angle
		If (intVertLower - intVertUpper) = 0 Then
			sngProportion = 0
		Else
			' Same proportion as gsbInterpolateOverloadSS: vertical angles 10 and 20 with a
			' request of 14 give −0.4, so dbTemp1 is the lower candela plus 0.4 of the step to the
			' upper. This is done along both bracketing horizontal planes.
			sngProportion = (CurVertAngle - gsnVertAngles(intVertLower)) / (gsnVertAngles(intVertLower) - gsnVertAngles(intVertUpper))
		End If
		dbTemp1 = gdbCandela(intHorLower, intVertLower) + (sngProportion * (gdbCandela(intHorLower, intVertLower) - gdbCandela(intHorLower, intVertUpper)))
		dbTemp2 = gdbCandela(intHorUpper, intVertLower) + (sngProportion * (gdbCandela(intHorUpper, intVertLower) - gdbCandela(intHorUpper, intVertUpper)))

		'interpolate for CD at hor and vert angle
		If (intHorLower - intHorUpper) = 0 Then
			sngProportion = 0
		Else
			' The two vertical results are then blended across the horizontal bracket the same
			' way; equal brackets give proportion 0 and take dbTemp1 as it is.
			sngProportion = (CurHorAngle - gsnHorAngles(intHorLower)) / (gsnHorAngles(intHorLower) - gsnHorAngles(intHorUpper))
		End If

		'set calling variable
		CDValue = dbTemp1 + (sngProportion * (dbTemp1 - dbTemp2))

	End Sub

End Module
