' Evaluates a photometric grid held in module-wide arrays (gsnHorAngles, gsnVertAngles, gdbCandela
' and their counts) for classification and plotting. gfnIESClass steps across an orientation range
' in tenths and reports whether candela at the cutoff vertical angle reaches a threshold,
' interpolating between planes and vertical angles through gsbInterpolateOverloadDS.
' gsbCalcLCSZones regrids the data when needed so band edges at 30, 60, 80, 90 and 100 degrees
' exist, then integrates candela over solid angle into ten zone totals, temporarily rescaling the
' shared grid for a changed lamp rating. gsbAddLCSLines turns one zone value into plot segments
' for a polar wedge, and gsbSplitFilename breaks a path into folder, stem and extension.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Module Module1

    '=======================================================================================
    Public Function gfnIESClass _
    (ByRef LongL As Single, ByRef LongH As Single, ByRef DistCutoff As Single, _
    ByRef HalfMaxCd As Double, ByRef AsyChk As Boolean) As Boolean
        '=======================================================================================
        '
        '   Returns True when, for an orientation between the two longitudinal limits, the
        '   candela at the cutoff distance reaches half the maximum candela.
        '   Used for IES class determination.
        '
        '===================================================================================
        Dim CdOnAvenueLOfOrien As Single, CdOnAvenueHOfOrien As Single
        Dim RadVal As Single
        Dim I As Integer, Ivert As Integer
        Dim vertLowBoundAngle As Single, vertHighBoundAngle As Single
        Dim vertLowBoundCd As Double, vertHighBoundCd As Double, AngleToInterpolate As Single
        Dim VertCds() As Double, CdByInterpolotion As Double
        Dim TempVal As Single
        Dim HoldIvert As Boolean

        ' HoldIvert carries a hit out of the vertical-angle loop so the plane loop can stop too;
        ' the function result stays at its default False unless a hit sets it.
        HoldIvert = False
        '
        'Convert longitudinal angle to polar angle.
        CdOnAvenueLOfOrien = CSng((System.Math.Atan(LongL / DistCutoff)) * agiDegrees)
        If CdOnAvenueLOfOrien < 0 Then CdOnAvenueLOfOrien = 180 + CdOnAvenueLOfOrien

        CdOnAvenueHOfOrien = CSng((Math.Atan(LongH / DistCutoff)) * agiDegrees)
        If CdOnAvenueHOfOrien < 0 Then CdOnAvenueHOfOrien = 180 + CdOnAvenueHOfOrien
        ' For the asymmetric check both angles are mirrored to the other half of the circle, so
        ' 135 becomes 225 and 45 becomes 315.
        If AsyChk = True Then
            CdOnAvenueLOfOrien = 360 - CdOnAvenueLOfOrien
            CdOnAvenueHOfOrien = 360 - CdOnAvenueHOfOrien
        End If

        ' The sweep needs a low-to-high pair: 135 and 45 from LongL = -10 and LongH = 10 become 45
        ' and 135.
        If CdOnAvenueHOfOrien < CdOnAvenueLOfOrien Then
            TempVal = CdOnAvenueLOfOrien
            CdOnAvenueLOfOrien = CdOnAvenueHOfOrien
            CdOnAvenueHOfOrien = TempVal
        End If

        Dim IncrBetwnOrientations, X As Single

        ' Ten equal steps, with the end bound padded by half a step so Single rounding still
        ' reaches the high angle; 45..135 gives a step of 9 and orientations 45, 54, ..., 135.
        IncrBetwnOrientations = (CdOnAvenueHOfOrien - CdOnAvenueLOfOrien) / 10
        For X = CdOnAvenueLOfOrien To CdOnAvenueHOfOrien + ((IncrBetwnOrientations / 2)) Step IncrBetwnOrientations
            ' Each orientation is matched against the planes: an exact match uses that plane's
            ' column directly, otherwise the two planes straddling it are interpolated in the
            ' second block below.
            For I = 1 To ginNumberofHorAngles
                If gsnHorAngles(I) = X Then
                    ReDim VertCds(ginNumberofVertAngles)
                    'create list of Cd values for current plane(orientation) of IES data
                    For Ivert = 1 To ginNumberofVertAngles
                        VertCds(Ivert) = gdbCandela(I, Ivert)
                    Next Ivert
                    ' Vertical angle that reaches the cutoff distance in this plane is
                    ' Atan(DistCutoff / Cos(horizontal angle)); DistCutoff = 2 at 60 degrees gives
                    ' Atan(4), about 76 degrees.
                    RadVal = CSng((Math.Atan(DistCutoff / Math.Cos(gsnHorAngles(I) * agiRadians))) * agiDegrees)
                    For Ivert = 1 To ginNumberofVertAngles
                        ' Only vertical angles up to 90 take part; a hit is either the value
                        ' interpolated at RadVal, when RadVal lies between the previous and
                        ' current tabulated angles, or any tabulated value at a vertical angle
                        ' from RadVal up to 90.
                        If gsnVertAngles(Ivert) <= 90 Then 'not valid polar angle values for IES class determination
                            If gsnVertAngles(Ivert) >= RadVal And gsnVertAngles(Ivert - 1) <= RadVal Then
                                vertLowBoundAngle = gsnVertAngles(Ivert - 1)
                                vertLowBoundCd = VertCds(Ivert - 1)
                                vertHighBoundAngle = gsnVertAngles(Ivert)
                                vertHighBoundCd = VertCds(Ivert)
                                AngleToInterpolate = RadVal
                                gsbInterpolateOverloadDS _
                                (vertLowBoundCd, vertLowBoundAngle, vertHighBoundCd, vertHighBoundAngle, _
                                CdByInterpolotion, AngleToInterpolate)

                                ' Reaching HalfMaxCd sets the result and leaves the vertical loop;
                                ' HoldIvert then ends the plane loop, and later orientations
                                ' cannot turn the result back to False.
                                If CdByInterpolotion >= HalfMaxCd Then
                                    gfnIESClass = True
                                    HoldIvert = True
                                    Exit For
                                End If 'CdByInterpolotion > halfmaxcd
                            Else
                                If gsnVertAngles(Ivert) >= RadVal Then
                                    If ((VertCds(Ivert) >= HalfMaxCd)) Then
                                        gfnIESClass = True
                                        HoldIvert = True
                                        Exit For
                                    End If 'Vert(ECnt) >= halfmax
                                End If 'alvertanglesrad(Ivert) >= RadVal
                            End If 'alvertanglesrad(Ivert) >= RadVal And alvertanglesrad(Ivert - 1) <= RadVal
                        End If 'alvertanglesrad(Ivert) <= 90
                    Next Ivert
                    If HoldIvert = True Then Exit For
                End If 'alphotoHor(I) = X
                ' An orientation strictly between two adjacent planes gets a synthetic column:
                ' each vertical angle's candela is interpolated across horizontal angle into
                ' VertCds, then the same vertical search as above runs on it.
                If gsnHorAngles(I) > X And gsnHorAngles(I - 1) < X Then
                    ReDim VertCds(ginNumberofVertAngles)
                    For Ivert = 1 To ginNumberofVertAngles
                        vertLowBoundAngle = gsnHorAngles(I - 1)
                        vertLowBoundCd = gdbCandela(I - 1, Ivert)
                        vertHighBoundAngle = gsnHorAngles(I)
                        vertHighBoundCd = gdbCandela(I, Ivert)
                        AngleToInterpolate = X
                        gsbInterpolateOverloadDS _
                        (vertLowBoundCd, vertLowBoundAngle, _
                        vertHighBoundCd, vertHighBoundAngle, _
                        CdByInterpolotion, AngleToInterpolate)
                        VertCds(Ivert) = CdByInterpolotion
                    Next Ivert
                    ' Same cutoff-angle formula as the exact-plane case, using the orientation X
                    ' instead of a tabulated plane angle.
                    RadVal = CSng((Atan(DistCutoff / Cos(X * agiRadians))) * agiDegrees)
                    For Ivert = 1 To ginNumberofVertAngles
                        If (gsnVertAngles(Ivert) <= 90) Then
                            If gsnVertAngles(Ivert) >= RadVal And gsnVertAngles(Ivert - 1) <= RadVal Then
                                vertLowBoundAngle = gsnVertAngles(Ivert - 1)
                                vertLowBoundCd = VertCds(Ivert - 1)
                                vertHighBoundAngle = gsnVertAngles(Ivert)
                                vertHighBoundCd = VertCds(Ivert)
                                AngleToInterpolate = RadVal
                                gsbInterpolateOverloadDS _
                                (vertLowBoundCd, vertLowBoundAngle, _
                                vertHighBoundCd, vertHighBoundAngle, _
                                CdByInterpolotion, AngleToInterpolate)
                                If CdByInterpolotion >= HalfMaxCd Then
                                    gfnIESClass = True
                                    HoldIvert = True
                                    Exit For
                                End If 'CdByinterpolation >= halfmaxCd
                            Else
                                If gsnVertAngles(Ivert) >= RadVal Then
                                    If VertCds(Ivert) >= HalfMaxCd Then
                                        gfnIESClass = True
                                        HoldIvert = True
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    Next Ivert
                    If HoldIvert = True Then Exit For
                End If
            Next I
        Next X
    End Function
    '=======================================================================================
    Public Sub gsbCalcLCSZones _
      (ByRef OrigLampLumens As Single, ByRef CurLampLumens As Single, ByRef NumberLamps As Short, ByRef Multiplier As Single, ByRef Watts As Single, ByRef BallastFactor As Single, _
      ByRef FL As Single, ByRef FM As Single, ByRef FH As Single, ByRef FVH As Single, ByRef BL As Single, ByRef BM As Single, ByRef BH As Single, ByRef BVH As Single, ByRef UL As Single, ByRef UH As Single)


        ' Computes ten zone totals by summing candela times solid angle over each cell of the
        ' grid; outputs map to zones 1..4 (front bands ending at 30, 60, 80, 90 degrees), 5..8
        ' (the same bands behind), 9 (above 90 up to 100) and 10 (above 100).
        Dim I As Integer, y As Integer, x As Integer, c As Integer
        Dim Lower As Double, Upper As Double
        Dim SrAngle As Short, SrValue As Single, SrMultiplier As Short
        Dim LampAdj As Single
        Dim Zone() As Single
        Dim FrontDivider As Single
        Dim IsSym180 As Boolean
        Dim leftHandHorValue As Single, rightHandValue As Single, curHandHorValue As Single
        Dim NewAZ As Single
        Dim MissingVert30 As Boolean, MissingVert60 As Boolean, MissingVert80 As Boolean
        Dim MissingVert90 As Boolean, MissingVert100 As Boolean
        Dim isnNHoriz As Integer, NuHoriz As String
        Dim CurAngles() As Single, NuVert As String
        Dim CurAZ As Single, CurNValue As Integer
        Dim CurNHoriz As Integer, CurHorAngle() As Single, CurCd(,) As Double
        Dim SaveCd(,) As Double
        Dim SaveGridSmall As Boolean

        ' Type B photometry or a total-lumen value of -1 short-circuits with every zone returned
        ' as zero.
        If ginPhotoType = agiTypeB Or gsnTotalLumens = -1 Then
            FL = 0
            FM = 0
            FH = 0
            FVH = 0
            BL = 0
            BM = 0
            BH = 0
            BVH = 0
            UL = 0
            UH = 0
            Exit Sub
        End If

        ' When the lamp lumens differ from nonzero original lumens, the shared candela grid and
        ' gsnTotalLumens are scaled in place for this calculation and restored at the end from
        ' SaveCd. An exception in between leaves them scaled.
        If Not (CurLampLumens = OrigLampLumens) And OrigLampLumens <> 0 Then
            SaveGridSmall = True
            Dim LampLumens As Single, CurMultiplier As Single, CurWatts As Single
            Dim Scalar As Single
            LampLumens = OrigLampLumens
            CurMultiplier = Multiplier
            CurWatts = Watts
            LampAdj = CurLampLumens / OrigLampLumens
            ' For any nonzero Multiplier, Scalar reduces to CurLampLumens / OrigLampLumens; 9000
            ' over 10000 scales every candela by 0.9.
            Scalar = CurMultiplier * LampAdj / CurMultiplier

            ' gsnTotalLumens follows the current rating per lamp times lamp count, e.g. 9000 × 2 =
            ' 18000, while SaveCd keeps the unscaled grid for the restore at the end.
            If OrigLampLumens > 0 Then gsnTotalLumens = CurLampLumens * NumberLamps
            ReDim SaveCd(ginNumberofHorAngles, ginNumberofVertAngles)
            For I = 1 To ginNumberofHorAngles
                For y = 1 To ginNumberofVertAngles
                    SaveCd(I, y) = gdbCandela(I, y)
                    gdbCandela(I, y) = gdbCandela(I, y) * Scalar
                Next y
            Next I
        End If

        y = ginNumberofVertAngles
        ' A grid that ends exactly at 90 is treated as already having the 100 edge, since no data
        ' lies above it.
        If gsnVertAngles(y) = 90 Then MissingVert100 = True

        ' Despite their names, the MissingVert flags become True when the matching vertical angle
        ' is present; regridding happens only if at least one of the five band edges is absent.
        For I = 1 To y
            Select Case gsnVertAngles(I)
                Case 30
                    MissingVert30 = True
                Case 60
                    MissingVert60 = True
                Case 80
                    MissingVert80 = True
                Case 90
                    MissingVert90 = True
                Case 100
                    MissingVert100 = True
            End Select
        Next I

        If Not (MissingVert30 And MissingVert60 And MissingVert80 And MissingVert90 And MissingVert100) Then
            NewAZ = 0
            Call gsbInitPTxPt(0, 0, NewAZ)

            ' Horizontal angles are encoded as comma-separated "start,end,step" triples, one per
            ' run of equal spacing; a single plane becomes "a,a,1".
            If ginNumberofHorAngles = 1 Then
                NuHoriz = Str(gsnHorAngles(1)) & "," & Str(gsnHorAngles(1)) & ", 1"
            Else
                NuHoriz = ""
                leftHandHorValue = gsnHorAngles(1)
                curHandHorValue = gsnHorAngles(2)
                rightHandValue = curHandHorValue - leftHandHorValue
                NewAZ = gfnRoundSysResOverloadS(rightHandValue)
                ' Trace with planes 0, 5, 10, 15, 22.5: the run 0..15 at step 5 stays open until
                ' the 7.5 gap, then "0,15,5" is written and, as that was the last plane,
                ' "22.5,22.5,1" closes the list; Str puts a leading space before each positive
                ' number.
                For isnNHoriz = 3 To ginNumberofHorAngles
                    rightHandValue = gsnHorAngles(isnNHoriz) - gsnHorAngles(isnNHoriz - 1)
                    If gfnRoundSysResOverloadS(rightHandValue) <> NewAZ Then
                        If NuHoriz <> "" Then NuHoriz = NuHoriz & ","
                        NuHoriz = NuHoriz & Str(leftHandHorValue) & "," & Str(curHandHorValue) & "," & Str(NewAZ)
                        '
                        If isnNHoriz + 1 <= ginNumberofHorAngles Then
                            leftHandHorValue = gsnHorAngles(isnNHoriz)
                            rightHandValue = gsnHorAngles(isnNHoriz + 1) - gsnHorAngles(isnNHoriz)
                            NewAZ = gfnRoundSysResOverloadS(rightHandValue)
                        Else 'last one
                            NuHoriz = NuHoriz & "," & Str(gsnHorAngles(isnNHoriz)) & "," & Str(gsnHorAngles(isnNHoriz)) & "," & Str(1)
                            NewAZ = 0
                            Exit For
                        End If
                    Else
                        curHandHorValue = gsnHorAngles(isnNHoriz)
                    End If
                Next isnNHoriz
                ' A run still open after the loop is written here; NewAZ = 0 marks that the
                ' last-plane branch already closed the list.
                If NewAZ <> 0 Then
                    If NuHoriz <> "" Then NuHoriz = NuHoriz & ","
                    NuHoriz = NuHoriz & Str(leftHandHorValue) & "," & Str(curHandHorValue) & "," & Str(NewAZ)
                End If
            End If

            CurNValue = 0
            ReDim CurAngles(0)
            ' Builds the vertical list for regridding: every tabulated angle is kept, and an
            ' interval straddling 30, 60, 80, 90 or 100 gets that value inserted after its lower
            ' angle; the ElseIf chain inserts at most one edge per interval, checking 30 first.
            ' Angles 0, 25, 35, 45 become 0, 25, 30, 35, 45.
            For y = 1 To ginNumberofVertAngles - 1
                If ((gsnVertAngles(y) < 30) And (gsnVertAngles(y + 1) > 30)) Then
                    CurNValue = CurNValue + 2
                    ReDim Preserve CurAngles(CurNValue)
                    CurAngles(CurNValue - 1) = gsnVertAngles(y)
                    CurAngles(CurNValue) = 30
                ElseIf ((gsnVertAngles(y) < 60) And (gsnVertAngles(y + 1) > 60)) Then
                    CurNValue = CurNValue + 2
                    ReDim Preserve CurAngles(CurNValue)
                    CurAngles(CurNValue - 1) = gsnVertAngles(y)
                    CurAngles(CurNValue) = 60
                ElseIf gsnVertAngles(y) < 80 And gsnVertAngles(y + 1) > 80 Then
                    CurNValue = CurNValue + 2
                    ReDim Preserve CurAngles(CurNValue)
                    CurAngles(CurNValue - 1) = gsnVertAngles(y)
                    CurAngles(CurNValue) = 80
                ElseIf ((gsnVertAngles(y) < 90) And (gsnVertAngles(y + 1) > 90)) Then
                    CurNValue = CurNValue + 2
                    ReDim Preserve CurAngles(CurNValue)
                    CurAngles(CurNValue - 1) = gsnVertAngles(y)
                    CurAngles(CurNValue) = 90
                ElseIf ((gsnVertAngles(y) < 100) And (gsnVertAngles(y + 1) > 100)) Then
                    CurNValue = CurNValue + 2
                    ReDim Preserve CurAngles(CurNValue)
                    CurAngles(CurNValue - 1) = gsnVertAngles(y)
                    CurAngles(CurNValue) = 100
                Else
                    CurNValue = CurNValue + 1
                    ReDim Preserve CurAngles(CurNValue)
                    CurAngles(CurNValue) = gsnVertAngles(y)
                End If
            Next y
            CurNValue = CurNValue + 1
            ReDim Preserve CurAngles(CurNValue)
            'Add in the final angle and build NuVert array
            CurAngles(CurNValue) = gsnVertAngles(ginNumberofVertAngles)
            ' The vertical list is run-length encoded like the horizontal one; 0, 25, 30, 35, 45
            ' gives "0,25,25", then "30,35,5", then "45,45,1" closed by the last-angle branch.
            NuVert = ""
            leftHandHorValue = CurAngles(1)
            curHandHorValue = CurAngles(2)
            rightHandValue = curHandHorValue - leftHandHorValue
            '
            CurAZ = gfnRoundSysResOverloadS(rightHandValue)
            For y = 3 To CurNValue
                rightHandValue = CurAngles(y) - CurAngles(y - 1)
                If gfnRoundSysResOverloadS(rightHandValue) <> CurAZ Then
                    If NuVert <> "" Then NuVert = NuVert & ","
                    NuVert = NuVert & Str(leftHandHorValue) & "," & Str(curHandHorValue) & "," & Str(CurAZ)
                    If y + 1 <= CurNValue Then
                        leftHandHorValue = CurAngles(y)
                        rightHandValue = CurAngles(y + 1) - CurAngles(y)
                        CurAZ = gfnRoundSysResOverloadS(rightHandValue)
                    Else    'last one
                        NuVert = NuVert & "," & Str(CurAngles(y)) & "," & Str(CurAngles(y)) & "," & Str(1)
                        CurAZ = 0
                        Exit For
                    End If
                Else
                    curHandHorValue = CurAngles(y)
                End If
            Next y
            If CurAZ <> 0 Then
                If NuVert <> "" Then NuVert = NuVert & ","
                NuVert = NuVert & Str(leftHandHorValue) & "," & Str(curHandHorValue) & "," & Str(CurAZ)
            End If

            ' Debug.Print output appears only in builds compiled with DEBUG.
            Debug.Print(NuHoriz)
            Debug.Print(NuVert)

            ' Later steps read CurNValue, CurNHoriz, CurAngles, CurHorAngle and CurCd, which this
            ' branch sets only through this call from the two range strings.
            Call gsbConvertPhotoFileTemp(NuHoriz, NuVert, 0, CurNValue, CurNHoriz, CurAngles, CurHorAngle, CurCd)
        Else
            ' With all five edges present the shared grid is copied unchanged into the working
            ' arrays, 1-based like the source.
            CurNValue = ginNumberofVertAngles
            CurNHoriz = ginNumberofHorAngles
            ReDim CurAngles(CurNValue), CurHorAngle(CurNHoriz)
            ReDim CurCd(CurNHoriz, CurNValue)

            For x = 1 To CurNHoriz
                CurHorAngle(x) = gsnHorAngles(x)
                For y = 1 To CurNValue
                    CurAngles(y) = gsnVertAngles(y)
                    CurCd(x, y) = gdbCandela(x, y)
                Next y
            Next x
        End If

        ' The divider and IsSym180 follow the plane coverage: one plane or a 0..90 quadrant gives
        ' 2 with mirroring, any other set starting at 0 (including 0..180) gives 1 without
        ' mirroring, and a set not starting at 0 gives 1.333 with mirroring.
        If CurNHoriz = 1 Then       'sym vert
            FrontDivider = 2
            IsSym180 = True
        ElseIf CurHorAngle(1) = 0 Then
            If CurHorAngle(CurNHoriz) = 90 Then
                FrontDivider = 2
                IsSym180 = True
            ElseIf CurHorAngle(CurNHoriz) = 180 Then
                FrontDivider = 1
                IsSym180 = False
            Else
                FrontDivider = 1
                IsSym180 = False
            End If
        Else
            FrontDivider = 1.333
            IsSym180 = True
        End If

        ' Indices 1..10 hold the zones; index 0 collects the unmirrored copies when IsSym180 is
        ' False and is never read.
        ReDim Zone(10)

        If CurNHoriz = 1 Then
            y = CurNValue - 1
            For I = 1 To y
                ' Lower is the solid angle of the full ring between two cone angles, 2π|cos θ2 −
                ' cos θ1|, and Upper the mean candela at its edges; 0..30 gives 2π(1 − 0.866) ≈
                ' 0.842 sr, so a 1000 cd average yields about 842, halved by the divider of 2.
                Lower = Abs((6.283185308 * (Cos(CurAngles(I + 1) * agiRadians) - Cos(CurAngles(I) * agiRadians))))
                Upper = (CurCd(1, I) + CurCd(1, I + 1)) / 2
                SrValue = CSng(((Lower * Upper) / FrontDivider))

                ' At or below 90 degrees each half goes to both the front and back zone, keyed by
                ' the band's upper angle; above 90 the value is doubled, undoing the divider, so
                ' the whole ring lands in zone 9 (up to 100) or 10.
                If CurAngles(I + 1) <= 90 Then
                    Select Case CurAngles(I + 1)
                        Case Is <= 30
                            SrAngle = 1
                            SrMultiplier = 5
                        Case Is <= 60
                            SrAngle = 2
                            SrMultiplier = 6
                        Case Is <= 80
                            SrAngle = 3
                            SrMultiplier = 7
                        Case Is <= 90
                            SrAngle = 4
                            SrMultiplier = 8
                    End Select
                    Zone(SrAngle) = Zone(SrAngle) + SrValue
                    Zone(SrMultiplier) = Zone(SrMultiplier) + SrValue
                Else
                    Select Case CurAngles(I + 1)
                        Case Is <= 100
                            SrAngle = 9
                        Case Else
                            SrAngle = 10
                    End Select
                    Zone(SrAngle) = Zone(SrAngle) + (SrValue * 2)
                End If
            Next I
        Else
            x = CurNHoriz - 1
            For c = 1 To x
                y = CurNValue - 1
                For I = 1 To y
                    Lower = Abs((6.283185308 * (Cos(CurAngles(I + 1) * agiRadians) - Cos(CurAngles(I) * agiRadians))))
                    ' Each plane segment takes its share of the ring, the segment width over the
                    ' last plane angle; in a 0..90 grid at 10-degree steps each cell gets one
                    ' ninth.
                    Lower = Lower / (CurHorAngle(CurNHoriz) / (CurHorAngle(c + 1) - CurHorAngle(c)))
                    ' Upper averages the four candela corners of the cell.
                    Upper = (CurCd(c, I) + CurCd(c, I + 1) + CurCd(c + 1, I) + CurCd(c + 1, I + 1)) / 4
                    SrValue = CSng(((Lower * Upper) / FrontDivider))
                    If CurAngles(I + 1) <= 90 Then
                        ' A segment whose upper plane is at most 90, or whose lower plane is at
                        ' 270 or more, counts as front, otherwise back; with IsSym180 the same
                        ' value also goes to the mirrored zone, so a 0..90 quadrant fills front
                        ' and back equally.
                        If (CurHorAngle(c + 1) <= 90) Or (CurHorAngle(c) >= 270) Then
                            Select Case CurAngles(I + 1)
                                Case Is <= 30
                                    SrAngle = 1
                                    If IsSym180 Then SrMultiplier = 5 Else SrMultiplier = 0
                                Case Is <= 60
                                    SrAngle = 2
                                    If IsSym180 Then SrMultiplier = 6 Else SrMultiplier = 0
                                Case Is <= 80
                                    SrAngle = 3
                                    If IsSym180 Then SrMultiplier = 7 Else SrMultiplier = 0
                                Case Is <= 90
                                    SrAngle = 4
                                    If IsSym180 Then SrMultiplier = 8 Else SrMultiplier = 0
                            End Select
                            Zone(SrAngle) = Zone(SrAngle) + SrValue
                            Zone(SrMultiplier) = Zone(SrMultiplier) + SrValue
                        Else
                            Select Case CurAngles(I + 1)
                                Case Is <= 30
                                    SrAngle = 5
                                    If IsSym180 Then SrMultiplier = 1 Else SrMultiplier = 0
                                Case Is <= 60
                                    SrAngle = 6
                                    If IsSym180 Then SrMultiplier = 2 Else SrMultiplier = 0
                                Case Is <= 80
                                    SrAngle = 7
                                    If IsSym180 Then SrMultiplier = 3 Else SrMultiplier = 0
                                Case Is <= 90
                                    SrAngle = 8
                                    If IsSym180 Then SrMultiplier = 4 Else SrMultiplier = 0
                            End Select
                            Zone(SrAngle) = Zone(SrAngle) + SrValue
                            Zone(SrMultiplier) = Zone(SrMultiplier) + SrValue
                        End If
                    Else
                        ' Above 90 degrees the mirror target is the zone itself, so with IsSym180
                        ' the value is added twice, offsetting the divider.
                        Select Case CurAngles(I + 1)
                            Case Is <= 100
                                SrAngle = 9
                                If IsSym180 Then SrMultiplier = 9 Else SrMultiplier = 0
                            Case Else
                                SrAngle = 10
                                If IsSym180 Then SrMultiplier = 10 Else SrMultiplier = 0
                        End Select
                        Zone(SrAngle) = Zone(SrAngle) + SrValue
                        Zone(SrMultiplier) = Zone(SrMultiplier) + SrValue
                    End If
                Next I
            Next c
        End If

        ' Zone totals go back through the ByRef arguments: front 1..4, back 5..8, up 9..10.
        FL = Zone(1)
        FM = Zone(2)
        FH = Zone(3)
        FVH = Zone(4)
        BL = Zone(5)
        BM = Zone(6)
        BH = Zone(7)
        BVH = Zone(8)
        UL = Zone(9)
        UH = Zone(10)


        ' Restores the shared grid from SaveCd and sets gsnTotalLumens to the original rating
        ' times lamp count, not to whatever it held on entry.
        If SaveGridSmall Then
            gsnTotalLumens = OrigLampLumens * NumberLamps
            For I = 1 To ginNumberofHorAngles
                For y = 1 To ginNumberofVertAngles
                    gdbCandela(I, y) = SaveCd(I, y)
                Next y
            Next I
        End If

    End Sub
    '=======================================================================================
    Public Sub gsbAddLCSLines _
    (ByRef Angle1 As Single, ByRef Angle2 As Single, ByRef CenterX As Single, ByRef CenterY As Single, ByRef CenterXOffset As Single, _
     ByRef MaxLCSValue As Single, ByRef LCSValue As Single, ByRef LCSColor As Integer, _
     ByRef PlotX1() As Single, ByRef PlotY1() As Single, ByRef PlotX2() As Single, ByRef PlotY2() As Single, ByRef PlotColor() As Integer)


        ' Draws one zone of a polar chart as segments appended through gsbAddPlotLine: a fan of
        ' spokes that fills the wedge, its outer arc, and the two straight edges. Radius scales by
        ' CenterXOffset / MaxLCSValue, so a value equal to the maximum reaches CenterXOffset;
        ' angle 0 points toward smaller Y, since X = CenterX + sin·r and Y = CenterY − cos·r.
        Dim X1 As Single, X2 As Single
        Dim X0 As Single, Y0 As Single
        Dim Y1 As Single, Y2 As Single

        Dim Val1 As Single, Diff As Single
        Dim I As Single
        Dim nval1 As Single
        Dim LCSAngle As Single

        ' Spokes every 0.3 degrees from Angle1 stop 0.05 data units short of the arc radius; Loop
        ' Until means at least one spoke is drawn even when Angle1 is not below Angle2, and Angle1
        ' = 0 with Angle2 = 12 gives about 40 spokes.
        LCSAngle = 0.3
        Val1 = Angle1
        X0 = CenterX
        Y0 = CenterY
        Do
            I = agiRadians * Val1
            nval1 = (LCSValue - 0.05) * (CenterXOffset / MaxLCSValue)
            X1 = CSng(CenterX + Math.Sin(I) * nval1)
            Y1 = CSng(CenterY - Math.Cos(I) * nval1)
            Call gsbAddPlotLine _
            (LCSColor, PlotX1, PlotY1, PlotX2, _
            PlotY2, PlotColor, X0, Y0, X1, Y1)
            Val1 = Val1 + LCSAngle
        Loop Until Val1 >= Angle2

        ' The arc is traced in 5-degree chords at full radius, the last step clamped to Angle2 so
        ' the end angle is hit exactly and the equality test ends the loop; the first pass only
        ' records the start point, as X0, Y0 still hold the centre. For 0..12 the chord ends are
        ' 0, 5, 10 and 12.
        Val1 = Angle1
        Do
            I = CSng(agiRadians * Val1)
            nval1 = LCSValue * (CenterXOffset / MaxLCSValue)
            X1 = CSng(CenterX + Math.Sin(I) * nval1)
            Y1 = CSng(CenterY - Math.Cos(I) * nval1)
            If Val1 > Angle1 Then
                Call gsbAddPlotLine _
                (LCSColor, PlotX1, PlotY1, PlotX2, _
                PlotY2, PlotColor, X0, Y0, X1, Y1)
            End If
            If Val1 = Angle2 Then Exit Do
            X0 = X1
            Y0 = Y1
            Diff = 5
            Val1 = Val1 + Diff
            If Val1 > Angle2 Then Val1 = Angle2
        Loop

        ' Repeats the same arc with identical points, so each chord is added to the plot arrays a
        ' second time.
        Val1 = Angle1
        Do
            I = CSng(agiRadians * Val1)
            nval1 = LCSValue * (CenterXOffset / MaxLCSValue)
            X1 = CSng(CenterX + Math.Sin(I) * nval1)
            Y1 = CSng(CenterY - Math.Cos(I) * nval1)
            If Val1 > Angle1 Then
                Call gsbAddPlotLine _
                (LCSColor, PlotX1, PlotY1, PlotX2, _
                PlotY2, PlotColor, X0, Y0, X1, Y1)
            End If
            If Val1 = Angle2 Then Exit Do
            X0 = X1
            Y0 = Y1
            Diff = 5
            Val1 = Val1 + Diff
            If Val1 > Angle2 Then Val1 = Angle2
        Loop

        ' Closing edges: straight lines from the centre to the arc radius at Angle1 and at Angle2.
        X0 = CenterX
        Y0 = CenterY
        I = agiRadians * Angle1
        nval1 = LCSValue * (CenterXOffset / MaxLCSValue)
        X1 = CSng(CenterX + Math.Sin(I) * nval1)
        Y1 = CSng(CenterY - Math.Cos(I) * nval1)
        Call gsbAddPlotLine _
        (LCSColor, PlotX1, PlotY1, PlotX2, _
        PlotY2, PlotColor, X0, Y0, X1, Y1)

        X0 = CenterX
        Y0 = CenterY
        I = agiRadians * Angle2
        nval1 = LCSValue * (CenterXOffset / MaxLCSValue)
        X1 = CSng(CenterX + Math.Sin(I) * nval1)
        Y1 = CSng(CenterY - Math.Cos(I) * nval1)
        Call gsbAddPlotLine _
        (LCSColor, PlotX1, PlotY1, PlotX2, _
        PlotY2, PlotColor, X0, Y0, X1, Y1)

    End Sub
    '=======================================================================================
    'parses a file name to path and name without an extension
    Public Sub gsbSplitFilename(ByRef lstFileName As String, ByRef lstDrivePath As String, ByRef lstExt As String)
        ' Scans backward for the last backslash and the last dot; a loop that finds nothing leaves
        ' its counter at 0, so a bare name gives an empty path and the whole string as stem. The
        ' stem replaces the input in lstFileName: "C:\a\b.ies" yields path "C:\a\", extension
        ' ".ies" and name "b".
        Dim dum As Integer, i As Integer, i2 As Integer, iLen As Integer
        '
        lstDrivePath = ""
        iLen = Len(lstFileName)
        For dum = iLen To 1 Step -1
            If Mid(lstFileName, dum, 1) = "\" Then
                lstDrivePath = Left(lstFileName, dum)
                Exit For
            End If
        Next dum
        lstExt = ""
        iLen = Len(lstFileName)
        For i2 = iLen To 1 Step -1
            If Mid(lstFileName, i2, 1) = "." Then
                lstExt = Mid(lstFileName, i2, Len(lstFileName))
                Exit For
            End If
        Next i2
        ' When the dot comes after the last backslash the stem stops before it; otherwise, as in
        ' "C:\x.y\b", everything after the backslash becomes the stem.
        If i2 > dum Then
            lstFileName = Mid(lstFileName, dum + 1, i2 - 1 - dum)
        Else
            lstFileName = Mid(lstFileName, dum + 1, Len(lstFileName))
        End If
    End Sub

End Module
