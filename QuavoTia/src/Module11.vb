Option Strict Off
Option Explicit On

Partial Module Module1

    ''' <summary>
    ''' Returns the orientation and tilt of the vector from point 1 to point 2, in degrees, together
    ''' with its length.
    ''' </summary>
    Public Sub gsbCalcOrientTilt(ByRef ldbX1 As Double, ByRef ldbY1 As Double, ByRef ldbZ1 As Double, ByRef ldbX2 As Double, ByRef ldbY2 As Double, ByRef ldbZ2 As Double, ByRef lsnVectorOrientDeg As Single, ByRef lsnVectorOrientRad As Single, ByRef lsnVectorTilt As Single, ByRef lsnVectorLength As Single, Optional ByRef NoRounding As Boolean = False)

        'Purpose: Calculate the angular orientation and tilt of the vector between two given points.
        Dim ldbVectorValueX As Double
        Dim ldbVectorValueY As Double
        Dim ldbVectorValueZ As Double
        Dim ldbTemp As Double

        'Calculate the three components of the vector between the two given points.
        ldbVectorValueX = ldbX2 - ldbX1
        ldbVectorValueY = ldbY2 - ldbY1
        ' Z is first minus second, so a second point below the first gives a positive Z component.
        ldbVectorValueZ = ldbZ1 - ldbZ2

        'Find the length of the vector between the two given points.
        lsnVectorLength = CSng(Math.Sqrt(ldbVectorValueX * ldbVectorValueX + ldbVectorValueY * ldbVectorValueY + ldbVectorValueZ * ldbVectorValueZ))

        'Find the orientation angle of the vector between the two given points.
        'This is an angle that lies in the range of 0 to 359.999+ degrees.
        'Horizontal (orientation) angles in this module are measures both clockwise and counterclockwise in degrees starting at 0 degrees at
        '  the positive Y axis.  If the angle is measured clockwise, then it is also the angle measured counterclockwise.  Normally, this
        '  angle is measured counterclockwise.  This is an angle that lies in the range of -180 to +179.999+ degrees.
        If ldbVectorValueY = 0 Then
            'The following calculates Orientation angles of 0 (= 360) and 180 degrees when the Y component = 0.
            If ldbVectorValueX >= 0 Then
                ' Also reached when both points coincide: length 0, orientation 0 and, below, tilt
                ' 90.
                lsnVectorOrientDeg = 0
            Else
                lsnVectorOrientDeg = 180
            End If
        ElseIf ldbVectorValueX = 0 Then
            'The following calculates Orientation angles of 90 and 270 when the X component = 0.
            If ldbVectorValueY > 0 Then
                lsnVectorOrientDeg = 90
            Else
                lsnVectorOrientDeg = 270
            End If
        Else
            'The following calculates Orientation angles of all other values.
            ldbTemp = System.Math.Atan(ldbVectorValueY / ldbVectorValueX) * agiDegrees
            ' The result is the counterclockwise angle from +X. X=1,Y=1 gives 45 (405 reduced
            ' below). X=1,Y=-1 gives 315. X=-1,Y=1 gives 135. X=-1,Y=-1 gives 225.
            If ldbVectorValueX > 0 Then
                'This includes X & Y components in the 4th quadrant.
                lsnVectorOrientDeg = CSng(360 + ldbTemp)
            Else
                'This includes X & Y components in the 2nd & 3rd quadrants.
                lsnVectorOrientDeg = CSng(180 + ldbTemp)
            End If
        End If

        'Put Orientation angle in the 0 to 359.999 range.
        If gfnRoundSysResOverloadS(lsnVectorOrientDeg) >= 360 Then lsnVectorOrientDeg = gfnRoundSysResOverloadS(lsnVectorOrientDeg) - 360

        'Put the Orientation angle in radians.
        lsnVectorOrientRad = CSng(lsnVectorOrientDeg * agiRadians)

        'Find the Tilt angle of the vector between the two given points.
        'This is an angle that lies in the range of 0 to 180 degrees.
        'Vertical (tilt) angles in this module are measured downward from 0 degrees at the positive Z axis to 180 degrees at
        '  the negative Z axis.
        If ldbVectorValueZ = 0 Then
            'A horizontal vector, pointing in any direction, has a tilt angle of 90.
            lsnVectorTilt = 90
        ElseIf ldbVectorValueX = 0 And ldbVectorValueY = 0 Then
            'A vector pointing straight up or down has a zero orientation.
            If ldbVectorValueZ > 0 Then
                'A vector pointing straight up has a tilt angle of 0.
                lsnVectorTilt = 0
            Else
                'A vector pointing straight down has a tilt angle of 180.
                lsnVectorTilt = 180
            End If
        Else
            'All other vectors are at a non-horizontal, non-vertical orientation.
            ldbTemp = System.Math.Atan(System.Math.Sqrt(ldbVectorValueX * ldbVectorValueX + ldbVectorValueY * ldbVectorValueY) / ldbVectorValueZ) * agiDegrees

            'The following puts the Tilt angle into the correct range.
            If ldbTemp < 0 Then
                ' A negative Z makes the arctangent negative. Example: horizontal 1, Z -1 gives
                ' -45, which becomes 135.
                ldbTemp = 180 + ldbTemp
            End If

            'Assign the calculated angle to the Tilt variable.
            lsnVectorTilt = CSng(ldbTemp)
        End If

        'The following rounds all of the values returned by this function if rounding is allowed.
        If NoRounding = False Then
            lsnVectorOrientDeg = gfnRoundSysResOverloadS(lsnVectorOrientDeg)
            lsnVectorOrientRad = gfnRoundSysResOverloadS(lsnVectorOrientRad)

            lsnVectorTilt = gfnRoundSysResOverloadS(lsnVectorTilt)
            lsnVectorLength = gfnRoundSysResOverloadS(lsnVectorLength)
        End If
    End Sub

    '----- End of gsbCalcOrientTilt -----

    '----- Start of gsbRValue --------

    '----- Added 8/25/94

    '----- Start of gsbRValue -----
    '
    '   This procedure looks up the R-value from a specified R-type text file.
    '
    Sub gsbRValue(ByRef status As Short, ByRef BetaAngle As Single, ByRef TanGammaAngle As Single, ByRef RValue As Double, Optional ByRef RTypeFilename As String = "", Optional ByRef QValAct As Single = 0)

        '   Variable Declarations
        '
        Dim Handle As Short
        ' Status selects the work: 0 loads and scales an R-table file, 1 interpolates RValue from
        ' the loaded table. Status is 0 after a successful load and holds the error number after
        ' any failure. Other values do nothing.
        Dim StrTemp As String
        Dim Rval1, Rval2 As Double
        Dim BetaIndex1, BetaIndex2 As Short
        Dim TanGammaIndex1, TanGammaIndex2 As Short
        Dim RtypeSize As Single
        Dim i, j, k As Short

        On Error GoTo gsbRValueErr

        Select Case status ' select case construct was implemented 11/22/95.
            Case 0 ' Start Case 0.
                Handle = CShort(FileSystem.FreeFile())
                FileSystem.FileOpen((Handle), RTypeFilename, OpenMode.Input, , , -1)
                StrTemp = FileSystem.LineInput(Handle)

                '---Added 7/28/95
                'Determine Rtype size by extracting last four characters from header and
                '  converting this value to a number.
                RtypeSize = CSng(Val(Microsoft.VisualBasic.Right(StrTemp, 4)))

                'Read actual I/J array sizes from the R-type file.  There are j + 1 values for the number
                '  of beta angles and there are i + 1 values for the number of tangamma angles (5/23/94).
                FileSystem.Input((Handle), _cachedHorCount)
                FileSystem.Input((Handle), _cachedVertCount)

                'Redimension Beta() and TanGamma() arrays.
                ReDim _cachedVertAngles(_cachedHorCount)
                ReDim SpareValues(_cachedVertCount)

                '        Read I and J indexes of Beta & TanGamma angles from Beta,
                '        TanGamma, and R header records.
                For j = 1 To _cachedHorCount
                    FileSystem.Input((Handle), _cachedVertAngles(j))
                Next j
                For i = 1 To _cachedVertCount
                    FileSystem.Input((Handle), SpareValues(i))
                Next i

                '        Add the additional 2 off to the dimensioning line below so that
                '        _cachedCandela(,) has the same coordinate orientation as the
                '        R-type file (5/23/94).
                ReDim _cachedCandela(_cachedVertCount, _cachedHorCount)

                '        Read R-values from a R-type file.
                For i = 1 To _cachedVertCount
                    For j = 1 To _cachedHorCount
                        FileSystem.Input((Handle), _cachedCandela(i, j))
                    Next j
                Next i

                FileSystem.FileClose(Handle)

                status = 0

                '--- 8/20/95
                'if actual QVal is given, then scale R-type table accordingly.
                'Otherwise, don't adjust anything by using a multiplier of 1.0 (8/20/03).
                If (RtypeSize > 0) And (QValAct > 0) Then
                    _cachedFactor = QValAct / RtypeSize
                Else
                    _cachedFactor = 1.0!
                End If
            Case 1 ' Start Case 1.
                '---

                '       Start of R-value interpolation routine.
                '
                'Initialize Beta variables.  Set BetaIndex1 equal to the
                'number of Beta angles so if a beta angle greater than or equal to
                'reference beta angle is NOT found in the first FOR loop below
                'then the subsequent code will automatically pick up the highest
                'R values.

                BetaIndex1 = _cachedHorCount
                BetaIndex2 = _cachedHorCount

                'Find the indexes which bound the reference beta angle passed
                'to this procedure.  Index1 is the left or bottom index value and
                'Index2 is the right or top index value.
                '
                'This loop only works if beta angle values increases monotonically
                'in the R-value text file.

                For j = 1 To _cachedHorCount
                    ' Uses strict greater-than, so an exact match moves on to the next entry.
                    ' There the match is caught as the lower entry by the 0.001 check, and only
                    ' one index is used. A beta below the first entry uses column 1 alone.
                    If _cachedVertAngles(j) > BetaAngle Then
                        'Set index values equal to the current J index (19 Dec 1991).
                        If j = 1 Then
                            'The extreme left value was found so use the point at the left side
                            'of the graph twice so the value returned at this point will be the
                            'extreme left value.
                            BetaIndex1 = 1
                            BetaIndex2 = 1
                        Else ' beta = j - 1

                            'First use this beta index just to the left of the
                            'the current j index.
                            BetaIndex1 = CShort(j - 1)
                            If (Math.Abs(_cachedVertAngles(j - 1) - BetaAngle) > 0.001) Then
                                'If the reference beta later is not equal to the
                                'beta right of the current beta index then
                                'interpolate this value.
                                'Replace the left or bottom value or next index value.
                                BetaIndex2 = j
                            Else
                                'If the beta values are equal then only use one index
                                BetaIndex2 = CShort(j - 1)
                            End If
                        End If

                        'Exit the beta greater than loop since a higher beta angle
                        'has been found.
                        Exit For
                    End If
                Next j

                'Initialize TanGamma variables.  Set TanGammaIndex1 equal to the
                'number of TanGamma angles so if a tangamma angle greater than or
                'equal to reference tangamma angle is NOT found in the first FOR
                'loop below then the subsequent code will automatically pick up
                'the highest R values.

                TanGammaIndex1 = _cachedVertCount
                TanGammaIndex2 = _cachedVertCount

                'Find the indexes which bound the reference tangamma angle passed
                'to this procedure.  Index1 is the left or bottom index value and
                'Index2 is the right or top index value.
                '
                'This loop only works if tangamma angle values increases
                'monotonically in the R-value text file.

                For i = 1 To _cachedVertCount
                    If SpareValues(i) > TanGammaAngle Then
                        'Set index values equal to the current I index (19 Dec 1991).
                        If i = 1 Then
                            'The extreme left value was found so use the point at the left side
                            'of the graph twice so the value returned at this point will be the
                            'extreme left value.
                            TanGammaIndex1 = 1
                            TanGammaIndex2 = 1
                        Else ' tangamma = i - 1

                            'First use this tangamma index just to the left of the
                            'the current i index.
                            TanGammaIndex1 = CShort(i - 1)

                            If (Math.Abs(SpareValues(i - 1) - TanGammaAngle) > 0.001) Then
                                'If the reference tangamma later is not equal to the
                                'tangamma right of the current tangamma index then
                                'interpolate this value.
                                'Replace the left or bottom value or next index value.
                                TanGammaIndex2 = i
                            Else
                                'If the tangamma values are equal then only use one index
                                TanGammaIndex2 = CShort(i - 1)
                            End If
                        End If

                        'Exit the beta greater than loop since a higher beta angle
                        'has been found.
                        Exit For
                    End If
                Next i

                'Interpolate R-values and Tangamma angles at the two bounding
                'beta angles.  Rval1 and Rval2 are used to store the interpolated
                'R values while ReferTangamma1 and Refertangamma2 are used to store the
                'interpolated tangamma values.
                '
                'Only one interpolation is calculated if either the currently known
                'beta or tangamma angles are equivalent to the reference beta or
                'tangamma angles.

                '    Beta Interpolation.

                gsbInterpolateOverloadDS(_cachedCandela(TanGammaIndex1, BetaIndex1), _cachedVertAngles(BetaIndex1), _cachedCandela(TanGammaIndex1, BetaIndex2), _cachedVertAngles(BetaIndex2), Rval1, BetaAngle)

                'Beta interpolation for tangamma sub index 2 values.
                gsbInterpolateOverloadDS(_cachedCandela(TanGammaIndex2, BetaIndex1), _cachedVertAngles(BetaIndex1), _cachedCandela(TanGammaIndex2, BetaIndex2), _cachedVertAngles(BetaIndex2), Rval2, BetaAngle)

                '    TanGamma Interpolation.

                gsbInterpolateOverloadDS(Rval1, SpareValues(TanGammaIndex1), Rval2, SpareValues(TanGammaIndex2), RValue, TanGammaAngle)

                'Did this to correct error associated with calculations made
                'near cutoff (10/10/95).
                If TanGammaAngle > 12 Then RValue = 0

                'This statement added 10/13/95 to correct errors made
                'when interpolating to low R-value near cutoff angles.
                If TanGammaAngle > 12 Then RValue = 0

                '--- 8/20/95 Multiply by _cachedFactor so if QVal is given then scale R-type value
                'accordingly (8/20/03).
                RValue = RValue * _cachedFactor
                '---
        End Select

        ' Leaves before the handler so a successful call keeps status as set.
        Exit Sub

gsbRValueErr:
        ' On any failure, such as a missing file or bad numbers, only status changes. RValue keeps
        ' its previous value.
        status = CShort(Err.Number)
    End Sub

    '----- End of gsbRValue -----

    '----- End of gsbRValue ------------------

    '----- Start of gsbTVangles --------

    'The following function has been added to the Photometrics Library.
    '3 Sep 92.

    '----- Start of gsbTVangles -----
    '
    ' This procedure will find the Orientation and Tilt angles of a camera or TV required to point
    '   it at the specified test point (X,Y,Z) from the given camera location (Cam X,Cam Y, Cam Z).
    '
    Public Sub gsbTVangles(ByRef CamX As Double, ByRef CamY As Double, ByRef CamZ As Double, ByRef PtX As Double, ByRef PtY As Double, ByRef PtZ As Double, ByRef MtrOrient As Single, ByRef MtrTilt As Single)

        'Declare variables.

        Dim sngXpXc As Double
        ' Finds the orientation and tilt that aim a level camera at the test point. Tilt 0 looks
        ' straight down and 180 straight up.
        Dim sngXpYc As Double
        Dim sngXpZc As Double
        Dim sngYpXc As Double
        Dim sngYpYc As Double
        Dim sngYpZc As Double
        Dim sngZpXc As Double
        Dim sngZpYc As Double
        Dim sngZpZc As Double

        Dim ldbXvector As Double
        Dim ldbYvector As Double
        Dim ldbZvector As Double
        Dim Length As Double
        Dim Xprime As Double
        Dim Yprime As Double
        Dim Zprime As Double

        Dim ldbTempOrientDeg As Single
        Dim ldbTempTilt As Single

        'Calculate the components of the test vector.
        ldbXvector = PtX - CamX
        ldbYvector = PtY - CamY
        ldbZvector = PtZ - CamZ

        'Calculate the length of the test vector.
        Length = Math.Sqrt(ldbXvector * ldbXvector + ldbYvector * ldbYvector + ldbZvector * ldbZvector)

        'Check to see if the camera is pointing directly at the test point.
        If Length = 0 Then
            MtrOrient = 0
            MtrTilt = 0
            Exit Sub
        End If

        'Set required rotation matrix values (assume zero roll, zero tilt & zero spin at the point of observation
        'ie. a level camera).
        sngXpXc = 1
        sngXpYc = 0
        sngXpZc = 0

        sngYpXc = 0
        sngYpYc = 1
        sngYpZc = 0

        sngZpXc = 0
        sngZpYc = 0
        sngZpZc = 1

        'Perform the vector rotation into the camera view-port reference system.
        Xprime = ldbXvector * sngXpXc + ldbYvector * sngXpYc + ldbZvector * sngXpZc
        Yprime = ldbXvector * sngYpXc + ldbYvector * sngYpYc + ldbZvector * sngYpZc
        Zprime = ldbXvector * sngZpXc + ldbYvector * sngZpYc + ldbZvector * sngZpZc

        'Calculate the Orientation and Tilt angles given the rotated vector components.
        '
        'Test components for cases resulting in specific angles.
        If Xprime = 0 And Yprime = 0 Then
            ' Length is non-zero here, so Z' is never 0 in this branch. A point below the camera
            ' gives tilt 0 and one above gives tilt 180.
            If Zprime <= 0 Then
                'Any vector with X' = 0 and Y' = 0 pointing up has
                'orientation & tilt angles of 0 (clockwise) & 0 respectively.
                ldbTempOrientDeg = 0
                ldbTempTilt = 0
                'Any vector with X'= 0 and Y' = 0 pointing down has
                'orientation & tilt angles of 0 & 180 (clockwise) respectively.
            ElseIf Zprime > 0 Then
                ldbTempOrientDeg = 0
                ldbTempTilt = 180
            End If
        Else
            'Calculate Orientation Angle
            If Xprime = 0 Then
                If Yprime > 0 Then
                    ldbTempOrientDeg = 90
                Else
                    ldbTempOrientDeg = 270
                End If
            Else
                'The following code will invert the Orientation angles that lie between 0 & 180
                'to lie in the 180 to 360 degree range.
                'This code works only for camera views that have -zero- roll, tilt and
                'spin from the camera location point to the test point location.
                ldbTempOrientDeg = System.Math.Atan(Yprime / Xprime) * agiDegrees
                If Xprime < 0 And Yprime >= 0 Then
                    'This includes X & Y components in the 3rd quadrant.
                    ldbTempOrientDeg = 180 + ldbTempOrientDeg
                ElseIf Xprime < 0 And Yprime < 0 Then
                    'This includes X & Y components in the 2nd quadrant.
                    ldbTempOrientDeg = 180 + ldbTempOrientDeg
                ElseIf Xprime >= 0 And Yprime < 0 Then
                    'This includes X & Y components in the 1st quadrant.
                    ldbTempOrientDeg = 360 + ldbTempOrientDeg
                End If
            End If

            'Calculate Tilt Angle
            If Zprime = 0 Then
                ldbTempTilt = 90
            Else
                ' Z' is negated so a point below gives a tilt under 90. Horizontal 1 with Z' -1
                ' gives 45, and Z' +1 gives -45, which becomes 135.
                ldbTempTilt = System.Math.Atan(System.Math.Sqrt(Xprime * Xprime + Yprime * Yprime) / -Zprime) * agiDegrees
                If ldbTempTilt < 0 Then
                    ldbTempTilt = 180 + ldbTempTilt
                End If
            End If
        End If

        'Put the Orientation angle in the 0 to 359.999 range.
        If ldbTempOrientDeg >= 360 Then ldbTempOrientDeg = ldbTempOrientDeg - 360

        'Once all of the values are calculated round them to the
        'number of places prespecified by the users.
        MtrOrient = gfnRoundSysResOverloadS(ldbTempOrientDeg)
        MtrTilt = gfnRoundSysResOverloadS(ldbTempTilt)
    End Sub

    '----- End of gsbTVangles -----

    '----- Start of gsbCalcGrid -----
    '
    ' This procedure calculates the point locations and the meter Orientation and Tilt angles of a
    '   calculation grid given by three corner points and the spacing between the points.
    '
    Public Sub gsbCalcGrid(ByRef PtSpcLr As Single, ByRef PtSpcTb As Single, ByRef MtrType As Short, ByRef MtrVal1 As Double, ByRef MtrVal2 As Double, ByRef MtrVal3 As Double, ByRef GridX1 As Double, ByRef GridY1 As Double, ByRef GridZ1 As Double, ByRef GridX2 As Double, ByRef GridY2 As Double, ByRef GridZ2 As Double, ByRef GridX3 As Double, ByRef GridY3 As Double, ByRef GridZ3 As Double, ByRef NoPtsTb As Integer, ByRef NoPtsLr As Integer, ByRef PtX(,) As Double, ByRef PtY(,) As Double, ByRef PtZ(,) As Double, ByRef MtrOrient(,) As Single, ByRef MtrTilt(,) As Single, ByRef GridOrient As Single, ByRef GridTilt As Single)

        'Declare variables.
        Dim ldbLrX As Double
        ' Lays out the grid from corner 1 along side 1-2 and side 2-3, and fills arrays indexed
        ' (top-bottom, left-right) from 1. All five output arrays are re-dimensioned here.
        Dim ldbLrY As Double
        Dim ldbLrZ As Double
        Dim ldbTbX As Double
        Dim ldbTbY As Double
        Dim ldbTbZ As Double
        Dim ldbLrLength As Double
        Dim ldbTbLength As Double
        Dim ldbLrOrient As Double
        Dim ldbTbOrient As Double
        Dim ldbOrientDiff As Double
        Dim ldbLrTilt As Double
        Dim ldbTbTilt As Double
        Dim TbIndex As Integer
        Dim LrIndex As Integer
        Dim ldbCurY As Double
        Dim ldbCurX As Double
        Dim ldbCosOrient As Double
        Dim ldbSinOrient As Double
        Dim ldbCosLrTilt As Double
        Dim ldbCosTbTilt As Double
        Dim ldbCosOrient90 As Double
        Dim ldbSinOrient90 As Double
        Dim ldbRise As Double
        Dim ldbPtX As Double
        Dim ldbPtY As Double
        Dim ldbPtZ As Double
        Dim lsnMtrOrient As Single
        Dim lsnMtrTilt As Single
        Dim lsnLrTilt As Single

        'Calculate the components of the left-right side (points 1 to 2) and
        'the top-bottom side (points 2 to 3) of the grid.
        ldbLrX = GridX2 - GridX1
        ldbLrY = GridY2 - GridY1
        ldbLrZ = GridZ2 - GridZ1
        ldbTbX = GridX3 - GridX2
        ldbTbY = GridY3 - GridY2
        ldbTbZ = GridZ3 - GridZ2

        'Calculate the lengths of the two sides.
        ldbLrLength = Math.Sqrt(ldbLrX * ldbLrX + ldbLrY * ldbLrY + ldbLrZ * ldbLrZ)
        ldbTbLength = Math.Sqrt(ldbTbX * ldbTbX + ldbTbY * ldbTbY + ldbTbZ * ldbTbZ)

        'Find the number of points along each side.
        NoPtsLr = CInt(Int(gfnRoundSysResOverloadD(ldbLrLength / PtSpcLr)) + 1)
        NoPtsTb = CInt(Int(gfnRoundSysResOverloadD(ldbTbLength / PtSpcTb)) + 1)

        'Find the orientation of each side.
        If ldbLrY <> 0 Then
            ' The absolute value gives the angle from the Y axis, 0 to 90. The quadrant step below
            ' turns it into a counterclockwise angle from +X. X=1,Y=-3 gives 18.43 + 270 = 288.43.
            ldbLrOrient = Math.Abs(Math.Atan(ldbLrX / ldbLrY) * agiDegrees)
        ElseIf ldbLrX > 0 Then
            ldbLrOrient = 0
        Else
            ldbLrOrient = 180
        End If

        If ldbTbY <> 0 Then
            ldbTbOrient = Math.Abs(Math.Atan(ldbTbX / ldbTbY) * agiDegrees)
        ElseIf ldbTbX > 0 Then
            ldbTbOrient = 0
        Else
            ldbTbOrient = 180
        End If

        'Put the orientation of the left-right side in the correct quadrant.
        If ldbLrX = 0 Then
            If ldbLrY < 0 Then
                ldbLrOrient = ldbLrOrient + 270
            Else
                ldbLrOrient = ldbLrOrient + 90
            End If
        ElseIf ldbLrX > 0 Then
            If ldbLrY < 0 Then
                ldbLrOrient = ldbLrOrient + 270
            ElseIf ldbLrY > 0 Then
                ldbLrOrient = 90 - ldbLrOrient
            End If
        ElseIf ldbLrX < 0 Then
            If ldbLrY > 0 Then
                ldbLrOrient = ldbLrOrient + 90
            ElseIf ldbLrY < 0 Then
                ldbLrOrient = 270 - ldbLrOrient
            End If
        End If

        'Put the orientation of the top-bottom side in the correct quadrant.
        If ldbTbX = 0 Then
            If ldbTbY < 0 Then
                ldbTbOrient = ldbTbOrient + 270
            Else
                ldbTbOrient = ldbTbOrient + 90
            End If
        ElseIf ldbTbX > 0 Then
            If ldbTbY < 0 Then
                ldbTbOrient = ldbTbOrient + 270
            ElseIf ldbTbY > 0 Then
                ldbTbOrient = 90 - ldbTbOrient
            End If
        ElseIf ldbTbX < 0 Then
            If ldbTbY > 0 Then
                ldbTbOrient = ldbTbOrient + 90
            ElseIf ldbTbY < 0 Then
                ldbTbOrient = 270 - ldbTbOrient
            End If
        End If

        ' Int floors the difference. A top-bottom side 90 counterclockwise of the left-right side
        ' gives 90, and one 90 clockwise gives -90 or 270.
        ldbOrientDiff = Int(ldbTbOrient - ldbLrOrient)

        'Find the tilt of each side.
        If Math.Abs(ldbLrLength) <> Math.Abs(ldbLrZ) Then
            ' Tilt is elevation above horizontal, from -90 to 90. A vertical side is set to plus
            ' or minus 90 directly, because its horizontal length is zero.
            ldbLrTilt = Math.Atan(ldbLrZ / Math.Sqrt(ldbLrLength * ldbLrLength - ldbLrZ * ldbLrZ)) * agiDegrees
        ElseIf ldbLrZ > 0 Then
            ldbLrTilt = 90
        Else
            ldbLrTilt = -90
        End If

        If Math.Abs(ldbTbLength) <> Math.Abs(ldbTbZ) Then
            ldbTbTilt = Math.Atan(ldbTbZ / Math.Sqrt(ldbTbLength * ldbTbLength - ldbTbZ * ldbTbZ)) * agiDegrees
            ' When the top-bottom side runs clockwise of the left-right side, within 5 degrees,
            ' its tilt is mirrored: 30 becomes 150.
            If (ldbOrientDiff >= -95 And ldbOrientDiff <= -85) Or (ldbOrientDiff >= 265 And ldbOrientDiff <= 275) Then ldbTbTilt = 180 - ldbTbTilt
        ElseIf ldbTbZ > 0 Then
            ldbTbTilt = 90
        Else
            ldbTbTilt = -90
        End If

        GridOrient = CSng(gfnRoundSysResOverloadD(ldbLrOrient))
        GridTilt = CSng(gfnRoundSysResOverloadD(ldbTbTilt))
        lsnLrTilt = CSng(gfnRoundSysResOverloadD(ldbLrTilt))

        'Find the meter aiming angles.
        Select Case MtrType
            ' Types 1 and 5 take the meter angles from the grid plane, and 5 turns them 180
            ' degrees. Type 2 uses MtrVal1 and MtrVal2 as given. Type 3 aims each point at
            ' MtrVal1..3 inside the loop. Any other type leaves both angles 0.
            Case 1, 5
                ' The rounded tilt decides which side is treated as sloped. The same test picks
                ' the rise and point formulas below.
                If lsnLrTilt <> 0 Then
                    lsnMtrOrient = CSng(ldbLrOrient)
                    If lsnMtrOrient >= 360 Then lsnMtrOrient = lsnMtrOrient - 360
                    lsnMtrTilt = CSng(ldbLrTilt)
                    If lsnMtrTilt > 180 Then lsnMtrTilt = lsnMtrTilt - 360
                    If lsnMtrTilt < -180 Then lsnMtrTilt = 360 - lsnMtrTilt
                Else
                    lsnMtrOrient = CSng(ldbLrOrient + 90)
                    If lsnMtrOrient >= 360 Then lsnMtrOrient = lsnMtrOrient - 360
                    lsnMtrTilt = CSng(ldbTbTilt)
                    If lsnMtrTilt > 180 Then lsnMtrTilt = lsnMtrTilt - 360
                    If lsnMtrTilt < -180 Then lsnMtrTilt = 360 - lsnMtrTilt
                End If
                lsnMtrOrient = gfnRoundSysResOverloadS(lsnMtrOrient)
                lsnMtrTilt = gfnRoundSysResOverloadS(lsnMtrTilt)
                If MtrType = 5 Then
                    lsnMtrOrient = lsnMtrOrient + 180
                    If lsnMtrOrient > 360 Then lsnMtrOrient = lsnMtrOrient - 360
                End If
            Case 2
                lsnMtrOrient = CSng(MtrVal1)
                lsnMtrTilt = CSng(MtrVal2)
        End Select

        ldbCosOrient = Math.Cos(ldbLrOrient * agiRadians)
        ldbSinOrient = Math.Sin(ldbLrOrient * agiRadians)
        ldbCosLrTilt = Math.Cos(ldbLrTilt * agiRadians)
        ldbCosTbTilt = Math.Cos(ldbTbTilt * agiRadians)
        ldbCosOrient90 = Math.Cos((ldbLrOrient + 90) * agiRadians)
        ldbSinOrient90 = Math.Sin((ldbLrOrient + 90) * agiRadians)

        ' cos(t) times tan(t) is sin(t), the height gained per unit along the sloped side, so 30
        ' degrees gives 0.5. At 90 the tangent has no value, so 1 is set directly.
        If lsnLrTilt <> 0 Then
            If ldbLrTilt = 90 Then
                ldbRise = 1
            Else
                ldbRise = ldbCosLrTilt * Math.Tan(ldbLrTilt * agiRadians)
            End If
        Else
            If ldbTbTilt = 90 Then
                ldbRise = 1
            Else
                ldbRise = ldbCosTbTilt * Math.Tan(ldbTbTilt * agiRadians)
            End If
        End If

        ReDim PtX(NoPtsTb, NoPtsLr)
        ReDim PtY(NoPtsTb, NoPtsLr)
        ReDim PtZ(NoPtsTb, NoPtsLr)
        ReDim MtrOrient(NoPtsTb, NoPtsLr)
        ReDim MtrTilt(NoPtsTb, NoPtsLr)

        'Calculate the location and the meter angles of each grid point.
        ldbCurY = GridY1 - PtSpcTb
        For TbIndex = 1 To NoPtsTb
            ldbCurY = ldbCurY + PtSpcTb
            ldbCurX = GridX1 - PtSpcLr
            For LrIndex = 1 To NoPtsLr
                ldbCurX = ldbCurX + PtSpcLr
                If lsnLrTilt <> 0 Then
                    ldbPtX = GridX1 + ((ldbCurX - GridX1) * ldbCosOrient * ldbCosLrTilt + (ldbCurY - GridY1) * ldbCosTbTilt * ldbCosOrient90)
                    ldbPtY = GridY1 + ((ldbCurX - GridX1) * ldbSinOrient * ldbCosLrTilt + (ldbCurY - GridY1) * ldbCosTbTilt * ldbSinOrient90)
                    ' Height varies along the left-right side only. In the other branch it varies
                    ' along the top-bottom side only.
                    ldbPtZ = (ldbCurX - GridX1) * ldbRise + GridZ1
                Else
                    ldbPtX = GridX1 + ((ldbCurX - GridX1) * ldbCosOrient + (ldbCurY - GridY1) * ldbCosTbTilt * ldbCosOrient90)
                    ldbPtY = GridY1 + ((ldbCurX - GridX1) * ldbSinOrient + (ldbCurY - GridY1) * ldbCosTbTilt * ldbSinOrient90)
                    ldbPtZ = (ldbCurY - GridY1) * ldbRise + GridZ1
                End If

                'Aim the meter at the given point.
                If MtrType = 3 Then gsbTVangles(MtrVal1, MtrVal2, MtrVal3, ldbPtX, ldbPtY, ldbPtZ, lsnMtrOrient, lsnMtrTilt)

                PtX(TbIndex, LrIndex) = gfnRoundSysResOverloadD(ldbPtX)
                PtY(TbIndex, LrIndex) = gfnRoundSysResOverloadD(ldbPtY)
                PtZ(TbIndex, LrIndex) = gfnRoundSysResOverloadD(ldbPtZ)
                MtrOrient(TbIndex, LrIndex) = lsnMtrOrient
                MtrTilt(TbIndex, LrIndex) = lsnMtrTilt
            Next LrIndex
        Next TbIndex
    End Sub

    '----- End of gsbCalcGrid -----

    '----- Start of gsbPhotometricData -----
    '
    ' This procedure stores the photometric data of the luminaire for the point calculations.
    '
    Public Sub gsbPhotometricData(ByRef NumberLamps As Short, ByRef LumensPerLamp As Single, ByRef PhotoType As Short, ByRef NumberofVertAngles As Short, ByRef NumberofHorAngles As Short, ByRef VertAngles() As Single, ByRef HorAngles() As Single, ByRef Candela(,) As Double, ByRef LuminaireFactor As Single, ByRef TotalLumens As Single, ByRef LumUnitsType As Short, ByRef LumLength As Single, ByRef LumWidth As Single, ByRef LumHeight As Single, ByRef BallastFactor As Single, ByRef Watts As Single, ByRef LumMaxCd As Double, ByRef LumMaxCdVertAngle As Single, ByRef LumMaxCdHorAngle As Single, ByRef ConvertBC As Boolean, ByRef ConvertCB As Boolean)

        'Declare variables.
        Dim i As Short
        ' Copies the photometric data into module state. Arrays are used from index 1, and candela
        ' is indexed (horizontal, vertical).
        Dim j As Short
        Dim lstrVertRange As String
        Dim lstrHorRange As String

        ginPhotoType = PhotoType
        ginNumberofVertAngles = NumberofVertAngles
        ginNumberofHorAngles = NumberofHorAngles
        gsnLuminaireFactor = LuminaireFactor

        'Copy the vertical angles.
        ReDim gsnVertAngles(ginNumberofVertAngles)
        For i = 1 To ginNumberofVertAngles
            gsnVertAngles(i) = VertAngles(i)
        Next i

        'Copy the horizontal angles.
        ReDim gsnHorAngles(ginNumberofHorAngles)
        For i = 1 To ginNumberofHorAngles
            gsnHorAngles(i) = HorAngles(i)
        Next i

        'Copy the candela values.
        ReDim gdbCandela(ginNumberofHorAngles, ginNumberofVertAngles)
        For i = 1 To ginNumberofHorAngles
            For j = 1 To ginNumberofVertAngles
                gdbCandela(i, j) = Candela(i, j)
            Next j
        Next i

        ginNumberLamps = NumberLamps
        gsnLumensPerLamp = LumensPerLamp
        gsnTotalLumens = TotalLumens
        ginLumUnitsType = LumUnitsType
        gsnLumLength = LumLength
        LuminaireWidth = LumWidth
        gsnLumHeight = LumHeight
        gsnBallastFactor = BallastFactor
        gsnWatts = Watts
        ' Max candela is narrowed to Single before storage.
        gdbLumMaxCd = CSng(LumMaxCd)
        gsnMaxCdHorAngle = LumMaxCdHorAngle
        gsnMaxCdVertAngle = LumMaxCdVertAngle

        'Convert the photometric data to the other photometric type if requested.
        If ConvertBC Then
            If gsnVertAngles(1) = 0 And gsnHorAngles(1) = 0 Then
                lstrVertRange = "0,90,2.5"
                lstrHorRange = "0,90,2.5"
            ElseIf gsnVertAngles(1) = -90 And gsnHorAngles(1) = 0 Then
                lstrVertRange = "0,90,2.5"
                lstrHorRange = "0,180,2.5"
            Else
                lstrVertRange = "0,90,2.5"
                lstrHorRange = "0,360,2.5"
            End If
            gsbConvertPhotoFile(lstrHorRange, lstrVertRange, 0, 0, 0, 0, 0)
        ElseIf ConvertCB Then
            lstrVertRange = agiConvertCBStandard
            lstrHorRange = agiConvertCBStandard
            gsbConvertPhotoFile(lstrHorRange, lstrVertRange, 1, 0, 0, 0, 0)
        End If
    End Sub

    '----- End of gsbPhotometricData -----

    '----- Start of gsbLuminaireLocation -----
    '
    ' This procedure stores the location of the luminaire and calculates the rotation matrix
    '   for its Orientation, Tilt, Roll and Spin angles.
    '
    Public Sub gsbLuminaireLocation(ByRef LumX As Double, ByRef LumY As Double, ByRef LumZ As Double, ByRef Orient As Single, ByRef Tilt As Single, ByRef Roll As Single, ByRef Spin As Single, ByRef TiltFactor As Single)

        'Declare variables.
        Dim ldbCosOrient As Double
        ' Stores the luminaire position and the world-to-luminaire axis rows used by
        ' CalcPointValue.
        Dim ldbSinOrient As Double
        Dim ldbCosTilt As Double
        Dim ldbSinTilt As Double
        Dim ldbCosRoll As Double
        Dim ldbSinRoll As Double
        Dim ldbCosSpin As Double
        Dim ldbSinSpin As Double

        LuminaireX = LumX
        LuminaireY = LumY
        LuminaireZ = LumZ

        'Only recalculate the rotation matrix if the aiming angles have changed.
        If Orient <> gsnCurOrient Or Tilt <> gsnCurTilt Or Roll <> gsnCurRoll Or Spin <> gsnCurSpin Then
            ldbCosOrient = Math.Cos(Orient * agiRadians)
            ldbSinOrient = Math.Sin(Orient * agiRadians)
            ldbCosTilt = Math.Cos(Tilt * agiRadians)
            ldbSinTilt = Math.Sin(Tilt * agiRadians)
            ldbCosRoll = Math.Cos(Roll * agiRadians)
            ldbSinRoll = Math.Sin(Roll * agiRadians)
            ldbCosSpin = Math.Cos(Spin * agiRadians)
            ldbSinSpin = Math.Sin(Spin * agiRadians)

            XAxisXc = ldbCosOrient * ldbCosTilt * ldbCosSpin + (-ldbSinOrient * ldbCosRoll - ldbCosOrient * ldbSinTilt * ldbSinRoll) * ldbSinSpin
            XAxisYc = ldbSinOrient * ldbCosTilt * ldbCosSpin + (ldbCosOrient * ldbCosRoll - ldbSinOrient * ldbSinTilt * ldbSinRoll) * ldbSinSpin
            XAxisZc = ldbSinTilt * ldbCosSpin + ldbCosTilt * ldbSinRoll * ldbSinSpin
            YAxisXc = -ldbCosOrient * ldbCosTilt * ldbSinSpin + (-ldbSinOrient * ldbCosRoll - ldbCosOrient * ldbSinTilt * ldbSinRoll) * ldbCosSpin
            YAxisYc = -ldbSinOrient * ldbCosTilt * ldbSinSpin + (ldbCosOrient * ldbCosRoll - ldbSinOrient * ldbSinTilt * ldbSinRoll) * ldbCosSpin
            YAxisZc = -ldbSinTilt * ldbSinSpin + ldbCosTilt * ldbSinRoll * ldbCosSpin
            ZAxisXc = ldbSinOrient * ldbSinRoll - ldbCosOrient * ldbSinTilt * ldbCosRoll
            ZAxisYc = -ldbCosOrient * ldbSinRoll - ldbSinOrient * ldbSinTilt * ldbCosRoll
            ZAxisZc = ldbCosTilt * ldbCosRoll

            gsnCurOrient = Orient
            gsnCurTilt = Tilt
            gsnCurRoll = Roll
            gsnCurSpin = Spin
            gdbCurXpXc = XAxisXc
            gdbCurXpYc = XAxisYc
            gdbCurXpZc = XAxisZc
            gdbCurYpXc = YAxisXc
            gdbCurYpYc = YAxisYc
            gdbCurYpZc = YAxisZc
            gdbCurZpXc = ZAxisXc
            gdbCurZpYc = ZAxisYc
            gdbCurZpZc = ZAxisZc
        Else
            XAxisXc = gdbCurXpXc
            XAxisYc = gdbCurXpYc
            XAxisZc = gdbCurXpZc
            YAxisXc = gdbCurYpXc
            YAxisYc = gdbCurYpYc
            YAxisZc = gdbCurYpZc
            ZAxisXc = gdbCurZpXc
            ZAxisYc = gdbCurZpYc
            ZAxisZc = gdbCurZpZc
        End If

        gsnTiltFactor = TiltFactor
        ' The upper bound on scaled candela used by the limit test. It takes gdbLumMaxCd from
        ' gsbPhotometricData and gsnUnitsFactor from gsbInitPTxPt, so those calls must come first.
        gdbLumLimitFactor = gdbLumMaxCd * gsnTiltFactor * gsnLuminaireFactor * gsnUnitsFactor
    End Sub

    '----- End of gsbLuminaireLocation -----

    '----- Start of CalcPointValue -----
    '
    ' This function calculates the value at a test point from the current luminaire for a meter
    '   aimed with the given Orientation and Tilt angles.
    '
    Public Function CalcPointValue(ByRef PtX As Double, ByRef PtY As Double, ByRef PtZ As Double, ByRef MtrOrient As Single, ByRef MtrTilt As Single, Optional ByRef CandelaValue As Double = 0, Optional ByRef CdValSet As Boolean = False, Optional ByRef NoRounding As Boolean = False) As Single

        'Declare variables.
        Dim lsnVertAngle As Single
        ' Returns the illuminance at the point from the current luminaire. CandelaValue returns
        ' the candela used, and both are 0 whenever the point is skipped.
        Dim lsnHorAngle As Single
        Dim ldbCd1 As Double
        Dim ldbCd2 As Double
        Dim ldbCandela As Double
        Dim lsnResult As Single
        Dim i As Short
        Dim ldbDeltaX As Double
        Dim ldbDeltaY As Double
        Dim ldbDeltaZ As Double
        Dim ldbDistance As Double
        Dim ldbXprime As Double
        Dim ldbYprime As Double
        Dim ldbZprime As Double
        Dim VertIndex1, VertIndex2 As Short
        Dim HorIndex1, HorIndex2 As Short
        Dim ldbCosIncidence As Double
        Dim ldbMtrX As Double
        Dim ldbMtrY As Double
        Dim ldbMtrZ As Double
        Dim ldbUnitX As Double
        Dim ldbUnitY As Double
        Dim ldbUnitZ As Double
        Dim ldbMtrOrientRad As Double
        Dim ldbMtrTiltRad As Double
        Dim ldbPointValue As Double
        Dim lbnFirstCd As Boolean
        Dim lsnLuminaireFactor As Single = gsnLuminaireFactor
        Dim lsnTiltFactor As Single = gsnTiltFactor

        'Calculate the vector from the luminaire to the test point.
        ldbDeltaX = PtX - LuminaireX
        ldbDeltaY = PtY - LuminaireY
        ldbDeltaZ = PtZ - LuminaireZ
        ldbDistance = Math.Sqrt(ldbDeltaX * ldbDeltaX + ldbDeltaY * ldbDeltaY + ldbDeltaZ * ldbDeltaZ)

        ' A point at the luminaire gives zero rather than a division by zero.
        If ldbDistance = 0 Then
            lsnResult = 0
            CandelaValue = 0
        Else
            'Find the cosine of the angle of incidence at the meter.
            If MtrOrient = -99 And MtrTilt = -99 Then
                ldbCosIncidence = 1
            Else
                ' The meter vector is cached by angle. gsbInitPTxPt sets the cache to -999 so the
                ' first call always computes it.
                If MtrOrient <> gsnCurMtrOrient Or MtrTilt <> gsnCurMtrTilt Then
                    ' Adding 450 and subtracting the orientation puts orientation 0 on the +X axis
                    ' and 90 on the +Y axis. ldbMtrZ equals -cos(tilt), so at tilt 0 the vector is
                    ' (0,0,-1) and the meter reads light travelling downward from a luminaire
                    ' above it.
                    ldbMtrOrientRad = (450 - MtrOrient) * agiRadians
                    ldbMtrTiltRad = MtrTilt * agiRadians
                    ldbMtrX = Math.Sin(ldbMtrOrientRad) * Math.Sin(ldbMtrTiltRad)
                    ldbMtrY = Math.Cos(ldbMtrOrientRad) * Math.Sin(ldbMtrTiltRad)
                    ldbMtrZ = Math.Cos(PiValue - ldbMtrTiltRad)
                    gsnCurMtrOrient = MtrOrient
                    gsnCurMtrTilt = MtrTilt
                    gdbCurXVect = ldbMtrX
                    gdbCurYVect = ldbMtrY
                    gdbCurZVect = ldbMtrZ
                Else
                    ldbMtrX = gdbCurXVect
                    ldbMtrY = gdbCurYVect
                    ldbMtrZ = gdbCurZVect
                End If
                ldbUnitX = ldbDeltaX / ldbDistance
                ldbUnitY = ldbDeltaY / ldbDistance
                ldbUnitZ = ldbDeltaZ / ldbDistance
                ldbCosIncidence = ldbMtrX * ldbUnitX + ldbMtrY * ldbUnitY + ldbMtrZ * ldbUnitZ

                'The meter faces away from the luminaire.
                If ldbCosIncidence <= 0 Then
                    CandelaValue = 0
                    Return 0
                End If
            End If

            'Skip points whose value would lie below the limit value.
            If gsnLimitVal > 0 Then
                ' Skips points whose value must fall below gsnLimitVal. The value is candela times
                ' cos over d squared, and candela here is bounded by gdbLumLimitFactor, so the
                ' test becomes d squared greater than factor times cos over the limit. Example:
                ' factor 10000, cos 1, limit 1 skips every point farther than 100.
                If ldbDistance * ldbDistance > gdbLumLimitFactor * ldbCosIncidence / gsnLimitVal Then
                    CandelaValue = 0
                    Return 0
                End If
            End If

            ' A caller-supplied candela bypasses the table and, for this call only, the luminaire
            ' and tilt factors. gsnUnitsFactor is still applied below.
            If CdValSet Then
                ldbCandela = CandelaValue
                lsnLuminaireFactor = 1
                lsnTiltFactor = 1
            Else
                'Rotate the vector into the luminaire reference system.
                ldbXprime = ldbDeltaX * XAxisXc + ldbDeltaY * XAxisYc + ldbDeltaZ * XAxisZc
                ldbYprime = ldbDeltaX * YAxisXc + ldbDeltaY * YAxisYc + ldbDeltaZ * YAxisZc
                ldbZprime = ldbDeltaX * ZAxisXc + ldbDeltaY * ZAxisYc + ldbDeltaZ * ZAxisZc

                'Calculate the horizontal and vertical angles at the luminaire.
                If ldbXprime = 0 And ldbYprime = 0 Then
                    If ldbZprime <= 0 Then
                        lsnHorAngle = 0
                        lsnVertAngle = 0
                    ElseIf ldbZprime > 0 Then
                        lsnHorAngle = 0
                        lsnVertAngle = 180
                    End If
                Else
                    If ldbXprime = 0 Then
                        If ldbYprime > 0 Then
                            lsnHorAngle = 90
                        Else
                            lsnHorAngle = 270
                        End If
                    Else
                        lsnHorAngle = CSng(Math.Atan(ldbYprime / ldbXprime) * agiDegrees)
                        If ldbXprime < 0 And ldbYprime >= 0 Then
                            lsnHorAngle = 180 + lsnHorAngle
                        ElseIf ldbXprime < 0 And ldbYprime < 0 Then
                            lsnHorAngle = 180 + lsnHorAngle
                        ElseIf ldbXprime >= 0 And ldbYprime < 0 Then
                            lsnHorAngle = 360 + lsnHorAngle
                        End If
                    End If
                    If ldbZprime = 0 Then
                        lsnVertAngle = 90
                    Else
                        lsnVertAngle = CSng(Math.Atan(Math.Sqrt(ldbXprime * ldbXprime + ldbYprime * ldbYprime) / -ldbZprime) * agiDegrees)
                        If lsnVertAngle < 0 Then lsnVertAngle = 180 + lsnVertAngle
                    End If
                End If

                'Put the horizontal angle in the 0 to 359.999 range.
                If lsnHorAngle >= 360 Then lsnHorAngle = lsnHorAngle - 360

                'Fit the angles to the symmetry of the photometric data.
                Select Case ginPhotoType
                    Case 1
                        ' The data are folded by symmetry, chosen by the last horizontal angle.
                        ' With 90 the data cover one quadrant: 120 becomes 60, 200 becomes 20 and
                        ' 300 becomes 60. With 180 the data cover a half: 300 becomes 60. With
                        ' 270, 30 becomes 150 and 300 becomes 240. Any other last angle is used
                        ' unfolded.
                        Select Case gsnHorAngles(ginNumberofHorAngles)
                            Case 90
                                If lsnHorAngle > 90 And lsnHorAngle <= 180 Then
                                    lsnHorAngle = 180 - lsnHorAngle
                                ElseIf lsnHorAngle > 180 And lsnHorAngle < 270 Then
                                    lsnHorAngle = lsnHorAngle - 180
                                ElseIf lsnHorAngle >= 270 And lsnHorAngle <= 360 Then
                                    lsnHorAngle = 360 - lsnHorAngle
                                End If
                            Case 180
                                If lsnHorAngle > 180 And lsnHorAngle <= 360 Then lsnHorAngle = 360 - lsnHorAngle
                            Case 270
                                If lsnHorAngle >= 0 And lsnHorAngle < 90 Then
                                    lsnHorAngle = 180 - lsnHorAngle
                                ElseIf lsnHorAngle > 270 And lsnHorAngle <= 360 Then
                                    lsnHorAngle = 270 - (lsnHorAngle - 270)
                                End If
                        End Select

                        ' Data starting at vertical 90 give no light below 90, so those directions
                        ' return zero.
                        If lsnVertAngle < 90 And gsnVertAngles(1) = 90 Then
                            CandelaValue = 0
                            Return 0
                        End If

                        Select Case gsnVertAngles(ginNumberofVertAngles)
                            Case 90
                                If lsnVertAngle > 90 And lsnVertAngle < 270 Then
                                    CandelaValue = 0
                                    Return 0
                                End If
                                If lsnVertAngle >= 270 And lsnVertAngle <= 360 Then lsnVertAngle = 360 - lsnVertAngle
                            Case 180
                                If lsnVertAngle > 180 And lsnVertAngle <= 360 Then lsnVertAngle = 360 - lsnVertAngle
                        End Select
                    Case 2
                        ' The vertical angle here lies between 0 and 180, so only directions at or
                        ' below 90 from -Z' can have a value.
                        If lsnVertAngle > 90 Or lsnVertAngle < -90 Then
                            CandelaValue = 0
                            Return 0
                        End If

                        ' At exactly vertical 90 the tangent below has no value. The four axis
                        ' directions are mapped directly, and other horizontal angles go to
                        ' vertical +90 or -90.
                        If lsnVertAngle = 90 Then
                            If lsnHorAngle = 0 Then
                                lsnVertAngle = 90
                                lsnHorAngle = 0
                            ElseIf lsnHorAngle = 90 Then
                                lsnVertAngle = 0
                                lsnHorAngle = -90
                            ElseIf lsnHorAngle = 180 Then
                                lsnVertAngle = -90
                                lsnHorAngle = 0
                            ElseIf lsnHorAngle = 270 Then
                                lsnVertAngle = 0
                                lsnHorAngle = 90
                            Else
                                If lsnHorAngle > 90 And lsnHorAngle < 270 Then
                                    lsnVertAngle = -90
                                Else
                                    lsnVertAngle = 90
                                End If
                                lsnHorAngle = CSng(Math.Atan(-Math.Tan(lsnHorAngle * agiRadians) * Math.Sin(lsnVertAngle * agiRadians)) * agiDegrees)
                            End If
                        Else
                            ' Converts the angles to the other angle system. Example: horizontal
                            ' 45 and vertical 45 give vertical atan(0.7071) = 35.26 and horizontal
                            ' atan(-sin 35.26) = -30.
                            lsnVertAngle = CSng(Math.Atan(Math.Cos(lsnHorAngle * agiRadians) * Math.Tan(lsnVertAngle * agiRadians)) * agiDegrees)
                            lsnHorAngle = CSng(Math.Atan(-Math.Tan(lsnHorAngle * agiRadians) * Math.Sin(lsnVertAngle * agiRadians)) * agiDegrees)
                        End If

                        ' Tables that start at 0 hold one side only, so negative angles are
                        ' mirrored to positive.
                        If lsnHorAngle < 0 And gsnHorAngles(1) = 0 Then lsnHorAngle = Math.Abs(lsnHorAngle)
                        If lsnVertAngle < 0 And gsnVertAngles(1) = 0 Then lsnVertAngle = Math.Abs(lsnVertAngle)
                End Select

                'Find the indexes which bound the vertical angle.
                VertIndex1 = ginNumberofVertAngles
                VertIndex2 = ginNumberofVertAngles
                lbnFirstCd = False
                ' Finds the first table angle strictly above the target. Below the first entry,
                ' both indexes are 1. Above the last entry, both stay at the last index. A target
                ' within 0.1 of the lower entry uses that single entry.
                For i = 1 To ginNumberofVertAngles
                    If gsnVertAngles(i) > lsnVertAngle Then
                        If ginPhotoType = agiTypeC And gsnVertAngles(i) = 0 Then
                            ldbCandela = gdbCandela(1, 1)
                            lbnFirstCd = True
                            Exit For
                        End If
                        If i = 1 Then
                            VertIndex1 = 1
                            VertIndex2 = 1
                        Else
                            VertIndex1 = CShort(i - 1)
                            If Math.Abs(gsnVertAngles(i - 1) - lsnVertAngle) > 0.1 Then
                                VertIndex2 = i
                            Else
                                VertIndex2 = CShort(i - 1)
                            End If
                        End If
                        Exit For
                    End If
                Next i

                If Not lbnFirstCd Then
                    'Find the indexes which bound the horizontal angle.
                    HorIndex1 = ginNumberofHorAngles
                    HorIndex2 = ginNumberofHorAngles
                    For i = 1 To ginNumberofHorAngles
                        If gsnHorAngles(i) > lsnHorAngle Then
                            If i = 1 Then
                                HorIndex1 = 1
                                HorIndex2 = 1
                            Else
                                HorIndex1 = CShort(i - 1)
                                If Math.Abs(gsnHorAngles(i - 1) - lsnHorAngle) > 0.1 Then
                                    HorIndex2 = i
                                Else
                                    HorIndex2 = CShort(i - 1)
                                End If
                            End If
                            Exit For
                        End If
                    Next i

                    'Interpolate the candela value.
                    gsbInterpolateOverloadDS(gdbCandela(HorIndex1, VertIndex1), gsnVertAngles(VertIndex1), gdbCandela(HorIndex1, VertIndex2), gsnVertAngles(VertIndex2), ldbCd1, lsnVertAngle)
                    gsbInterpolateOverloadDS(gdbCandela(HorIndex2, VertIndex1), gsnVertAngles(VertIndex1), gdbCandela(HorIndex2, VertIndex2), gsnVertAngles(VertIndex2), ldbCd2, lsnVertAngle)
                    gsbInterpolateOverloadDS(ldbCd1, gsnHorAngles(HorIndex1), ldbCd2, gsnHorAngles(HorIndex2), ldbCandela, lsnHorAngle)
                End If
            End If

            ' Illuminance is candela times cos of incidence over distance squared. Example: 1000
            ' cd, cos 0.5 and 5 units give 1000 * 0.5 / 25 = 20. CandelaValue returns the scaled
            ' candela, not the illuminance.
            ldbCandela = ldbCandela * lsnLuminaireFactor * lsnTiltFactor * gsnUnitsFactor
            CandelaValue = ldbCandela
            ldbPointValue = ldbCandela * ldbCosIncidence / (ldbDistance * ldbDistance)
            If NoRounding Then
                lsnResult = CSng(ldbPointValue)
            Else
                lsnResult = gfnRoundSysResCalcPts(ldbPointValue)
            End If
        End If

        Return lsnResult
    End Function

    '----- End of CalcPointValue -----

    '----- Start of gsbInitPTxPt -----
    '
    ' This procedure sets the units and resets the stored angles before the point calculations.
    '
    Public Sub gsbInitPTxPt(ByRef DisplayUnits As Short, ByRef NumericUnits As Short, ByRef LimitVal As Single)

        ' Must run before the point calculations. It sets the units factor and clears every cached
        ' angle and matrix.
        ginDisplayUnits = DisplayUnits
        ginNumericUnits = NumericUnits

        ' 0.09293681 is about 1/10.76. Other DisplayUnits values leave gsnUnitsFactor as it was.
        Select Case DisplayUnits
            Case 0, 1
                If NumericUnits = 1 Then
                    gsnUnitsFactor = 10.76
                Else
                    gsnUnitsFactor = 1
                End If
            Case 2, 3
                If NumericUnits = 0 Then
                    gsnUnitsFactor = 0.09293681
                Else
                    gsnUnitsFactor = 1
                End If
        End Select

        ' -999 forces the next luminaire and meter calls to recompute, unless they pass -999
        ' themselves.
        gsnCurOrient = -999
        gsnCurTilt = -999
        gsnCurRoll = -999
        gsnCurSpin = -999
        gdbCurXpXc = 0
        gdbCurXpYc = 0
        gdbCurXpZc = 0
        gdbCurYpXc = 0
        gdbCurYpYc = 0
        gdbCurYpZc = 0
        gdbCurZpXc = 0
        gdbCurZpYc = 0
        gdbCurZpZc = 0
        gsnCurMtrOrient = -999
        gsnCurMtrTilt = -999
        gdbCurXVect = 0
        gdbCurYVect = 0
        gdbCurZVect = 0
        ' A limit of 0 or less turns off the distance skip in CalcPointValue.
        gsnLimitVal = LimitVal
    End Sub

    '----- End of gsbInitPTxPt -----
End Module
