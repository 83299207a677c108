' Computes photometric figures from the shared luminaire tables (gsnVertAngles, gsnHorAngles,
' gdbCandela, their counts and gsnTotalLumens), which must be loaded before any of these routines
' runs. The zonal routines step over each cell between adjacent angles, average its corner
' candelas and multiply by the cell's solid angle to get lumens, then bin the result by direction:
' up or down, street or house side, a coefficient-of-utilisation limit, ten-degree zones, or beam
' and field thresholds. The spacing-criteria and isocontour routines instead place a luminaire
' with gsbLuminaireLocation and sample CalcPointValue at grid points, so they change that shared
' placement state as a side effect.
Option Strict Off
Option Explicit On

Partial Module Module1

#Region "SpacingCriteria"

    ''' <summary>
    ''' Finds three spacing-to-height ratios by sampling illuminance around a luminaire mounted at
    ''' height 1: along x, along y, and on the diagonal of a square of four luminaires. Each search
    ''' steps outward until the sampled value reaches the single-luminaire maximum at nadir, or half
    ''' of it, so the results are in units of that mounting height. The loops have no step cap and
    ''' stop only when their test is met.
    ''' </summary>
    Public Sub gsbCalcSpcCriteria(ByRef TotalPercentDown As Single, ByRef SpcCriteriaX As Single, ByRef SpcCriteriaY As Single, ByRef SpcCriteriaDia As Single)

        Dim snPpMax3, snPtXMin, snPt As Single
        Dim snAngle, snHLA, snVLA As Single
        Dim dbA, dbB, dbC As Double
        Dim snDistance2 As Single
        Dim shTemp1, shTemp2 As Short
        Dim dbDx, dbDy, dbDz As Double
        Dim snFOVX, snFOVY As Single
        Dim bnBeamPointsYes, bnFieldPointsYes As Boolean
        Dim blPointsDz As Double

        ' Only run the searches when the downward fraction is at least 0.6, as with the
        ' TotalPercentDown from gsbCalcZonalLumens2; any lower value gives zeros.
        If TotalPercentDown >= 0.6 Then
            'Create falloff Curve
            shTemp1 = 0 : shTemp2 = 0 : snAngle = 0
            gsbInitPTxPt(shTemp1, shTemp2, snAngle)
            ' Temporarily Place Luminaire at ptx 0,0,1
            dbA = 0 : dbB = 0 : dbC = 1 : snHLA = 0 : snVLA = 0 : snDistance2 = 0 : snFOVX = 0 : snFOVY = 1
            ' Mounting the luminaire at z = 1 over the origin makes every distance below a ratio
            ' to mounting height.
            gsbLuminaireLocation(dbA, dbB, dbC, snHLA, snVLA, snDistance2, snFOVX, snFOVY)
            ' Maximum footcandles at Grid Point 0,0,0
            dbDx = 0 : dbDy = 0 : dbDz = 0 : snFOVX = 0 : snFOVY = 0 : bnBeamPointsYes = False : bnFieldPointsYes = False
            ' Value straight below the luminaire; every later test compares against this
            ' reference.
            snPpMax3 = CalcPointValue(dbDx, dbDy, dbDz, snFOVX, snFOVY, blPointsDz, bnBeamPointsYes, bnFieldPointsYes)
            dbDx = 0.01 : dbB = 0 : dbC = 1

            Do
                snFOVX = 0 : snFOVY = 0 : blPointsDz = 0 : bnFieldPointsYes = False : bnBeamPointsYes = False
                snPtXMin = CalcPointValue(dbDx, dbDy, dbDz, snFOVX, snFOVY, blPointsDz, bnFieldPointsYes, bnBeamPointsYes)
                ' The search stops at the first 0.01 step where the value is at most half the
                ' nadir value; the criterion is twice that offset, so halving first at dx = 0.37
                ' gives SpcCriteriaX = 0.74.
                If snPtXMin * 2 <= snPpMax3 Then
                    SpcCriteriaX = dbDx * 2
                    Exit Do
                End If
                dbDx = dbDx + 0.01
            Loop

            ' The y search restarts with x at zero and steps dbDy, which still holds its starting
            ' value of zero.
            dbDx = 0 : dbB = 0.01 : dbC = 1
            Do
                snFOVY = 0 : snFOVX = 0 : blPointsDz = 0 : bnBeamPointsYes = False : bnFieldPointsYes = False
                snPtXMin = CalcPointValue(dbDx, dbDy, dbDz, snFOVX, snFOVY, blPointsDz, bnFieldPointsYes, bnBeamPointsYes)
                If snPtXMin * 2 <= snPpMax3 Then
                    ' Doubling the offset where the value first drops to half gives the y ratio,
                    ' as in the x search.
                    SpcCriteriaY = dbDy * 2
                    Exit Do
                End If
                dbDy = dbDy + 0.01
            Loop

            'Create IsoIlluminance Contour
            'Isoconctour Illuminance criteria
            snPt = 0.02
            ' Four luminaires sit at the corners of a square of side snPt and the sample point is
            ' its centre. The square grows by 0.02 until their summed contribution at the centre
            ' no longer exceeds the single-luminaire nadir value.
            Do
                ' Place Contour points for Focal 1 illuminance
                snPtXMin = 0 : dbDx = snPt / 2 : dbDy = snPt / 2 : dbA = 0 : dbB = 0 : dbC = 1
                snHLA = 0 : snVLA = 0 : snDistance2 = 0 : snFOVX = 0 : snFOVY = 1
                gsbLuminaireLocation(dbA, dbB, dbC, snHLA, snVLA, snDistance2, snFOVX, snFOVY)
                snFOVX = 0 : snFOVY = 0 : blPointsDz = 0 : bnFieldPointsYes = False : bnBeamPointsYes = False
                ' Each corner is placed and sampled in turn, and the four values are added, so
                ' only one placement is active at a time.
                snPtXMin = snPtXMin + CalcPointValue(dbDx, dbDy, dbDz, snFOVX, snFOVY, blPointsDz, bnFieldPointsYes, bnBeamPointsYes)
                ' Place Contour points for Focal 2 illuminance
                dbA = snPt : dbB = 0 : dbC = 1 : snHLA = 0 : snVLA = 0 : snDistance2 = 0 : snFOVX = 0 : snFOVY = 1
                gsbLuminaireLocation(dbA, dbB, dbC, snHLA, snVLA, snDistance2, snFOVX, snFOVY)
                snFOVX = 0 : snFOVY = 0 : blPointsDz = 0 : bnFieldPointsYes = False : bnBeamPointsYes = False
                snPtXMin = snPtXMin + CalcPointValue(dbDx, dbDy, dbDz, snFOVX, snFOVY, blPointsDz, bnFieldPointsYes, bnBeamPointsYes)
                ' Place Contour points for Focal 3 illuminance
                dbA = snPt : dbB = snPt : dbC = 1 : snHLA = 0 : snVLA = 0 : snDistance2 = 0 : snFOVX = 0 : snFOVY = 1
                gsbLuminaireLocation(dbA, dbB, dbC, snHLA, snVLA, snDistance2, snFOVX, snFOVY)
                snFOVX = 0 : snFOVY = 0 : blPointsDz = 0 : bnFieldPointsYes = False : bnBeamPointsYes = False
                snPtXMin = snPtXMin + CalcPointValue(dbDx, dbDy, dbDz, snFOVX, snFOVY, blPointsDz, bnFieldPointsYes, bnBeamPointsYes)
                ' Place Contour points for Focal 4 illuminance
                dbA = 0 : dbB = snPt : dbC = 1 : snHLA = 0 : snVLA = 0 : snDistance2 = 0 : snFOVX = 0 : snFOVY = 1
                gsbLuminaireLocation(dbA, dbB, dbC, snHLA, snVLA, snDistance2, snFOVX, snFOVY)
                snFOVX = 0 : snFOVY = 0 : blPointsDz = 0 : bnFieldPointsYes = False : bnBeamPointsYes = False
                snPtXMin = snPtXMin + CalcPointValue(dbDx, dbDy, dbDz, snFOVX, snFOVY, blPointsDz, bnFieldPointsYes, bnBeamPointsYes)

                ' The first side length whose summed centre value is at most the nadir maximum
                ' becomes the diagonal criterion.
                If snPtXMin <= snPpMax3 Then
                    SpcCriteriaDia = snPt
                    Exit Do
                End If
                snPt = snPt + 0.02
            Loop
        Else
            ' Below the 0.6 threshold all three outputs are set to zero rather than left with
            ' their incoming values.
            SpcCriteriaX = 0 : SpcCriteriaY = 0 : SpcCriteriaDia = 0
        End If

    End Sub

#End Region



#Region "ZonalLumens"


    ''' <summary>
    ''' Adds upward and downward lumens into the four totals, then, for each CUIncr entry, adds the
    ''' fraction of gsnTotalLumens that falls inside that entry's angular limit into CUSS and CUHS.
    ''' All outputs are added to, not reset, so callers must pass zeroed values and arrays.
    ''' </summary>
    Public Sub gsbCalcZonalLumensRoad(ByRef CUHS() As Single, ByRef CUSS() As Single, ByRef CUIncr() As Single, ByRef TotalLumensSSDown As Single, ByRef TotalLumensSSUp As Single, ByRef TotalLumensHSDown As Single, ByRef TotalLumensHSUp As Single)

        Dim i, j, k As Integer
        Dim sngHorAngleRange As Single
        Dim sngVertAngleRange As Double
        Dim sngLuminaireCd As Double
        Dim sngLuminaireLumens As Single
        Dim shtIncr As Short
        Dim shtIntvColumn As Integer
        Dim intNumberofHorAngles As Integer
        Dim sngDivider As Single '2 for Fc 1.33 for Fa
        Dim snIESNAFlag As Boolean
        Dim snResult As Single
        Dim tempVertAngles() As Single
        Dim tempHorAngles() As Single
        Dim tempCandela(,) As Double

        'Set divider for Symetrical and asymetrical Values
        If ginNumberofHorAngles = 1 Then
            ' The divider and flag depend on the horizontal-angle layout. One horizontal angle, or
            ' 0 to 90, gives divider 2 and flag True; 0 to 180 or any other range starting at 0
            ' gives divider 1 and flag False; any other first angle gives 1.333 and flag True.
            sngDivider = 2 : snIESNAFlag = True 'default divider 2
        ElseIf gsnHorAngles(1) = 0 Then
            If gsnHorAngles(ginNumberofHorAngles) = 90 Then
                sngDivider = 2
                snIESNAFlag = True
            ElseIf gsnHorAngles(ginNumberofHorAngles) = 180 Then
                sngDivider = 1
                snIESNAFlag = False
            Else
                sngDivider = 1
                snIESNAFlag = False
            End If
        Else
            sngDivider = 1.333! : snIESNAFlag = True
        End If

        sngLuminaireLumens = gsnTotalLumens
        If ginNumberofHorAngles = 1 Then
            'Symetrical
            For k = 1 To ginNumberofVertAngles - 1
                ' The solid angle of the band between two vertical angles is 2π·|cos a − cos b|;
                ' for 0° to 10° that is about 0.0955 sr.
                sngVertAngleRange = Math.Abs((2 * PiValue * (Math.Cos(gsnVertAngles(k + 1) * agiRadians) - Math.Cos(gsnVertAngles(k) * agiRadians))))
                ' With one horizontal angle, the band's candela is the mean of its two edge
                ' values; 1000 cd gives about 95.5 lm over 0–10°, and 47.7 after the divider 2.
                sngLuminaireCd = (gdbCandela(1, k) + gdbCandela(1, k + 1)) / 2
                snResult = (sngVertAngleRange * sngLuminaireCd) / sngDivider
                ' A band counts as downward when its upper edge is at most 90°. Symmetric data
                ' adds the same lumens to both sides.
                If gsnVertAngles(k + 1) <= 90 Then
                    TotalLumensSSDown = TotalLumensSSDown + snResult
                    TotalLumensHSDown = TotalLumensHSDown + snResult
                Else
                    TotalLumensSSUp = TotalLumensSSUp + snResult
                    TotalLumensHSUp = TotalLumensHSUp + snResult
                End If
            Next k
        Else
            'Asymetrical
            For j = 1 To ginNumberofHorAngles - 1
                For k = 1 To ginNumberofVertAngles - 1
                    sngVertAngleRange = Math.Abs((2 * PiValue * (Math.Cos(gsnVertAngles(k + 1) * agiRadians) - Math.Cos(gsnVertAngles(k) * agiRadians))))
                    ' Takes this slice's share of the ring, its width over the last horizontal
                    ' angle. For angles 0 to 90 in 22.5° steps each slice gets 22.5/90, a quarter.
                    sngVertAngleRange = sngVertAngleRange / (gsnHorAngles(ginNumberofHorAngles) / (gsnHorAngles(j + 1) - gsnHorAngles(j)))
                    ' Mean of the cell's four corner candelas, horizontal slice by vertical band.
                    sngLuminaireCd = (gdbCandela(j, k) + gdbCandela(j, k + 1) + gdbCandela(j + 1, k) + gdbCandela(j + 1, k + 1)) / 4
                    snResult = (sngVertAngleRange * sngLuminaireCd) / sngDivider
                    ' With the flag set, every cell feeds both sides' totals; otherwise each slice
                    ' goes to one side by its horizontal edges.
                    If snIESNAFlag Then
                        If gsnVertAngles(k + 1) <= 90 Then
                            TotalLumensSSDown = TotalLumensSSDown + snResult
                            TotalLumensHSDown = TotalLumensHSDown + snResult
                        Else
                            TotalLumensSSUp = TotalLumensSSUp + snResult
                            TotalLumensHSUp = TotalLumensHSUp + snResult
                        End If
                    Else
                        ' Slices ending at or below 90° or starting at or above 270° go to the SS
                        ' totals; all others go to the HS totals.
                        If gsnHorAngles(j + 1) <= 90 Or gsnHorAngles(j) >= 270 Then
                            If gsnVertAngles(k + 1) <= 90 Then
                                TotalLumensSSDown = TotalLumensSSDown + snResult
                            Else
                                TotalLumensSSUp = TotalLumensSSUp + snResult
                            End If
                        Else
                            If gsnVertAngles(k + 1) <= 90 Then
                                TotalLumensHSDown = TotalLumensHSDown + snResult
                            Else
                                TotalLumensHSUp = TotalLumensHSUp + snResult
                            End If
                        End If
                    End If
                Next k
            Next j
        End If

        ' The second pass uses a regridded table. One horizontal angle, or data ending at 90, is
        ' converted to 5° steps over 0–180 with divider 1, so the sides split. Data starting at 90
        ' is converted over 0–360 with divider 2, and every cell counts for both sides.
        If ginNumberofHorAngles = 1 Or gsnHorAngles(ginNumberofHorAngles) = 90 Then
            sngDivider = 1 : snIESNAFlag = False
            gsbConvertPhotoFileTemp("0,180,5", "0,180,5", 0, shtIntvColumn, intNumberofHorAngles, tempVertAngles, tempHorAngles, tempCandela)
        ElseIf gsnHorAngles(1) = 90 Then
            sngDivider = 2 : snIESNAFlag = True
            gsbConvertPhotoFileTemp("0,360,5", "0,180,5", 0, shtIntvColumn, intNumberofHorAngles, tempVertAngles, tempHorAngles, tempCandela)
        Else
            ' Otherwise the shared table is copied as it stands, and the divider and flag from the
            ' first pass still apply.
            shtIntvColumn = ginNumberofVertAngles
            intNumberofHorAngles = ginNumberofHorAngles
            ReDim tempVertAngles(shtIntvColumn)
            ReDim tempHorAngles(intNumberofHorAngles)
            ReDim tempCandela(intNumberofHorAngles, shtIntvColumn)

            For j = 1 To intNumberofHorAngles
                tempHorAngles(j) = gsnHorAngles(j)
                For i = 1 To shtIntvColumn
                    tempVertAngles(i) = gsnVertAngles(i)
                    tempCandela(j, i) = gdbCandela(j, i)
                Next i
            Next j
        End If

        sngLuminaireLumens = gsnTotalLumens

        ' Each CUIncr entry from index 1 up is handled on its own, and its fractions are added
        ' into CUHS and CUSS at the same index; index 0 is not visited.
        For shtIncr = 1 To UBound(CUIncr)
            'Calculates Zonal Lumens
            For j = 1 To intNumberofHorAngles - 1
                For i = 1 To shtIntvColumn - 1
                    sngVertAngleRange = Math.Abs((2 * PiValue * (Math.Cos(tempVertAngles(i + 1) * agiRadians) - Math.Cos(tempVertAngles(i) * agiRadians))))
                    sngVertAngleRange = sngVertAngleRange / (tempHorAngles(intNumberofHorAngles) / (tempHorAngles(j + 1) - tempHorAngles(j)))
                    sngLuminaireCd = (tempCandela(j, i) + tempCandela(j, i + 1) + tempCandela(j + 1, i) + tempCandela(j + 1, i + 1)) / 4
                    snResult = (sngVertAngleRange * sngLuminaireCd) / sngDivider

                    'Calculates Maximum Allowable footcandles for the Specified Grid point 
                    sngHorAngleRange = Math.Abs(System.Math.Atan(CUIncr(shtIncr) / Math.Cos(((tempHorAngles(j) * agiRadians) + (tempHorAngles(j + 1) * agiRadians)) / 2)) * agiDegrees)

                    ' The limit just computed is atan(CUIncr / cos(mid horizontal angle)) in
                    ' degrees. With CUIncr = 1 at mid angle 0 it is 45°, and at 60° it is about
                    ' 63.4°. Math.Abs folds slices past 90°, where the cosine is negative, back to
                    ' a positive limit.
                    If snIESNAFlag Then
                        ' A cell counts when its mid vertical angle is within the limit; for a 45°
                        ' limit, a 40°–45° band counts and a 45°–50° band does not.
                        If ((tempVertAngles(i) + tempVertAngles(i + 1)) / 2) <= sngHorAngleRange Then
                            ' Contributions are stored as fractions of gsnTotalLumens, not as
                            ' lumens.
                            CUHS(shtIncr) = CUHS(shtIncr) + (snResult / sngLuminaireLumens)
                            CUSS(shtIncr) = CUSS(shtIncr) + (snResult / sngLuminaireLumens)
                        End If
                    Else
                        ' The same horizontal side rule as the first pass picks CUSS or CUHS.
                        If tempHorAngles(j + 1) <= 90 Or tempHorAngles(j) >= 270 Then
                            If ((tempVertAngles(i) + tempVertAngles(i + 1)) / 2) <= sngHorAngleRange Then
                                CUSS(shtIncr) = CUSS(shtIncr) + (snResult / sngLuminaireLumens)
                            End If
                        Else
                            If ((tempVertAngles(i) + tempVertAngles(i + 1)) / 2) <= sngHorAngleRange Then
                                CUHS(shtIncr) = CUHS(shtIncr) + (snResult / sngLuminaireLumens)
                            End If
                        End If
                    End If
                Next i
            Next j
        Next shtIncr

    End Sub


    ''' <summary>
    ''' Sums lumens into nine downward and nine upward ten-degree zones, derives up and down
    ''' fractions, a CIE distribution type from the downward share, and a direct ratio weighted by
    ''' RCR. LumensZone is reallocated here; TotalLumens and the percentages are overwritten.
    ''' </summary>
    Public Sub gsbCalcZonalLumens2(ByRef RCR As Single, ByRef PercentUp As Single, ByRef PercentDown As Single, ByRef TotalPercentDown As Single, ByRef DirectRatio As Double, ByRef LumensZone() As Single, ByRef CIEType As String, ByRef TotalLumens As Single)

        'Calculates Lumens in each Solid angles Zone
        'Calculates CIE type based on luminaire Rough Catigorization
        'Calculates Direct Ratio based on the Room Cavity Ratio

        Dim i, j, k As Integer
        Dim sngVertAngleRange As Double, sngDirectLight As Single
        Dim sWZone As Short
        Dim cZone(0 To 9) As Single
        Dim dbI, dbP As Double
        Dim sngDivider, sngLumensUp, sngLumensDown As Single
        Dim sngLumensWorkPlane() As Single
        Dim snTotalLumens As Single
        Dim PercentUpTemp, PercentDownTemp As Single
        Dim RCRZone(0 To 9) As Single
        Dim snTotalLumensWorkplane As Single

        'Set divider for Symetrical and asymetrical Values
        If ginNumberofHorAngles = 1 Then
            sngDivider = 1
        ElseIf gsnHorAngles(1) = 0 Then
            If gsnHorAngles(ginNumberofHorAngles) = 90 Then
                sngDivider = 1
            ElseIf gsnHorAngles(ginNumberofHorAngles) = 180 Then
                sngDivider = 1
            Else
                sngDivider = 1
            End If
        Else
            ' Every layout starting at horizontal angle 0 uses 1. Any other start divides by
            ' 0.6667, which scales each cell up by about 1.5.
            sngDivider = 0.6667!
        End If

        'Assign Values to zones using RCR (Wall exponent)
        RCRZone(1) = 0 : cZone(1) = 0
        ' Paired with cZone, these give each downward zone's weight exp(−RCRZone·RCR^cZone). Zone
        ' 1's coefficient is zero, so its weight is always 1. Index 0 is not used.
        RCRZone(2) = 0.041 : cZone(2) = 0.98
        RCRZone(3) = 0.07 : cZone(3) = 1.05
        RCRZone(4) = 0.1 : cZone(4) = 1.12
        RCRZone(5) = 0.136 : cZone(5) = 1.16
        RCRZone(6) = 0.19 : cZone(6) = 1.25
        RCRZone(7) = 0.315 : cZone(7) = 1.25
        RCRZone(8) = 0.64 : cZone(8) = 1.25
        RCRZone(9) = 2.1 : cZone(9) = 0.8

        ' Reallocating clears the zone arrays on each call; indices 1–9 are downward zones, 10–18
        ' upward, and 0 stays empty.
        ReDim LumensZone(0 To 18)
        ReDim sngLumensWorkPlane(0 To 9)
        snTotalLumens = gsnTotalLumens
        sngLumensUp = 0 : sngLumensDown = 0

        If ginNumberofHorAngles = 1 Then
            'Symetrical
            For i = 1 To ginNumberofVertAngles - 1
                sngVertAngleRange = Math.Abs((2 * PiValue * (Math.Cos(gsnVertAngles(i + 1) * agiRadians) - Math.Cos(gsnVertAngles(i) * agiRadians))))
                sngDirectLight = (sngVertAngleRange * ((gdbCandela(1, i) + gdbCandela(1, i + 1)) / 2)) / sngDivider
                If gsnVertAngles(i + 1) <= 90 Then
                    sngLumensDown = sngLumensDown + sngDirectLight
                    ' The zone comes from the band's upper edge in ten-degree steps, so a 20°–25°
                    ' band lands in zone 3 and a 25°–30° band too.
                    dbI = gsnVertAngles(i + 1)
                    If dbI <= 10 Then
                        sWZone = 1
                    ElseIf dbI <= 20 Then
                        sWZone = 2
                    ElseIf dbI <= 30 Then
                        sWZone = 3
                    ElseIf dbI <= 40 Then
                        sWZone = 4
                    ElseIf dbI <= 50 Then
                        sWZone = 5
                    ElseIf dbI <= 60 Then
                        sWZone = 6
                    ElseIf dbI <= 70 Then
                        sWZone = 7
                    ElseIf dbI <= 80 Then
                        sWZone = 8
                    ElseIf dbI <= 90 Then
                        sWZone = 9
                    End If
                    LumensZone(sWZone) = LumensZone(sWZone) + sngDirectLight
                    ' Only downward zones feed the work-plane array used for the direct ratio.
                    sngLumensWorkPlane(sWZone) = sngLumensWorkPlane(sWZone) + sngDirectLight
                Else
                    sngLumensUp = sngLumensUp + sngDirectLight
                    ' Upward bands bin the same way from 90°: an upper edge up to 100° is zone 10,
                    ' and anything past 170° falls into zone 18.
                    dbI = gsnVertAngles(i + 1)
                    If dbI <= 100 Then
                        sWZone = 10
                    ElseIf dbI <= 110 Then
                        sWZone = 11
                    ElseIf dbI <= 120 Then
                        sWZone = 12
                    ElseIf dbI <= 130 Then
                        sWZone = 13
                    ElseIf dbI <= 140 Then
                        sWZone = 14
                    ElseIf dbI <= 150 Then
                        sWZone = 15
                    ElseIf dbI <= 160 Then
                        sWZone = 16
                    ElseIf dbI <= 170 Then
                        sWZone = 17
                    Else
                        sWZone = 18
                    End If
                    LumensZone(sWZone) = LumensZone(sWZone) + sngDirectLight
                End If
            Next i

        Else
            'Asymetrical
            For j = 1 To ginNumberofHorAngles - 1
                For i = 1 To ginNumberofVertAngles - 1
                    sngVertAngleRange = Math.Abs((2 * PiValue * (Math.Cos(gsnVertAngles(i + 1) * agiRadians) - Math.Cos(gsnVertAngles(i) * agiRadians))))
                    ' As in the road routine, each cell gets its horizontal slice's share of the
                    ' ring before the four-corner mean is applied.
                    sngVertAngleRange = sngVertAngleRange / (gsnHorAngles(ginNumberofHorAngles) / (gsnHorAngles(j + 1) - gsnHorAngles(j)))
                    dbP = (gdbCandela(j, i) + gdbCandela(j, i + 1) + gdbCandela(j + 1, i) + gdbCandela(j + 1, i + 1)) / 4
                    sngDirectLight = (sngVertAngleRange * dbP) / sngDivider
                    If gsnVertAngles(i + 1) <= 90 Then
                        sngLumensDown = sngLumensDown + sngDirectLight
                        dbI = gsnVertAngles(i + 1)
                        If dbI <= 10 Then
                            sWZone = 1
                        ElseIf dbI <= 20 Then
                            sWZone = 2
                        ElseIf dbI <= 30 Then
                            sWZone = 3
                        ElseIf dbI <= 40 Then
                            sWZone = 4
                        ElseIf dbI <= 50 Then
                            sWZone = 5
                        ElseIf dbI <= 60 Then
                            sWZone = 6
                        ElseIf dbI <= 70 Then
                            sWZone = 7
                        ElseIf dbI <= 80 Then
                            sWZone = 8
                        ElseIf dbI <= 90 Then
                            sWZone = 9
                        End If
                        LumensZone(sWZone) = LumensZone(sWZone) + sngDirectLight
                        sngLumensWorkPlane(sWZone) = sngLumensWorkPlane(sWZone) + sngDirectLight
                    Else
                        sngLumensUp = sngLumensUp + sngDirectLight
                        dbI = gsnVertAngles(i + 1)
                        If dbI <= 100 Then
                            sWZone = 10
                        ElseIf dbI <= 110 Then
                            sWZone = 11
                        ElseIf dbI <= 120 Then
                            sWZone = 12
                        ElseIf dbI <= 130 Then
                            sWZone = 13
                        ElseIf dbI <= 140 Then
                            sWZone = 14
                        ElseIf dbI <= 150 Then
                            sWZone = 15
                        ElseIf dbI <= 160 Then
                            sWZone = 16
                        ElseIf dbI <= 170 Then
                            sWZone = 17
                        Else
                            sWZone = 18
                        End If
                        LumensZone(sWZone) = LumensZone(sWZone) + sngDirectLight
                    End If
                Next i
            Next j
        End If

        ' The computed total is returned in place of the rated gsnTotalLumens.
        snTotalLumensWorkplane = sngLumensUp + sngLumensDown
        TotalLumens = snTotalLumensWorkplane
        snTotalLumens = gsnTotalLumens
        ' PercentUp and PercentDown are relative to the rated lumens. The two temporary values and
        ' TotalPercentDown are relative to the computed total. A zero total gives infinite or NaN
        ' fractions under Single division rather than an error.
        PercentUp = sngLumensUp / snTotalLumens
        PercentDown = sngLumensDown / snTotalLumens
        PercentUpTemp = sngLumensUp / snTotalLumensWorkplane
        PercentDownTemp = sngLumensDown / snTotalLumensWorkplane

        TotalPercentDown = sngLumensDown / snTotalLumensWorkplane

        'Calculates relative Direct Ratio from the zone lumens and the RCR
        DirectRatio = 0
        dbI = 0
        For k = 1 To 9
            ' Each zone's lumens are weighted by exp(−(RCRZone·RCR^cZone)), since ^ binds tighter
            ' than *. For RCR = 2, zone 2 gives 2^0.98 ≈ 1.973, ×0.041 ≈ 0.081, weight ≈ 0.922.
            dbP = Math.Exp(-(RCRZone(k) * RCR ^ cZone(k)))
            dbI = dbI + (dbP * (sngLumensWorkPlane(k)))
        Next k
        ' The weighted sum is divided by the downward lumens, and DirectRatio stays 0 when there
        ' are none.
        If sngLumensDown > 0 Then
            DirectRatio = (1 / sngLumensDown) * dbI
        End If

        ' Thresholds run from the top down on the computed downward share; 0.75, for example, is
        ' semi-direct.
        If PercentDownTemp >= 0.9 Then
            CIEType = agiCIETypeDirect
        ElseIf PercentDownTemp >= 0.6 Then
            CIEType = agiCIETypeSemiDirect
        ElseIf PercentDownTemp >= 0.4 Then
            CIEType = agiCIETypeGeneralDiffuse
        ElseIf PercentDownTemp >= 0.1 Then
            CIEType = agiCIETypeSemiIndirect
        Else
            CIEType = agiCIETypeIndirect
        End If
    End Sub


    ''' <summary>
    ''' Integrates the candela grid into per-cell lumens, plus beam and field lumens that keep only
    ''' cells at or above 50% and 10% of gdbLumMaxCd. It returns the cells from the axial horizontal
    ''' column onward in TotalLumensArray, with field flags, and the sums scaled by a symmetry
    ''' factor. BeamLumens, FieldLumens and TotalLumens are added to, so callers must start them at
    ''' zero.
    ''' </summary>
    Public Sub gsbCalcZonalLumensFlood(ByRef BeamLumens As Single, ByRef FieldLumens As Single, ByRef TotalLumens As Single, ByRef TotalLumensArray(,) As Single, ByRef TotalLumensArrayField(,) As Boolean, ByRef AxialHorAngleNo As Short, ByRef AxialVertAngleNo As Short)

        Dim j, k As Integer
        Dim sngHorAngleRange As Double
        Dim sngVertAngleRange As Double
        Dim sngLuminaireCd As Double
        Dim sngLuminaireLumens As Single
        Dim cTemp As Double
        Dim dbFactor As Single
        Dim TotalLumensFor(,) As Single, BeamLumensFor(,) As Single, FieldLumensFor(,) As Single
        Dim CandelaTemp(,) As Single

        ' The factor is 4 when vertical angles start at 0 and 2 otherwise; it multiplies the three
        ' final sums.
        If gsnVertAngles(1) = 0 Then
            dbFactor = 4
        Else
            dbFactor = 2
        End If

        Dim shtK As Short, shtCol, shtRow As Short
        Dim snAxialHorAngleNo, snAxialVertAngleNo As Short

        'Find the axial horizontal and vertical angle numbers
        For j = 1 To ginNumberofHorAngles
            ' The axial column and row are the first angles equal to exactly 0. If none exists the
            ' index stays 0, and both are also returned to the caller.
            If gsnHorAngles(j) = 0 Then
                snAxialHorAngleNo = CShort(j)
                Exit For
            End If
        Next
        AxialHorAngleNo = snAxialHorAngleNo

        For k = 1 To ginNumberofVertAngles
            If gsnVertAngles(k) = 0 Then
                snAxialVertAngleNo = CShort(k)
                Exit For
            End If
        Next
        AxialVertAngleNo = snAxialVertAngleNo

        sngLuminaireLumens = gsnTotalLumens

        'Calculate Zonal Lumens
        ReDim TotalLumensFor(ginNumberofHorAngles, ginNumberofVertAngles)
        ReDim BeamLumensFor(ginNumberofHorAngles, ginNumberofVertAngles)
        ReDim FieldLumensFor(ginNumberofHorAngles, ginNumberofVertAngles)
        ReDim CandelaTemp(ginNumberofHorAngles, ginNumberofVertAngles)

        For j = 1 To ginNumberofHorAngles - 1
            ' The cell's solid angle is π/180·Δvertical·(sin h2 − sin h1). For h from 0° to 10°
            ' and v from 0° to 10°: (0.17365/180)·π·10 ≈ 0.0303 sr.
            sngHorAngleRange = ((Math.Sin(gsnHorAngles(j + 1) * agiRadians) - Math.Sin(gsnHorAngles(j) * agiRadians)) / 180)
            For k = 1 To ginNumberofVertAngles - 1
                sngVertAngleRange = PiValue * sngHorAngleRange * (gsnVertAngles(k + 1) - gsnVertAngles(k))
                sngLuminaireCd = (gdbCandela(j, k) + gdbCandela(j, k + 1) + gdbCandela(j + 1, k) + gdbCandela(j + 1, k + 1)) / 4
                CandelaTemp(j, k) = sngLuminaireCd
                TotalLumensFor(j, k) = sngVertAngleRange * sngLuminaireCd
                ' Cells whose mean candela is below half the maximum contribute nothing to beam
                ' lumens.
                If sngLuminaireCd < (gdbLumMaxCd * 0.5) Then
                    cTemp = 0
                Else
                    cTemp = sngLuminaireCd
                End If
                BeamLumensFor(j, k) = sngVertAngleRange * cTemp
                ' The field cutoff is 10% of the maximum candela, applied the same way.
                If sngLuminaireCd < (gdbLumMaxCd * 0.1) Then
                    cTemp = 0
                Else
                    cTemp = sngLuminaireCd
                End If
                FieldLumensFor(j, k) = sngVertAngleRange * cTemp
            Next k
        Next j

        Dim shtLastRowNum As Short
        shtLastRowNum = ginNumberofHorAngles

        ' For data spanning from −90 with the axial column exactly centred, each column from the
        ' axial one up is averaged with a column below it. With axial index 4 the pairs start 4
        ' with 3, 5 with 2, 6 with 1. CandelaTemp is left unaveraged.
        If gsnHorAngles(1) = -90 Then
            If snAxialHorAngleNo - 1 = ginNumberofHorAngles - snAxialHorAngleNo Then
                shtK = snAxialHorAngleNo
                For j = snAxialHorAngleNo To ginNumberofHorAngles
                    shtK = CShort(shtK - 1)
                    For k = 1 To ginNumberofVertAngles
                        TotalLumensFor(j, k) = (TotalLumensFor(j, k) + TotalLumensFor(shtK, k)) / 2
                        BeamLumensFor(j, k) = (BeamLumensFor(j, k) + BeamLumensFor(shtK, k)) / 2
                        FieldLumensFor(j, k) = (FieldLumensFor(j, k) + FieldLumensFor(shtK, k)) / 2
                    Next
                Next
            End If
        End If

        ' Output arrays are rebuilt on each call; column 1 holds the axial horizontal angle, and
        ' rows follow the vertical angles.
        ReDim TotalLumensArray(shtLastRowNum, ginNumberofVertAngles)
        ReDim TotalLumensArrayField(shtLastRowNum, ginNumberofVertAngles)

        shtCol = 1
        For j = snAxialHorAngleNo To ginNumberofHorAngles
            shtRow = 1
            For k = 1 To ginNumberofVertAngles
                ' The field flag tests the raw cell candela, strictly above 10%, not the averaged
                ' lumens. Flags are only set True, relying on the fresh ReDim for False.
                If CandelaTemp(j, k) > (gdbLumMaxCd * 0.1) Then
                    TotalLumensArrayField(shtCol, shtRow) = True
                End If
                TotalLumensArray(shtCol, shtRow) = TotalLumensFor(j, k)
                shtRow = CShort(shtRow + 1)
            Next
            shtCol = CShort(shtCol + 1)
        Next

        ' Only columns from the axial angle onward are summed, and the symmetry factor then scales
        ' them up.
        For j = snAxialHorAngleNo To ginNumberofHorAngles
            For k = 1 To ginNumberofVertAngles
                TotalLumens = TotalLumens + TotalLumensFor(j, k)
                BeamLumens = BeamLumens + BeamLumensFor(j, k)
                FieldLumens = FieldLumens + FieldLumensFor(j, k)
            Next
        Next

        TotalLumens = TotalLumens * dbFactor
        BeamLumens = BeamLumens * dbFactor
        FieldLumens = FieldLumens * dbFactor

    End Sub

#End Region

#Region "IsoconctourTypr B"
    ''' <summary>
    ''' Builds a grid of sample points on a plane at unit distance from a luminaire at (0,0,1) and
    ''' returns the CalcPointValue result for each in IllVal(column, row). Angle lists come from
    ''' begin,end,step triplets expanded by gsbBreakup.
    ''' </summary>
    Public Sub gsbIsoContourTypeB(ByRef IllVal(,) As Single)
        Dim i, j, k As Integer
        Dim sngTemp As Single
        Dim shtRows As Integer
        Dim snTempArray1() As Single
        Dim shtIntvRow As Short
        Dim sngTempArrayVPB(), sngTempArrayVPE(), sngTempArrayVPI() As Single
        Dim shtRowsHead As Integer
        Dim sngHorizontalAngle() As Double, sngMinHorAngle As Single
        Dim sngVerticalAngle() As Double, sngMaxVertAngle As Single
        Dim LightMaxJ, LightMinJ, LightIncrementJ As Single
        Dim LightMaxI, LightMinI, LightIncrementI As Single
        Dim shtColumn, shtCoulumnHead As Integer
        Dim sngGridPoints(), sngHAnglesPoints() As Single
        Dim intNumberofVert, intNumberofCol As Integer
        Dim sngHA, sngVA As Single, dbXValue, dbYValue, dbZValue As Double
        Dim intNumberofPoints As Integer
        Dim rx(), rz() As Double
        Dim snPpl As Double

        'Put Grid Points in the sngGridPoints Array
        Call gsbBreakup("0,90,2.5", snTempArray1, shtIntvRow)

        'Grid Points Information
        shtRows = CInt(shtIntvRow / 3)
        ' gsbBreakup yields a flat list read three values at a time as begin, end and step, so the
        ' triplet count is the list length over 3.
        ReDim sngTempArrayVPB(shtRows), sngTempArrayVPE(shtRows), sngTempArrayVPI(shtRows)
        shtCoulumnHead = 0
        For i = 1 To shtIntvRow Step 3
            shtCoulumnHead = shtCoulumnHead + 1
            sngTempArrayVPB(shtCoulumnHead) = snTempArray1(i)
            sngTempArrayVPE(shtCoulumnHead) = snTempArray1(i + 1)
            sngTempArrayVPI(shtCoulumnHead) = snTempArray1(i + 2)
            ' Each triplet adds (end − begin)/step + 1 points; "0,90,2.5" gives 90/2.5 + 1 = 37
            ' rows.
            intNumberofVert = CInt(intNumberofVert + (((sngTempArrayVPE(shtCoulumnHead) - sngTempArrayVPB(shtCoulumnHead)) / sngTempArrayVPI(shtCoulumnHead)) + 1))
        Next i

        ReDim sngGridPoints(intNumberofVert)
        shtColumn = 0
        For i = 1 To shtRows
            LightMaxI = sngTempArrayVPB(i)
            LightMinI = sngTempArrayVPE(i)
            LightIncrementI = sngTempArrayVPI(i)

            ' A For loop with a Single step can lose the final value to rounding if the range is
            ' not an exact multiple of the step.
            For sngTemp = LightMaxI To LightMinI Step LightIncrementI
                shtColumn = shtColumn + 1
                sngGridPoints(shtColumn) = sngTemp
            Next
        Next

        'Put Horizontal Angle heading in the sngHAnglesPoints Array
        Call gsbBreakup(agiConvertCBFull, snTempArray1, shtIntvRow)

        'HorAngles Grid Points Calculations
        shtRowsHead = CInt(shtIntvRow / 3)
        ' The same triplet expansion applied to the agiConvertCBFull list gives the column
        ' headings.
        ReDim sngTempArrayVPB(shtRowsHead), sngTempArrayVPE(shtRowsHead), sngTempArrayVPI(shtRowsHead)
        shtCoulumnHead = 0
        For i = 1 To shtIntvRow Step 3
            shtCoulumnHead = shtCoulumnHead + 1
            sngTempArrayVPB(shtCoulumnHead) = snTempArray1(i)
            sngTempArrayVPE(shtCoulumnHead) = snTempArray1(i + 1)
            sngTempArrayVPI(shtCoulumnHead) = snTempArray1(i + 2)
            intNumberofCol = CInt(intNumberofCol + (((sngTempArrayVPE(shtCoulumnHead) - sngTempArrayVPB(shtCoulumnHead)) / sngTempArrayVPI(shtCoulumnHead)) + 1))
        Next i

        ReDim sngHAnglesPoints(intNumberofCol)
        shtColumn = 0
        For i = 1 To shtRowsHead
            LightMaxJ = sngTempArrayVPB(i)
            LightMinJ = sngTempArrayVPE(i)
            LightIncrementJ = sngTempArrayVPI(i)

            For sngTemp = LightMaxJ To LightMinJ Step LightIncrementJ
                shtColumn = shtColumn + 1
                sngHAnglesPoints(shtColumn) = sngTemp
            Next
        Next

        Debug.Print("***" & intNumberofCol & intNumberofVert)

        ' Points run column by column, every row within a column, and the later fill of IllVal
        ' relies on that order.
        intNumberofPoints = intNumberofCol * intNumberofVert
        ReDim sngHorizontalAngle(intNumberofPoints), sngVerticalAngle(intNumberofPoints)
        ReDim rz(intNumberofPoints), rx(intNumberofPoints)
        shtColumn = 1
        For j = 1 To intNumberofCol
            For i = 1 To intNumberofVert
                sngMinHorAngle = sngGridPoints(i)
                sngMaxVertAngle = sngHAnglesPoints(j)
                ' ±90° is pulled to ±89.99° so the tangent below stays finite.
                If sngMaxVertAngle = 90 Then
                    sngMaxVertAngle = 89.99!
                ElseIf sngMaxVertAngle = -90 Then
                    sngMaxVertAngle = -89.99!
                End If
                If sngMinHorAngle = 90 Then
                    sngMinHorAngle = 89.99!
                ElseIf sngMinHorAngle = -90 Then
                    sngMinHorAngle = -89.99!
                End If

                sngMaxVertAngle = CSng(sngMaxVertAngle * agiRadians)
                sngMinHorAngle = CSng(sngMinHorAngle * agiRadians)

                ' The column heading gives x = tan(angle), and the row angle gives y =
                ' −tan(row)/cos(column), so points lie on the z = 0 plane one unit below the
                ' luminaire.
                sngHorizontalAngle(shtColumn) = Math.Tan(CDbl(sngMaxVertAngle))
                sngVerticalAngle(shtColumn) = -Math.Tan(CDbl(sngMinHorAngle)) / Math.Cos(CDbl(sngMaxVertAngle))
                rz(shtColumn) = 0
                shtColumn = shtColumn + 1
            Next i
        Next j
        'End of Grid Point calculations

        gsnLuminaireFactor = 1
        ' These shared factors are set to 1 before sampling and are not restored afterwards, so
        ' later calculations see them as 1.
        gsnTiltFactor = 1
        gsnUnitsFactor = 1

        'Place Luminaire at 0,0,1
        gsbLuminaireLocation(0, 0, 1, 0, 0, 0, 0, 1)

        For j = 1 To intNumberofPoints
            dbXValue = sngHorizontalAngle(j)
            dbYValue = sngVerticalAngle(j)
            dbZValue = rz(j)
            If dbZValue = 0 Then
                sngHA = 0
                sngVA = 0
            Else
                sngHA = 0
                sngVA = 180
            End If
            'Calculate the illuminance at the grid point
            snPpl = 0
            ' The return value is discarded; the point's value is read from snPpl, which must be
            ' cleared beforehand.
            Call CalcPointValue(dbXValue, dbYValue, dbZValue, sngHA, sngVA, snPpl, False, False)
            rx(j) = rx(j) + snPpl
        Next

        ' The flat results are unpacked in the order they were generated, so IllVal(column, row)
        ' matches the heading and grid row used for that point.
        ReDim IllVal(intNumberofCol, intNumberofVert)
        j = 1
        For i = 1 To intNumberofCol
            For k = 1 To intNumberofVert
                IllVal(i, k) = CSng(rx(j))
                j = j + 1
            Next k
        Next i

    End Sub
#End Region

End Module
