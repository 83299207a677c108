Option Explicit On


Imports System.Math

Partial Module Module1


    ''' <summary>
    ''' Semicylindrical illuminance at a point from the current luminaire. Reads the luminaire
    ''' position, local axes, photometric table and factor globals; writes the aim-vector cache and
    ''' CandelaValue. Returns 0 for a point on the luminaire, beyond the limit, or outside what the
    ''' table covers.
    ''' </summary>
    Public Function gfnCalcPtxPtSemiIllum(ByRef PtX As Double, ByRef PtY As Double, ByRef PtZ As Double, ByRef MtrOrient As Single, ByRef MtrTilt As Single, Optional ByRef CandelaValue As Double = 0, Optional ByRef CdValSet As Boolean = False, Optional ByRef NoRounding As Boolean = False) As Single

        Dim snNumberofHorAngles, snNumberofVertAngles, sniStep, sniStepEnd As Single
        Dim snFinalCdValue As Single
        Dim sniAngle As Short
        Dim sniclosestverticalanglebelow, sniclosestverticalangleabove, snicampass1a, snicampass1b As Short
        Dim sniClosestHorizontalAngleBelow, sniClosestHorizontalAngleAbove, sniCAMPass2a, sniCAMPass2b As Short
        Dim snfVertAngle, snfHorizontalAngle, sndbInterpolate_Value2, sndbInterpolate_Value3 As Single
        Dim dbPerpendicular_Value2, dbPerpendicular_Value3 As Double
        Dim dbLumAvgHeight, dbToLum As Double

        Dim dbPtX, dbPtY, dbPtZ As Double
        Dim dbLumAJinfootcandles As Double
        Dim dbXZAngleDeg, dbYZAngleDeg, dbZZAngleDeg As Double

        Dim dbPtXlum, dbPtYlum, dbPtZlum, dbSum As Double
        Dim dbAngBetween3, dbAJZ1, dbAngBetween2, dbAJinradians As Double
        Dim dbAngBetween1, dbYZAngle, dbZZAngle, dbXZAngleRAD, dbYZAngleRAD, dbZZAngleRAD As Double
        Dim dbXZAngle, dbZAngle As Single
        Dim dbporient_norm As Double
        Dim dbptorient As Double
        Dim dbShortestDistance As Double
        Dim dbLumToSurfaceRelX, dbLumToSurfaceRelY, dbLumToSurfaceRelZ As Double
        Dim dbLumToSurfaceUnitX, dbLumToSurfaceUnitY, dbLumToSurfaceUnitZ As Double
        Dim sniXpoint, sniYpoint, sniZpoint As Short

        Dim dbXpoint, dbYpoint, dbZpoint, dbAJVX, dbAJVY, dbAJVZ As Double
        Dim dbVector1X, dbVector1Y, dbVector1Z As Double
        Dim dbVector2X, dbVector2Y, dbVector2Z As Double 'shortest distance
        Dim dbZAngleDeg, dbZAngleRAD As Double

        Dim dbLumToSurfaceZ As Double
        Dim bCandelaFound As Boolean = False
        Dim snLuminaireFactor As Single = gsnLuminaireFactor
        Dim snTiltFactor As Single = gsnTiltFactor


        dbLumToSurfaceRelX = PtX - LuminaireX
        dbLumToSurfaceRelY = PtY - LuminaireY
        dbLumToSurfaceRelZ = PtZ - LuminaireZ

        dbLumToSurfaceZ = Sqrt(dbLumToSurfaceRelX * dbLumToSurfaceRelX + dbLumToSurfaceRelY * dbLumToSurfaceRelY + dbLumToSurfaceRelZ * dbLumToSurfaceRelZ)

        ' A point on the luminaire yields zero, which also avoids dividing by the distance below.
        If dbLumToSurfaceZ = 0 Then
            gfnCalcPtxPtSemiIllum = 0
            CandelaValue = 0
            Exit Function
        End If

        'calculate tilt path vector given the current mtr orient and tilt
        If ((MtrOrient <> gsnCurMtrOrient) Or (MtrTilt <> gsnCurMtrTilt)) Then
            ' 450 minus the orientation gives X = cos(orient)·sin(tilt), Y =
            ' sin(orient)·sin(tilt), Z = −cos(tilt). Tilt 0 points straight down at (0, 0, −1),
            ' and orient 90 with tilt 90 gives about (0, 1, 0).
            dbAJZ1 = (450 - MtrOrient) * agiRadians
            dbAJinradians = MtrTilt * agiRadians 'changed 3/27

            dbAJVX = Sin(dbAJZ1) * Sin(dbAJinradians)
            dbAJVY = Cos(dbAJZ1) * Sin(dbAJinradians)
            dbAJVZ = Cos(PiValue - dbAJinradians)

            gsnCurMtrOrient = MtrOrient
            gsnCurMtrTilt = MtrTilt
            gdbCurXVect = dbAJVX
            gdbCurYVect = dbAJVY
            gdbCurZVect = dbAJVZ
        Else
            dbAJVX = gdbCurXVect
            dbAJVY = gdbCurYVect
            dbAJVZ = gdbCurZVect
        End If

        dbLumToSurfaceUnitX = dbLumToSurfaceRelX / dbLumToSurfaceZ
        dbLumToSurfaceUnitY = dbLumToSurfaceRelY / dbLumToSurfaceZ
        dbLumToSurfaceUnitZ = dbLumToSurfaceRelZ / dbLumToSurfaceZ

        'dot product between point & photometric horizontal beam vector
        dbPerpendicular_Value2 = dbAJVX * dbLumToSurfaceUnitX + dbAJVY * dbLumToSurfaceUnitY + dbAJVZ * dbLumToSurfaceUnitZ

        '****Angle between the motor and the shortest distance path - dbangbetween3
        dbVector1X = PtX + dbAJVX
        dbVector1Y = PtY + dbAJVY
        dbVector1Z = PtZ + dbAJVZ
        ' This angle is measured in the horizontal plane only, since every Z is passed as 0. Its
        ' supplement is used in the (1 + cos) term.
        dbAngBetween3 = (180 - gfnAngleBetween(PtX, PtY, 0, dbVector1X, dbVector1Y, 0, LuminaireX, LuminaireY, 0)) * agiRadians

        '****

        '****Angle MtrOrient from hor plane****
        dbAJZ1 = (450 - MtrOrient) * agiRadians
        ' With zero tilt this vector is about (0, 0, −1), so the dot product below is the cosine
        ' of the angle from straight down.
        dbAJinradians = 0 * agiRadians 'changed 3/27

        dbAJVX = Sin(dbAJZ1) * Sin(dbAJinradians)
        dbAJVY = Cos(dbAJZ1) * Sin(dbAJinradians)
        dbAJVZ = Cos(PiValue - dbAJinradians)

        dbPerpendicular_Value3 = dbAJVX * dbLumToSurfaceUnitX + dbAJVY * dbLumToSurfaceUnitY + dbAJVZ * dbLumToSurfaceUnitZ
        ' The result is multiplied by agiRadians, so gfnACos is used as returning degrees.
        dbAngBetween2 = gfnACos(dbPerpendicular_Value3) * agiRadians 'angle # dbAngBetween2
        '****

        '*** test to see if point lies beyond limit value ***
        If gsnLimitVal > 0 Then
            ' With a positive limit, a point is beyond it when distance² exceeds factor·cos /
            ' limit; zero or a negative limit skips the test. Factor 1000, cos 0.5 and limit 5 cut
            ' off beyond distance 10.
            If ((dbLumToSurfaceZ * dbLumToSurfaceZ) > ((gdbLumLimitFactor * dbPerpendicular_Value2) / gsnLimitVal)) Then
                CandelaValue = 0
                gfnCalcPtxPtSemiIllum = 0
                Exit Function
            End If
        End If

        'dot product between x & point vect; y vect & z vect; z vect & z vect
        If CdValSet = True Then
            dbLumAvgHeight = CandelaValue
            snLuminaireFactor = 1
            snTiltFactor = 1
        Else

            ' Re-express the luminaire-to-point vector in the luminaire's own axes. The XAxis,
            ' YAxis and ZAxis globals must be set for this luminaire before the call.
            dbPtXlum = dbLumToSurfaceRelX * XAxisXc + dbLumToSurfaceRelY * XAxisYc + dbLumToSurfaceRelZ * XAxisZc
            dbPtYlum = dbLumToSurfaceRelX * YAxisXc + dbLumToSurfaceRelY * YAxisYc + dbLumToSurfaceRelZ * YAxisZc
            dbPtZlum = dbLumToSurfaceRelX * ZAxisXc + dbLumToSurfaceRelY * ZAxisYc + dbLumToSurfaceRelZ * ZAxisZc


            '****create the vector from PtTwo to PtOnePerpend (the projection of PtOne onto the X/Y plane formed by PtTwo******
            If dbPtXlum = 0 And dbPtYlum = 0 Then
                If dbPtZlum > 0 Then
                    dbXZAngle = 0
                    dbZAngle = 180
                ElseIf dbPtZlum <= 0 Then
                    dbXZAngle = 0
                    dbZAngle = 0

                End If
            Else
                If dbPtXlum = 0 Then
                    If dbPtYlum > 0 Then
                        dbXZAngle = 90
                    Else
                        dbXZAngle = 270
                    End If
                Else
                    ' Atan only returns −90 to 90, so the quadrant is restored below: local (−1,
                    ' −1) gives 45, then 225, and (1, −1) gives −45, then 315.
                    dbXZAngle = Atan(dbPtYlum / dbPtXlum) * agiDegrees
                    If (dbPtXlum < 0 And dbPtYlum >= 0) Then
                        dbXZAngle = 180 + dbXZAngle
                    ElseIf (dbPtXlum < 0 And dbPtYlum < 0) Then
                        dbXZAngle = 180 + dbXZAngle
                    ElseIf (dbPtXlum >= 0 And dbPtYlum < 0) Then
                        dbXZAngle = 360 + dbXZAngle
                    End If
                End If

                If dbPtZlum = 0 Then
                    dbZAngle = 90
                Else
                    ' Local (1, 1, −1) gives atan(1.414 / 1) = 54.7 degrees. A point above gives a
                    ' negative atan, which is moved into 90 to 180.
                    dbZAngle = Atan(Sqrt(dbPtXlum * dbPtXlum + dbPtYlum * dbPtYlum) / -dbPtZlum) * agiDegrees
                    If dbZAngle < 0 Then
                        dbZAngle = 180 + dbZAngle
                    End If
                End If

            End If

            ' A Single holding 360 plus a tiny negative angle can round to exactly 360, so this
            ' wraps it to 0.
            If dbXZAngle >= 360 Then
                dbXZAngle = dbXZAngle - 360
            End If

            'if photometry is vertical or horizontal, modify the angle to base off of its location within the
            'only set of photometric data provided.

            Select Case ginPhotoType
                Case 1 'vertical
                    ' The table's last horizontal angle sets the symmetry used to fold angles into
                    ' the covered range. With 90, the angle 200 becomes 20 and 300 becomes 60;
                    ' with 180, 270 becomes 90.
                    Dim dbXZAngleOUTER As Single = gsnHorAngles(ginNumberofHorAngles)

                    If dbXZAngleOUTER = 90 Then
                        If dbXZAngle > 90 And dbXZAngle <= 180 Then
                            dbXZAngle = 180 - dbXZAngle
                        ElseIf dbXZAngle > 180 And dbXZAngle < 270 Then
                            dbXZAngle = dbXZAngle - 180
                        ElseIf dbXZAngle >= 270 And dbXZAngle <= 360 Then
                            dbXZAngle = 360 - dbXZAngle
                        End If
                    ElseIf dbXZAngleOUTER = 180 Then
                        If dbXZAngle > 180 And dbXZAngle <= 360 Then
                            dbXZAngle = 360 - dbXZAngle
                        End If
                    ElseIf dbXZAngleOUTER = 270 Then
                        ' Tables ending at 270 are mirrored so that 30 becomes 150 and 300 becomes
                        ' 240.
                        If dbXZAngle >= 0 And dbXZAngle < 90 Then
                            dbXZAngle = 180 - dbXZAngle
                        ElseIf dbXZAngle > 270 And dbXZAngle <= 360 Then
                            dbXZAngle = 270 - (dbXZAngle - 270)
                        End If
                    End If
                    ' A table starting at vertical 90 holds no downward light, so points below the
                    ' horizontal get zero.
                    If dbZAngle < 90 And gsnVertAngles(1) = 90 Then
                        CandelaValue = 0
                        gfnCalcPtxPtSemiIllum = 0
                        Exit Function
                    End If
                    Dim dbZAngleOUTER As Single = gsnVertAngles(ginNumberofVertAngles)
                    ' A table ending at vertical 90 holds no upward light, so points above the
                    ' horizontal get zero.
                    If dbZAngleOUTER = 90 Then
                        If dbZAngle > 90 And dbZAngle < 270 Then
                            CandelaValue = 0
                            gfnCalcPtxPtSemiIllum = 0
                            Exit Function
                        ElseIf dbZAngle >= 270 And dbZAngle <= 360 Then
                            dbZAngle = 360 - dbZAngle
                        End If
                    ElseIf dbZAngleOUTER = 180 Then
                        If dbZAngle > 180 And dbZAngle <= 360 Then
                            dbZAngle = 360 - dbZAngle
                        End If
                    End If
                Case 2 'horizontal
                    ' Horizontal photometry gives zero for any point above the luminaire's
                    ' horizontal plane.
                    If dbZAngle > 90 Or dbZAngle < -90 Then
                        CandelaValue = 0
                        gfnCalcPtxPtSemiIllum = 0
                        Exit Function
                    ElseIf dbZAngle = 90 Then
                        'vtocandela modification 10/02
                        'if yes, set vert angle = 90 deg. set hor angle = same value
                        'as existing hor angle
                        If dbXZAngle = 0 Then
                            dbZAngle = 90
                            dbXZAngle = 0
                        ElseIf dbXZAngle = 90 Then
                            dbZAngle = 0
                            dbXZAngle = -90
                        ElseIf dbXZAngle = 180 Then
                            dbZAngle = -90
                            dbXZAngle = 0
                        ElseIf dbXZAngle = 270 Then
                            dbZAngle = 0
                            dbXZAngle = 90
                        Else
                            If dbXZAngle > 90 And dbXZAngle < 270 Then
                                dbZAngle = -90
                            Else
                                dbZAngle = 90
                            End If
                            dbXZAngle = Atan(-Tan(dbXZAngle * agiRadians) * Sin(dbZAngle * agiRadians)) * agiDegrees
                        End If
                    Else
                        ' The tan-based conversion is undefined at a vertical angle of 90, which
                        ' is why that case is handled separately above.
                        dbZAngle = Atan(Cos(dbXZAngle * agiRadians) * Tan(dbZAngle * agiRadians)) * agiDegrees
                        ' Must run after the line above, since it reads the already converted
                        ' vertical angle, not the original one.
                        dbXZAngle = Atan(-Tan(dbXZAngle * agiRadians) * Sin(dbZAngle * agiRadians)) * agiDegrees
                    End If
                    ' A table starting at 0 covers one half only, so negative angles are mirrored
                    ' onto it.
                    If dbXZAngle < 0 And gsnHorAngles(1) = 0 Then
                        dbXZAngle = Abs(dbXZAngle)
                    End If
                    If dbZAngle < 0 And gsnVertAngles(1) = 0 Then
                        dbZAngle = Abs(dbZAngle)
                    End If
            End Select

            'Find values to interpolate between
            sniclosestverticalanglebelow = ginNumberofVertAngles
            sniclosestverticalangleabove = ginNumberofVertAngles
            For sniAngle = 1 To ginNumberofVertAngles
                If gsnVertAngles(sniAngle) > dbZAngle Then
                    ' For vertical photometry, a table angle of 0 above the target means the
                    ' target is below zero. In that case the first candela value is used and
                    ' interpolation is skipped.
                    If ginPhotoType = agiTypeC And gsnVertAngles(sniAngle) = 0 Then
                        dbLumAvgHeight = gdbCandela(1, 1)
                        bCandelaFound = True
                    ElseIf sniAngle = 1 Then 'added 3/6
                        sniclosestverticalanglebelow = 1
                        sniclosestverticalangleabove = 1
                    Else
                        sniclosestverticalanglebelow = sniAngle - 1
                        If Abs(gsnVertAngles(sniAngle - 1) - dbZAngle) > 0.1 Then 'added 3/6
                            sniclosestverticalangleabove = sniAngle
                        Else
                            sniclosestverticalangleabove = sniAngle - 1
                        End If
                    End If
                    Exit For
                End If
            Next

            If Not bCandelaFound Then
                snicampass1a = ginNumberofHorAngles
                snicampass1b = ginNumberofHorAngles
                'Find values to interpolate between
                For sniAngle = 1 To ginNumberofHorAngles
                    If gsnHorAngles(sniAngle) > dbXZAngle Then
                        If sniAngle = 1 Then
                            snicampass1a = 1
                            snicampass1b = 1
                        Else
                            snicampass1a = sniAngle - 1
                            If Abs(gsnHorAngles(sniAngle - 1) - dbXZAngle) > 0.1 Then  'changed 3/6
                                snicampass1b = sniAngle
                            Else
                                snicampass1b = sniAngle - 1
                            End If
                        End If
                        Exit For
                    End If
                Next

                ' Bilinear lookup that interpolates along the vertical angle in both bracketing
                ' horizontal columns, then across the horizontal angle.
                gsbInterpolateOverloadDS(gdbCandela(snicampass1a, sniclosestverticalanglebelow), gsnVertAngles(sniclosestverticalanglebelow), gdbCandela(snicampass1a, sniclosestverticalangleabove), gsnVertAngles(sniclosestverticalangleabove), dbToLum, dbZAngle)
                gsbInterpolateOverloadDS(gdbCandela(snicampass1b, sniclosestverticalanglebelow), gsnVertAngles(sniclosestverticalanglebelow), gdbCandela(snicampass1b, sniclosestverticalangleabove), gsnVertAngles(sniclosestverticalangleabove), dbLumAJinfootcandles, dbZAngle)
                gsbInterpolateOverloadDS(dbToLum, gsnHorAngles(snicampass1a), dbLumAJinfootcandles, gsnHorAngles(snicampass1b), dbLumAvgHeight, dbXZAngle)
            End If

        End If


        ' CandelaValue returns the value after the luminaire, tilt and units factors have been
        ' applied; a supplied candela takes the units factor alone.
        dbLumAvgHeight = dbLumAvgHeight * snLuminaireFactor * snTiltFactor * gsnUnitsFactor

        CandelaValue = dbLumAvgHeight

        ' Semicylindrical form I·(1 + cos α)·cos²γ·sin γ / (π·h²). Here γ is the angle from
        ' straight down and h = d·cos γ, so cos²γ / h² is taken as 1 / d² with d the full
        ' distance, which also holds for a point level with the luminaire.
        dbptorient = dbLumAvgHeight * (1 + Cos(dbAngBetween3)) * Sin(dbAngBetween2) / (PiValue * (dbLumToSurfaceZ * dbLumToSurfaceZ))

        If NoRounding Then
            gfnCalcPtxPtSemiIllum = dbptorient
        Else
            gfnCalcPtxPtSemiIllum = gfnRoundSysResCalcPts(dbptorient)
        End If

    End Function

    ''' <summary>
    ''' True only when all eight 45-degree horizontal zones carry lumens and each is within ±10% of
    ''' their mean. Any empty zone, or an empty table, returns False.
    ''' </summary>
    Public Function gfnTypeVS() As Boolean
        'Added new type VS - Type V type 2D

        Dim sniAngle As Short
        Dim snRegionDivisorArray(8), snAverageRegionDivisor As Single
        Dim dbHiLimit, dbAverage, snDiffAverage, dbLoLimit As Single
        Dim snLuminareAvg As Single
        Dim i, j As Integer
        Dim dbSolidAngle, dbAvgCandela As Double
        Dim snSolidAngle, snPhotoValue As Single
        Dim sntNumVertAngles, sntNumHorAngles As Integer
        Dim sntVertAngles(), sntHorAngles() As Single
        Dim dbdbtcandela(,) As Double


        '''''''Type V same code as Type VS

        gsbInitPTxPt(0, 0, 0)

        Dim photoMeasurements As String = "0,360,5"
        Dim photoLevels As String = "0,90,10"

        gsbConvertPhotoFileTemp(photoMeasurements, photoLevels, 0, sntNumVertAngles, sntNumHorAngles, _
            sntVertAngles, sntHorAngles, dbdbtcandela)

        'convert to zonal lumen system
        For i = 1 To sntNumHorAngles - 1
            For j = 1 To sntNumVertAngles - 1

                ' Solid angle of the band between two vertical angles, scaled to one horizontal
                ' step. From 0 to 10 degrees it is 2π(1 − cos 10°) ≈ 0.0955 sr; with 5-degree
                ' steps to 360 that is 1/72, about 0.00133 sr.
                dbSolidAngle = Abs(2 * PiValue * (Cos(sntVertAngles(j + 1) * agiRadians) - Cos(sntVertAngles(j) * agiRadians)))
                dbSolidAngle /= (sntHorAngles(sntNumHorAngles) / (sntHorAngles(i + 1) - sntHorAngles(i)))

                ' The mean of the four corner candelas times the solid angle gives the cell's
                ' lumens, which are held in snSolidAngle.
                dbAvgCandela = (dbdbtcandela(i, j) + dbdbtcandela(i, j + 1) + dbdbtcandela(i + 1, j) + dbdbtcandela(i + 1, j + 1)) / 4

                snSolidAngle = dbSolidAngle * dbAvgCandela

                ' The zone is chosen by the cell's upper horizontal angle, so the 40–45 cell is
                ' zone 1 and the 45–50 cell is zone 2. An upper edge of 360 falls to zone 8.
                Select Case sntHorAngles(i + 1)

                    Case Is <= 45
                        'zone1
                        sniAngle = 1
                    Case Is <= 90
                        'zone2
                        sniAngle = 2
                    Case Is <= 135
                        sniAngle = 3
                    Case Is <= 180
                        sniAngle = 4
                    Case Is <= 225
                        sniAngle = 5
                    Case Is <= 270
                        sniAngle = 6
                    Case Is <= 315
                        sniAngle = 7
                    Case Else
                        sniAngle = 8
                End Select

                ' Zones run from 1 to 8; index 0 of the array is never used.
                snRegionDivisorArray(sniAngle) = snRegionDivisorArray(sniAngle) + snSolidAngle
                snPhotoValue = snPhotoValue + snSolidAngle

            Next
        Next

        'zonal lumen system complete

        '----------------------------------------------------------------------------------------------------------

        'average the noncero zone divisors
        Dim sniAngleCount As Short = 0
        For sniAngle = 1 To 8
            If snRegionDivisorArray(sniAngle) > 0 Then
                sniAngleCount = sniAngleCount + 1
            End If
        Next

        If sniAngleCount > 0 Then
            ' Empty zones add nothing to the total, so this is the mean over nonzero zones. With
            ' none, the average stays 0.
            snAverageRegionDivisor = snPhotoValue / sniAngleCount
        End If

        '****check to determine if every region has same divisor value
        snDiffAverage = snAverageRegionDivisor * 1.1 - snAverageRegionDivisor
        dbLoLimit = snAverageRegionDivisor - snDiffAverage
        dbHiLimit = snAverageRegionDivisor + snDiffAverage

        'loop through the list to determine if values are within the average limits

        gfnTypeVS = True
        For sniAngle = 1 To 8
            If snRegionDivisorArray(sniAngle) > 0 Then
                If snRegionDivisorArray(sniAngle) >= dbLoLimit And snRegionDivisorArray(sniAngle) <= dbHiLimit Then
                    'skip to the next
                Else
                    gfnTypeVS = False
                    Exit For
                End If
            Else
                ' A zone with no lumens fails the test outright.
                gfnTypeVS = False
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Lays points along row LineIndex, whose segments 1 to u run from LineX/Y/Z to LineX2/Y2/Z2.
    ''' ArrayType 1 places ArrayValue points, ArrayType 2 starts from a first point placed by
    ''' gsbCalcGridCoordsCentered, and any other type spaces points ArrayValue apart from
    ''' FirstPtOffset. Returns the point count.
    ''' </summary>
    Public Function gfnCalcPtsOnLineArray(ByRef LineX(,) As Double, ByRef LineY(,) As Double, ByRef LineZ(,) As Double, ByRef LineX2(,) As Double, ByRef LineY2(,) As Double, ByRef LineZ2(,) As Double, ByRef LineIndex As Integer, ByRef OrientType As Short, ByRef OrientVal1 As Single, ByRef OrientVal2 As Single, ByRef OrientVal3 As Single, ByRef HtType As Short, ByRef HtValue As Single, ByRef ArrayType As Short, ByRef ArrayValue As Single, ByRef FirstPtOffset As Double, ByRef PtX() As Double, ByRef PtY() As Double, ByRef PtZ() As Double, ByRef PtOrient() As Single, ByRef PtTilt() As Single) As Integer

        Dim u, i As Integer
        Dim snEndPointX, snEndPointY, snEndPointZ, snTotalLength As Double
        Dim dbSpaceBetweenPoints As Single
        Dim sntTotalPts, sntCurPt As Integer
        Dim dbPts1RelX, dbPts1RelY, dbPts1RelZ, dbLength, dbPathUnitVectorX, dbPathUnitVectorY, dbPathUnitVectorZ As Double
        Dim dbPathLength As Double
        Dim sntNumPtsOnLine As Integer
        Dim snPrevXPt, snPrevYPt, snPrevZPt As Double
        Dim snPrevXPt2, snPrevYPt2, snPrevZPt2 As Double
        Dim dbNextToPrevRelX, dbNextToPrevRelY, dbNextToPrevRelZ, dbLumToSurfaceZ As Double
        Dim dbPtWithinMtrArcX, dbPtWithinMtrArcY, dbPtWithinMtrArcZ As Double
        Dim dbLength2, dbPts2RelX, dbPts2RelY, dbPts2RelZ, dbPathUnitVector2X, dbPathUnitVector2Y, dbPathUnitVector2Z As Double
        Dim snMtrOrient, snMtrTilt, snOrient, snTilt, snOrient2, snTilt2, dbAngleTloMtrLoc As Single
        Dim dbZonalFactor2 As Single
        Dim dbCurbSetback As Double
        Dim dbSegmentOffset As Double
        Dim snLineArrayValue, snPrevValueHolder As Single
        Dim dbstartptdiff As Single
        Dim dbAvgVertAngles, dbLoopBeginningVal As Double
        Dim dbOriginalLineX(3), dbOriginalLineY(3), dbOriginalLineZ(3) As Double
        Dim sntTempCurPt As Integer
        Dim InputA As Double
        Dim InputB, InputC As Double
        Dim OutputX, OutputY As Double
        Dim bArrayFlaggedtoComplete As Boolean
        Dim sngOrientFromMtr, sngOrientFromProperties, sngTiltFromMtr As Single
        Dim dbPrevDotProduct, dbPrevDotProduct2 As Double
        Dim PrevOrient As Single
        Dim dbLineFirstChunk As Single
        Dim dbLineLastChunk As Single
        Dim iTempLoop As Integer
        Dim dbPtWithinMtrArcX2, dbPtWithinMtrArcY2, dbPtWithinMtrArcZ2 As Double

        u = UBound(LineX, 2)

        ' The row counts as a closed loop when the first start equals the last end after
        ' system-resolution rounding. That status changes the spacing, the corner orientation and
        ' the final duplicate check.
        If gfnRoundSysResOverloadD(LineX(LineIndex, 1)) = gfnRoundSysResOverloadD(LineX2(LineIndex, u)) And gfnRoundSysResOverloadD(LineY(LineIndex, 1)) = gfnRoundSysResOverloadD(LineY2(LineIndex, u)) And gfnRoundSysResOverloadD(LineZ(LineIndex, 1)) = gfnRoundSysResOverloadD(LineZ2(LineIndex, u)) Then bArrayFlaggedtoComplete = True

        'loop within line array necessary to move the start point in order that that points are spaced from the
        'length of the paths inclusive instead of to theendpoint exclusive
        If ArrayType = 1 Then
            For i = 1 To u
                snEndPointX = LineX(LineIndex, i)
                snEndPointY = LineY(LineIndex, i)
                snEndPointZ = LineZ(LineIndex, i)
                InputA = LineX2(LineIndex, i)
                InputB = LineY2(LineIndex, i)
                InputC = LineZ2(LineIndex, i)
                snTotalLength = snTotalLength + Sqrt(((snEndPointX - InputA) * (snEndPointX - InputA)) + ((snEndPointY - InputB) * (snEndPointY - InputB)) + ((snEndPointZ - InputC) * (snEndPointZ - InputC)))
            Next

            'subtract the offset amount, to make the path dist shorter in order that pts land on the start & end pts
            'original start & end point gone; recalc the original pt to start the loop next

            If bArrayFlaggedtoComplete And ArrayValue <> 1 Then
                ' On a closed loop one spacing is dropped from the total so the last point stops
                ' short of the first. A 40-long square with 4 points gives 40 − 10 = 30, spacing
                ' 30 / 3 = 10, points at 0, 10, 20 and 30. An open 30-long line with 4 points is
                ' also spaced 10, ends included.
                snTotalLength = snTotalLength - (snTotalLength / ArrayValue)
            End If
            Dim dbTotalLessFirstPtOffset As Double = snTotalLength - FirstPtOffset
            If ArrayValue = 1 Then
                dbSpaceBetweenPoints = gfnRoundSysResOverloadD(snTotalLength)
            Else
                dbSpaceBetweenPoints = gfnRoundSysResOverloadD(dbTotalLessFirstPtOffset) / (ArrayValue - 1)
            End If


        ElseIf ArrayType = 2 Then
            'to accurately calculate the lighting value, the orientation must recalc the "prev" values to prevent
            'spacial differences between the new values and the x,y,z coords converted to the mtr arc's position
            'therefore if only the orientation is being derived from thelumval point,  recalc the prev vals
            'Calling gsbCalcGrid




            'set end point to start loop

            snEndPointX = LineX(LineIndex, 1)
            snEndPointY = LineY(LineIndex, 1)
            snEndPointZ = LineZ(LineIndex, 1)
            InputA = LineX2(LineIndex, 1)
            InputB = LineY2(LineIndex, 1)
            InputC = LineZ2(LineIndex, 1)

            dbOriginalLineX(1) = snEndPointX
            dbOriginalLineY(1) = snEndPointY
            dbOriginalLineZ(1) = snEndPointZ
            dbOriginalLineX(2) = InputA
            dbOriginalLineY(2) = InputB
            dbOriginalLineZ(2) = InputC
            dbOriginalLineX(3) = InputA
            dbOriginalLineY(3) = InputB
            dbOriginalLineZ(3) = InputC

            dbSpaceBetweenPoints = ArrayValue
            dbLineFirstChunk = FirstPtOffset
            dbLineLastChunk = -1

            Call gsbCalcGridCoordsCentered(dbOriginalLineX, dbOriginalLineY, dbOriginalLineZ, dbSpaceBetweenPoints, 1, True, False, dbLineFirstChunk, dbLineLastChunk)

            ' FirstPtOffset is ByRef, so the caller receives the distance from the segment start
            ' to the shifted first point.
            FirstPtOffset = Sqrt(((dbOriginalLineX(1) - snEndPointX) * (dbOriginalLineX(1) - snEndPointX)) + ((dbOriginalLineY(1) - snEndPointY) * (dbOriginalLineY(1) - snEndPointY)) + ((dbOriginalLineZ(1) - snEndPointZ) * (dbOriginalLineZ(1) - snEndPointZ)))

        Else
            dbSpaceBetweenPoints = ArrayValue
        End If

        dbSegmentOffset = FirstPtOffset

        'loop through linearray
        For i = 1 To u
            snEndPointX = LineX(LineIndex, i)
            snEndPointY = LineY(LineIndex, i)
            snEndPointZ = LineZ(LineIndex, i)
            InputA = LineX2(LineIndex, i)
            InputB = LineY2(LineIndex, i)
            InputC = LineZ2(LineIndex, i)

            'vtocandela 1/18/02 note change for orientation calcs... orientation of start pt, not end pt
            Dim dbPerpendicular_Value1 As Single
            ' The segment length comes back in dbPerpendicular_Value1 and is used as the path
            ' length.
            gsbCalcOrientTilt(snEndPointX, snEndPointY, snEndPointZ, InputA, InputB, InputC, snOrient, snTilt, sngTiltFromMtr, dbPerpendicular_Value1, False)

            dbPathLength = dbPerpendicular_Value1

            ' Keep the segment's forward orientation here, because the corner handling below
            ' overwrites snOrient and every later point on this segment starts from this saved
            ' value.
            snLineArrayValue = snOrient

            ' Segments of zero length get no points and only carry the offset forward.
            If dbPathLength > 0 Then

                'first pt (pts1rel) or start pt on the line array array
                dbPts1RelX = InputA - snEndPointX
                dbPts1RelY = InputB - snEndPointY
                dbPts1RelZ = InputC - snEndPointZ

                dbPathUnitVectorX = dbPts1RelX / dbPathLength
                dbPathUnitVectorY = dbPts1RelY / dbPathLength
                dbPathUnitVectorZ = dbPts1RelZ / dbPathLength

                If dbSegmentOffset <> 0 Then
                    'create the shifted point by moving it away from the starting point & onto it's unit vector
                    'the amount that it is displaced from is dbsegmentoffset
                    snEndPointX = snEndPointX + (dbPathUnitVectorX * dbSegmentOffset)
                    snEndPointY = snEndPointY + (dbPathUnitVectorY * dbSegmentOffset)
                    snEndPointZ = snEndPointZ + (dbPathUnitVectorZ * dbSegmentOffset)

                End If

                '1/15/2002 code to eliminate the double pts generated by creating line arrays
                '*******************
                dbPathLength = dbPathLength - dbSegmentOffset
                ' Counts the points that fit on the rest of the segment, the first included, so 25
                ' remaining at spacing 10 gives 3.
                sntNumPtsOnLine = CInt(Int(dbPathLength / dbSpaceBetweenPoints) + 1)


                If i = u Then

                    ' For a fixed count, the last segment may add or drop one point so the total
                    ' reaches ArrayValue despite the Int rounding. Only a difference of one is
                    ' corrected.
                    If ArrayType = 1 Then
                        If sntTotalPts + sntNumPtsOnLine < ArrayValue Then
                            sntNumPtsOnLine = sntNumPtsOnLine + 1
                        ElseIf sntTotalPts + sntNumPtsOnLine > ArrayValue Then
                            sntNumPtsOnLine = sntNumPtsOnLine - 1
                        End If
                    End If

                End If

                For iTempLoop = 1 To sntNumPtsOnLine

                    sntTotalPts = sntTotalPts + 1
                    ' The output arrays grow by one slot per point, with index 0 left unused.
                    ReDim Preserve PtX(sntTotalPts)
                    ReDim Preserve PtY(sntTotalPts)
                    ReDim Preserve PtZ(sntTotalPts)
                    ReDim Preserve PtOrient(sntTotalPts)
                    ReDim Preserve PtTilt(sntTotalPts)

                    PtX(sntTotalPts) = snEndPointX + (dbPathUnitVectorX * dbSpaceBetweenPoints * (iTempLoop - 1))
                    PtY(sntTotalPts) = snEndPointY + (dbPathUnitVectorY * dbSpaceBetweenPoints * (iTempLoop - 1))

                    ' HtType 0 gives every point the absolute height HtValue; otherwise HtValue is
                    ' added to the path height at that point.
                    If HtType = 0 Then 'do not add ht offset to the z pt - height = mtg ht
                        PtZ(sntTotalPts) = HtValue
                    Else
                        PtZ(sntTotalPts) = HtValue + (snEndPointZ + (dbPathUnitVectorZ * dbSpaceBetweenPoints * (iTempLoop - 1)))
                    End If

                    ' X and Y are rounded to 7 places so the joint comparisons below and the final
                    ' duplicate check can match. Z is not rounded.
                    PtX(sntTotalPts) = gfnRoundOverloadD(PtX(sntTotalPts), 7)
                    PtY(sntTotalPts) = gfnRoundOverloadD(PtY(sntTotalPts), 7)

                    snMtrOrient = snLineArrayValue

                    '******setting mounting points gone******
                    If i = 1 Then
                        If bArrayFlaggedtoComplete Then

                            snPrevXPt = LineX(LineIndex, u)
                            snPrevYPt = LineY(LineIndex, u)
                            snPrevZPt = LineZ(LineIndex, u)

                            snPrevXPt2 = LineX2(LineIndex, u)
                            snPrevYPt2 = LineY2(LineIndex, u)
                            snPrevZPt2 = LineZ2(LineIndex, u)

                            If gfnRoundSysResOverloadD(PtX(sntTotalPts)) = gfnRoundSysResOverloadD(snEndPointX) And gfnRoundSysResOverloadD(PtY(sntTotalPts)) = gfnRoundSysResOverloadD(snEndPointY) Then
                                'determine the orientaiton and tilt of the line path
                                Dim dbPerpendicular_Value As Single
                                'vtocandela 1/18/02 note change for orientation calcs... orientation of start pt, not end pt
                                gsbCalcOrientTilt(InputA, InputB, InputC, snEndPointX, snEndPointY, snEndPointZ, snOrient, snTilt, sngTiltFromMtr, dbPerpendicular_Value1, False)

                                gsbCalcOrientTilt(snPrevXPt, snPrevYPt, snPrevZPt, snPrevXPt2, snPrevYPt2, snPrevZPt2, sngOrientFromMtr, sngOrientFromProperties, snTilt2, dbPerpendicular_Value, False)

                                ' The difference is wrapped into (0, 360], halved, then 90 is
                                ' added. snOrient 0 and other 90 give 90, 45, orient 135; equal
                                ' orientations give 360, 180, orient 270.
                                dbZonalFactor2 = sngOrientFromMtr - snOrient
                                If dbZonalFactor2 <= 0 Then
                                    dbZonalFactor2 = dbZonalFactor2 + 360

                                End If
                                '*****get the normal halfway between the shortest distance & the orientation of the mounted path*****
                                dbZonalFactor2 = dbZonalFactor2 / 2


                                snMtrOrient = snOrient + dbZonalFactor2 + 90

                            End If


                        End If

                    End If
                    ' When the last point of a closed loop sits on the end, its orientation
                    ' bisects this segment and the first one.
                    If i = u Then 'if it's the end then we have to reverse the path coords because we are leaving so need opposite degrees

                        If bArrayFlaggedtoComplete Then

                            'set current snendpointx snendpointy to original start pt inputa inputb
                            snPrevXPt = LineX(LineIndex, 1)
                            snPrevYPt = LineY(LineIndex, 1)
                            snPrevZPt = LineZ(LineIndex, 1)

                            'set current start pt to original end pt
                            snPrevXPt2 = LineX2(LineIndex, 1)
                            snPrevYPt2 = LineY2(LineIndex, 1)
                            snPrevZPt2 = LineZ2(LineIndex, 1)

                            If gfnRoundSysResOverloadD(PtX(sntTotalPts)) = gfnRoundSysResOverloadD(InputA) And gfnRoundSysResOverloadD(PtY(sntTotalPts)) = gfnRoundSysResOverloadD(InputB) Then
                                'determine the orientaiton and tilt of the line path

                                Dim dbPerpendicular_Value As Single
                                gsbCalcOrientTilt(InputA, InputB, InputC, snEndPointX, snEndPointY, snEndPointZ, snOrient, snTilt, sngTiltFromMtr, dbPerpendicular_Value1, False)

                                gsbCalcOrientTilt(snPrevXPt, snPrevYPt, snPrevZPt, snPrevXPt2, snPrevYPt2, snPrevZPt2, sngOrientFromMtr, sngOrientFromProperties, snTilt2, dbPerpendicular_Value, False)

                                dbZonalFactor2 = sngOrientFromMtr - snOrient
                                If dbZonalFactor2 <= 0 Then
                                    dbZonalFactor2 = dbZonalFactor2 + 360
                                End If
                                '*****get the normal halfway between the shortest distance & the orientation of the mounted path*****
                                dbZonalFactor2 = dbZonalFactor2 / 2

                                snMtrOrient = snOrient + dbZonalFactor2 + 90

                            End If

                        End If
                    End If

                    'end set mtg points gone
                    'set To pt for new segment, start pt for current segment
                    If i < u Then
                        snPrevXPt = LineX(LineIndex, i + 1)
                        snPrevYPt = LineY(LineIndex, i + 1)
                        snPrevZPt = LineZ(LineIndex, i + 1)

                        'set current end pt
                        snPrevXPt2 = LineX2(LineIndex, i + 1)
                        snPrevYPt2 = LineY2(LineIndex, i + 1)
                        snPrevZPt2 = LineZ2(LineIndex, i + 1)


                        If gfnRoundSysResOverloadD(PtX(sntTotalPts)) = gfnRoundSysResOverloadD(snPrevXPt) And _
                            gfnRoundSysResOverloadD(PtY(sntTotalPts)) = gfnRoundSysResOverloadD(snPrevYPt) Then
                            'determine the orientaiton and tilt of the line path

                            Dim dbPerpendicular_Value As Single
                            gsbCalcOrientTilt(InputA, InputB, InputC, snEndPointX, snEndPointY, snEndPointZ, snOrient, snTilt, sngTiltFromMtr, dbPerpendicular_Value1, False)

                            gsbCalcOrientTilt(snPrevXPt, snPrevYPt, snPrevZPt, snPrevXPt2, snPrevYPt2, snPrevZPt2, sngOrientFromMtr, sngOrientFromProperties, snTilt2, dbPerpendicular_Value, False)

                            dbZonalFactor2 = sngOrientFromMtr - snOrient
                            If dbZonalFactor2 <= 0 Then
                                dbZonalFactor2 = dbZonalFactor2 + 360

                            End If
                            '*****get the normal halfway between the shortest distance & the orientation of the mounted path*****
                            dbZonalFactor2 = dbZonalFactor2 / 2

                            'get the normal to the angle of the 2 mounted path
                            snMtrOrient = snOrient + dbZonalFactor2 + 90

                        End If

                    End If

                    ' Debug.Print is compiled only into debug builds.
                    Debug.Print("line tilt" & sngTiltFromMtr)

                    ' OrientType values not listed leave orientation and tilt at 0, the default of
                    ' newly added slots.
                    Select Case OrientType
                        Case 0 'arbitrary
                            PtOrient(sntTotalPts) = OrientVal1
                            PtTilt(sntTotalPts) = OrientVal2
                        ' OrientVal2 is the tilt, and any nonzero tilt turns the orientation by
                        ' 180. A negative tilt is made positive and corrected by the line tilt, so
                        ' −10 on a line of tilt 95 gives 10 − 5 = 5.
                        Case 1 'normal to road from malum1, malum 2 = tilt
                            PtOrient(sntTotalPts) = snMtrOrient
                            PtTilt(sntTotalPts) = OrientVal2
                            If OrientVal2 <> 0 Then ' reversed 60 of snorient to avoid negative rev tilt values
                                PtOrient(sntTotalPts) = PtOrient(sntTotalPts) - 180 'subtract 180 to reverse the vector in order to be consistent.
                                '(it won't hit the pt so reverse it)
                                If PtOrient(sntTotalPts) < 0 Then
                                    PtOrient(sntTotalPts) = PtOrient(sntTotalPts) + 360
                                End If
                            End If
                            If OrientVal2 < 0 Then
                                PtTilt(sntTotalPts) = Abs(OrientVal2) - (sngTiltFromMtr - 90)
                            Else
                                PtTilt(sntTotalPts) = OrientVal2
                            End If
                        ' Turned by 180, then turned back by another 180 for any nonzero tilt.
                        ' snMtrOrient 30 with tilt 20 stays 30, while tilt 0 gives 210. A negative
                        ' tilt adds the line-tilt offset rather than subtracting it.
                        Case 4 ' normal to mounted path, uses mounting pts
                            PtOrient(sntTotalPts) = snMtrOrient - 180
                            ' subtract 180 to reverse the vector in order to be consistent.

                            '(it won't hit the pt so reverse it)
                            If PtOrient(sntTotalPts) < 0 Then
                                PtOrient(sntTotalPts) = PtOrient(sntTotalPts) + 360
                            End If

                            PtTilt(sntTotalPts) = OrientVal2
                            If OrientVal2 <> 0 Then ' reversed 60 of snorient to avoid negative rev tilt values
                                PtOrient(sntTotalPts) = PtOrient(sntTotalPts) - 180 'subtract 180 to reverse the vector in order to be consistent.
                                '(it won't hit the pt so reverse it)
                                If PtOrient(sntTotalPts) < 0 Then
                                    PtOrient(sntTotalPts) = PtOrient(sntTotalPts) + 360
                                End If
                            End If
                            If OrientVal2 < 0 Then

                                PtTilt(sntTotalPts) = Abs(OrientVal2) + (sngTiltFromMtr - 90)

                            Else

                                PtTilt(sntTotalPts) = OrientVal2
                            End If

                        ' A quarter turn back, with a further 180 only for a positive tilt, so 30
                        ' with tilt 15 gives 300, then 120.
                        Case 2 'orient normal to mtrang + 270 - if flag, minus 180
                            PtOrient(sntTotalPts) = snMtrOrient - 90
                            ' subtract 180 to reverse the vector in order to be consistent.
                            If PtOrient(sntTotalPts) < 0 Then 'this if statement is teh only difference from 4
                                PtOrient(sntTotalPts) = PtOrient(sntTotalPts) + 360
                            End If 'but this still holds true for other data such as mounting ht offset
                            PtTilt(sntTotalPts) = OrientVal2
                            If OrientVal2 > 0 Then ' reversed 60 of snorient to avoid negative rev tilt values
                                PtOrient(sntTotalPts) = PtOrient(sntTotalPts) - 180 'subtract 180 to reverse the vector in order to be consistent.
                                '(it won't hit the pt so reverse it)
                                If PtOrient(sntTotalPts) < 0 Then
                                    PtOrient(sntTotalPts) = PtOrient(sntTotalPts) + 360
                                End If
                            End If
                        ' A quarter turn forward, wrapped below 360, with a further 180 for a
                        ' positive tilt, so 300 gives 30, and with tilt 15 gives 210.
                        Case 3 ' normal to mounted path, uses mounting pts
                            PtOrient(sntTotalPts) = snMtrOrient + 90
                            ' subtract 180 to reverse the vector in order to be consistent.
                            If PtOrient(sntTotalPts) >= 360 Then 'this if statement is teh only difference from 4
                                PtOrient(sntTotalPts) = PtOrient(sntTotalPts) - 360
                            End If 'but this still holds true for other data such as mounting ht offset
                            PtTilt(sntTotalPts) = OrientVal2
                            If OrientVal2 > 0 Then ' reversed 60 of snorient to avoid negative rev tilt values
                                PtOrient(sntTotalPts) = PtOrient(sntTotalPts) - 180 'subtract 180 to reverse the vector in order to be consistent.
                                '(it won't hit the pt so reverse it)
                                If PtOrient(sntTotalPts) < 0 Then
                                    PtOrient(sntTotalPts) = PtOrient(sntTotalPts) + 360
                                End If
                            End If
                        ' Orientation and tilt come from gsbTVangles using OrientVal1–3 and the
                        ' point's own position.
                        Case 5 'orient and tilt vals from tv
                            gsbTVangles(CDbl(OrientVal1), CDbl(OrientVal2), CDbl(OrientVal3), PtX(sntTotalPts), PtY(sntTotalPts), PtZ(sntTotalPts), dbAngleTloMtrLoc, dbstartptdiff)
                            PtOrient(sntTotalPts) = dbAngleTloMtrLoc
                            PtTilt(sntTotalPts) = dbstartptdiff
                    End Select
                Next



                ' Carry into the next segment the distance still owed before its first point. With
                ' spacing 10 and 25 remaining, points fall at 0, 10 and 20 with 5 left over, so
                ' the next segment starts 5 in. With 20 remaining the leftover is 0 and the offset
                ' is a full 10, so a shared joint gets one point, not two. With offset 7 on a
                ' 3-long segment the count is 0 and the next offset is 4.
                dbSegmentOffset = dbSpaceBetweenPoints - (dbPathLength - ((sntNumPtsOnLine - 1) * dbSpaceBetweenPoints))
            Else
                'don't calc the points on this path; don't increment the sequence tracker,
                'just continue w/ the segment offset
                dbSegmentOffset = dbSegmentOffset + dbPathLength
            End If
        Next
        ' A closed loop can end on its first point, and that last copy is dropped. The test is
        ' exact equality, with Z compared unrounded.
        If bArrayFlaggedtoComplete And sntTotalPts > 0 Then
            If PtX(1) = PtX(sntTotalPts) And PtY(1) = PtY(sntTotalPts) And PtZ(1) = PtZ(sntTotalPts) Then
                sntTotalPts = sntTotalPts - 1
                ReDim Preserve PtX(sntTotalPts)
                ReDim Preserve PtY(sntTotalPts)
                ReDim Preserve PtZ(sntTotalPts)
                ReDim Preserve PtOrient(sntTotalPts)
                ReDim Preserve PtTilt(sntTotalPts)
            End If
        End If


        ' Returns the point count; the output arrays are sized to it, with index 0 unused.
        gfnCalcPtsOnLineArray = sntTotalPts

    End Function




End Module
