' Converts a photometric table into a regenerated grid of candela values, and computes point
' values from the current table. gsbConvertPhotoFileTemp builds angle lists from "start, end,
' increment" strings. It lays out one test point per angle pair around the luminaire, samples each
' point through CalcPointValue, and writes the results back through its ByRef arrays. The two
' gfnCalcPtx functions follow the same path: offset from LuminaireX/Y/Z, a meter-facing test,
' conversion to the luminaire's own angles, a bracketed search and interpolation in gdbCandela,
' then scaling. They share the cached meter vector in gsnCurMtrOrient, gsnCurMtrTilt and
' gdbCurX/Y/ZVect, and they read the table globals gsnHorAngles, gsnVertAngles, gdbCandela and
' their counts.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Module Module1



    ''' <summary>
    ''' Returns its results only through the ByRef arguments: the two counts and the VertAngles,
    ''' HorAngles and Candela arrays are resized and overwritten, with index 0 of each array left
    ''' unused. It also resets gsnLuminaireFactor, gsnTiltFactor and gsnUnitsFactor to 1 as a side
    ''' effect. ConvertType 1 selects the flat projection onto one plane; any other value uses the
    ''' tilt-based layout.
    ''' </summary>
    Public Sub gsbConvertPhotoFileTemp(ByRef LatConvert As String, ByRef VertConvert As String, ByRef ConvertType As Short, _
                                   ByRef NumberofVertAngles As Integer, ByRef NumberofHorAngles As Integer, _
                                   ByRef VertAngles() As Single, ByRef HorAngles() As Single, ByRef Candela(,) As Double)

        Dim ValueArray() As Single
        Dim NumberInArray As Short
        Dim Index, Index1, Index2, Index3 As Integer
        Dim TempVariable As Single
        Dim TempArray1 As Integer
        Dim ValuesArray1() As Single
        Dim ValuesArray2() As Single
        Dim IncrArray() As Single
        Dim NumberofHorSteps As Integer
        Dim NumberofRanges As Integer

        Dim StartAngle As Single
        Dim VertAnglesTemp() As Single
        Dim ValuesArray1a() As Single
        Dim IncrArray1() As Single
        Dim NumberofVertSteps As Integer
        Dim PtNos As Integer

        Dim HorAnglesArray() As Single
        Dim VertAnglesArray() As Single
        Dim XValueArray() As Double
        Dim YValueArray() As Double
        Dim ZValueArray() As Double
        Dim Candela1DArray() As Double
        Dim CdCount As Integer
        Dim GamaAngle, TiltAngle As Single
        Dim XValue, YValue, ZValue As Double
        Dim CandelaValue As Double
        Dim MeterOrient, MeterTilt As Single

        Dim MaxDecimals As Short
        Dim ActualNumOfDecPlaces As Short
        Dim ixCount As Short
        Dim iyCount As Short
        Dim XString As String
        Dim DecPointPosX As Short

        ' Finds the most decimal places written in any current candela value, capped at 7, and
        ' uses it to round the converted values. Invariant culture keeps "." as the separator. For
        ' example, "12.345" has the point at position 3 of 6 characters, giving 3 decimals, while
        ' "40" gives 0.
        MaxDecimals = 0
        For ixCount = 1 To ginNumberofHorAngles
            For iyCount = 1 To ginNumberofVertAngles

                XString = gdbCandela(ixCount, iyCount).ToString(System.Globalization.CultureInfo.InvariantCulture)
                DecPointPosX = CShort(InStr(XString, "."))
                If DecPointPosX > 0 Then
                    ActualNumOfDecPlaces = CShort(Len(XString) - DecPointPosX)
                Else
                    ActualNumOfDecPlaces = 0
                End If
                If ActualNumOfDecPlaces > MaxDecimals Then MaxDecimals = ActualNumOfDecPlaces

            Next
        Next
        If MaxDecimals > 7 Then MaxDecimals = 7

        NumberofHorSteps = 0

        'get horizontal angles

        Call gsbBreakup(LatConvert, ValueArray, NumberInArray)

        ' ValueArray is read from index 1 in groups of three (start, end, increment), so 6 values
        ' make 2 ranges. The per-range estimate (end - start) / increment + 1 only sizes
        ' HorAnglesArray; for example, 0 to 90 by 5 gives 19.
        NumberofRanges = CInt(NumberInArray / 3)
        ReDim ValuesArray1(NumberofRanges)
        ReDim ValuesArray2(NumberofRanges)
        ReDim IncrArray(NumberofRanges)

        TempArray1 = 0

        For Index = 1 To NumberInArray Step 3

            TempArray1 = TempArray1 + 1
            ValuesArray1(TempArray1) = ValueArray(Index)
            ValuesArray2(TempArray1) = ValueArray(Index + 1)
            IncrArray(TempArray1) = ValueArray(Index + 2)

            NumberofHorSteps = CInt(NumberofHorSteps + ((ValuesArray2(TempArray1) - ValuesArray1(TempArray1)) / IncrArray(TempArray1) + 1))

        Next
        ReDim HorAnglesArray(NumberofHorSteps)

        TempArray1 = 0

        ' Each range is expanded by repeated addition, and every angle passes through
        ' gfnRoundSysResOverloadS before it is stored and compared with the end. The Do loop
        ' always stores the start angle, so a range whose start exceeds its end still contributes
        ' one angle.
        For Index1 = 1 To NumberofRanges
            TempVariable = gfnRoundSysResOverloadS(ValuesArray1(Index1))

            Do
                TempArray1 = TempArray1 + 1
                HorAnglesArray(TempArray1) = TempVariable
                TempVariable = gfnRoundSysResOverloadS(TempVariable + IncrArray(Index1))
            Loop Until TempVariable > ValuesArray2(Index1)

        Next
        ' The count actually generated replaces the estimate, because the two can differ. For
        ' example, 0 to 10 by 4 estimates CInt(3.5) = 4 but generates only 0, 4 and 8.
        NumberofHorSteps = TempArray1

        'get vertical angles

        StartAngle = 0.0

        ' Vertical ranges are parsed and expanded the same way; NumberofVertSteps starts from its
        ' default of 0 for the running estimate.
        Call gsbBreakup(VertConvert, ValueArray, NumberInArray)

        NumberofRanges = CInt(NumberInArray / 3)
        ReDim VertAnglesTemp(NumberofRanges)
        ReDim ValuesArray1a(NumberofRanges)
        ReDim IncrArray1(NumberofRanges)

        TempArray1 = 0

        For Index = 1 To NumberInArray Step 3

            TempArray1 = TempArray1 + 1
            VertAnglesTemp(TempArray1) = ValueArray(Index)
            ValuesArray1a(TempArray1) = ValueArray(Index + 1)
            IncrArray1(TempArray1) = ValueArray(Index + 2)

            NumberofVertSteps = CInt(NumberofVertSteps + ((ValuesArray1a(TempArray1) - VertAnglesTemp(TempArray1)) / IncrArray1(TempArray1) + 1))

        Next

        ReDim VertAnglesArray(NumberofVertSteps)

        TempArray1 = 0

        For Index1 = 1 To NumberofRanges
            TempVariable = gfnRoundSysResOverloadS(VertAnglesTemp(Index1))

            Do
                TempArray1 = TempArray1 + 1
                VertAnglesArray(TempArray1) = TempVariable
                TempVariable = gfnRoundSysResOverloadS(TempVariable + IncrArray1(Index1))
            Loop Until TempVariable > ValuesArray1a(Index1)
        Next
        NumberofVertSteps = TempArray1

        ' One sample point is made per horizontal-vertical pair, stored in 1-based parallel arrays
        ' in horizontal-outer, vertical-inner order. The final Candela table is filled in exactly
        ' this order.
        PtNos = NumberofVertSteps * NumberofHorSteps

        ReDim XValueArray(PtNos)
        ReDim YValueArray(PtNos)
        ReDim ZValueArray(PtNos)
        ReDim Candela1DArray(PtNos)
        CdCount = 1

        For Index2 = 1 To NumberofHorSteps
            For Index1 = 1 To NumberofVertSteps

                GamaAngle = HorAnglesArray(Index2)
                TiltAngle = VertAnglesArray(Index1)

                'convert tilt angle to polar coordinates based on type of goniometer

                If ConvertType = 1 Then 'sphere
                    ' Angles of ±90 are nudged to ±89.99 because the projection takes tan of both
                    ' angles and divides by cos of the tilt, which would be unbounded at 90.
                    If TiltAngle = 90 Then
                        TiltAngle = 89.99
                    ElseIf TiltAngle = -90 Then
                        TiltAngle = -89.99
                    End If

                    If GamaAngle = 90 Then
                        GamaAngle = 89.99
                    ElseIf GamaAngle = -90 Then
                        GamaAngle = -89.99
                    End If

                    TiltAngle = CSng(TiltAngle * agiRadians)
                    GamaAngle = CSng(GamaAngle * agiRadians)

                    ' Points lie on the z = 0 plane at offsets tan(tilt) and
                    ' -tan(gamma)/cos(tilt); for example, tilt 45 and gamma 0 give (1, 0, 0).
                    XValueArray(CdCount) = Tan(TiltAngle)
                    YValueArray(CdCount) = -Tan(GamaAngle) / Cos(TiltAngle)
                    ZValueArray(CdCount) = 0.0

                Else

                    ' Z records the placement: 0 for the plane below, 1 for a unit ring, and 2 for
                    ' the plane above; the meter setup later branches on these exact values. A
                    ' tilt of exactly 90 uses the ring, so gamma 90 gives (0, 1, 1).
                    Select Case TiltAngle

                        Case 90
                            GamaAngle = CSng(GamaAngle * agiRadians)

                            XValueArray(CdCount) = Cos(GamaAngle)
                            YValueArray(CdCount) = Sin(GamaAngle)
                            ZValueArray(CdCount) = 1.0

                        ' Above 90 the tangent is negative, so negating keeps the point on the
                        ' gamma side; for example, tilt 135 and gamma 0 give tan = -1 and the
                        ' point (1, 0, 2).
                        Case Is > 90
                            TiltAngle = CSng(TiltAngle * agiRadians)
                            GamaAngle = CSng(GamaAngle * agiRadians)

                            XValueArray(CdCount) = -(Cos(GamaAngle) * Tan(TiltAngle))
                            YValueArray(CdCount) = -(Sin(GamaAngle) * Tan(TiltAngle))
                            ZValueArray(CdCount) = 2.0
                        Case Else
                            ' Below 90 the offset grows with tan(tilt) along the gamma direction;
                            ' for example, tilt 45 and gamma 90 give about (0, 1, 0).
                            TiltAngle = CSng(TiltAngle * agiRadians)
                            GamaAngle = CSng(GamaAngle * agiRadians)
                            XValueArray(CdCount) = Cos(GamaAngle) * Tan(TiltAngle)
                            YValueArray(CdCount) = Sin(GamaAngle) * Tan(TiltAngle)
                            ZValueArray(CdCount) = 0.0
                    End Select

                End If

                CdCount = CdCount + 1
            Next
        Next

        ' Resets the three scale factors that the gfnCalcPtx functions multiply into every
        ' looked-up candela, and calls gsbLuminaireLocation with fixed arguments, before any point
        ' is sampled.
        gsnLuminaireFactor = 1.0
        gsnTiltFactor = 1.0
        gsnUnitsFactor = 1.0

        Call gsbLuminaireLocation(0.0, 0.0, 1.0, 0.0!, 0.0!, 0.0!, 0.0!, 1.0!)


        For CdCount = 1 To PtNos
            XValue = XValueArray(CdCount)
            YValue = YValueArray(CdCount)
            ZValue = ZValueArray(CdCount)
            ' Meter tilt 0 serves points on the lower plane and tilt 180 those on the upper plane.
            ' Points on the ring get -99/-99, the pair the gfnCalcPtx functions take as having no
            ' meter direction (DotProduct 1).
            If ZValue = 0.0 Then
                MeterOrient = 0.0
                MeterTilt = 0.0
            ElseIf ZValue = 2.0 Then
                MeterOrient = 0.0
                MeterTilt = 180.0
            Else
                MeterOrient = -99.0!
                MeterTilt = -99.0!
            End If

            ' CandelaValue is zeroed before each call, and the ByRef result is added to an array
            ' entry that starts at 0 after ReDim.
            CandelaValue = 0.0
            Call CalcPointValue(XValue, YValue, ZValue, MeterOrient, MeterTilt, CandelaValue, False, False)
            Candela1DArray(CdCount) = Candela1DArray(CdCount) + CandelaValue
        Next

        ' The ByRef outputs are rebuilt from the generated lists, with Candela indexed as
        ' (horizontal, vertical). Index3 walks the 1D samples in the order they were produced, and
        ' each value is rounded to MaxDecimals.
        NumberofVertAngles = NumberofVertSteps
        NumberofHorAngles = NumberofHorSteps
        ReDim VertAngles(NumberofVertAngles)
        ReDim HorAngles(NumberofHorAngles)
        ReDim Candela(NumberofHorAngles, NumberofVertAngles)

        For Index = 1 To NumberofVertAngles
            VertAngles(Index) = VertAnglesArray(Index)
        Next
        For Index = 1 To NumberofHorAngles
            HorAngles(Index) = HorAnglesArray(Index)
        Next

        Index3 = 1
        For Index2 = 1 To NumberofHorAngles
            For Index1 = 1 To NumberofVertAngles
                Candela(Index2, Index1) = gfnRoundOverloadD(Candela1DArray(Index3), MaxDecimals)
                Index3 = Index3 + 1
            Next
        Next

    End Sub


    ''' <summary>
    ''' Returns candela divided by squared distance, with no cosine factor, and hands the scaled
    ''' candela back through CandelaValue. It returns 0, and sets CandelaValue to 0, when the point
    ''' coincides with the luminaire, fails the meter test, lies beyond the limit distance, or falls
    ''' outside the table's coverage. With NoRounding the raw value is cast to Single instead of
    ''' going through gfnRoundSysResCalcPts.
    ''' </summary>
    Public Function gfnCalcPtxPtNoCosCorrection(ByRef PtX As Double, ByRef PtY As Double, _
                              ByRef PtZ As Double, ByRef MtrOrient As Single, _
                              ByRef MtrTilt As Single, Optional ByRef CandelaValue As Double = 0.0, _
                              Optional ByRef CdValSet As Boolean = False, _
                              Optional ByRef NoRounding As Boolean = False) As Single
        Dim TempValue As Double
        Dim Distance As Double
        Dim DeltaX, DeltaY, DeltaZ As Double


        Dim DotProductX, DotProductY, DotProductZ As Double

        Dim VectorX, VectorY, VectorZ As Double
        Dim CurTiltAngle, CurTiltOrient As Double
        Dim UnitVectX, UnitVectY, UnitVectZ As Double
        Dim DotProduct As Double

        Dim Gamma1, Theta As Single
        Dim Candela, Candela1, Candela2 As Double

        Dim GammaIndex As Short
        Dim ThetaIndex1, ThetaIndex2, Index3, Index4 As Short
        Dim LuminaireFactor As Single = gsnLuminaireFactor
        Dim TiltFactor As Single = gsnTiltFactor

        ' LuminaireX/Y/Z and the axis globals must describe the current luminaire before the call;
        ' the offset runs from the luminaire to the point.
        DeltaX = PtX - LuminaireX
        DeltaY = PtY - LuminaireY
        DeltaZ = PtZ - LuminaireZ

        Distance = Sqrt(DeltaX * DeltaX + DeltaY * DeltaY + DeltaZ * DeltaZ)

        If Distance = 0.0 Then
            gfnCalcPtxPtNoCosCorrection = 0.0
            CandelaValue = 0.0
            Exit Function
        End If

        'Find the vector along measuree tilt angle and orientation
        If MtrOrient = -99.0 And MtrTilt = -99.0 Then
            ' The pair -99/-99 means there is no meter direction, so the facing test is skipped.
            DotProduct = 1.0
        Else
            ' The meter vector is recomputed only when orientation or tilt differs from the cached
            ' pair, and that cache is shared with gfnCalcPtxPtHemiIllum. X and Y are both scaled
            ' by Sin of the tilt, so tilt 0 leaves only the Z component.
            If MtrOrient <> gsnCurMtrOrient Or MtrTilt <> gsnCurMtrTilt Then
                CurTiltAngle = (450 - MtrOrient) * agiRadians
                CurTiltOrient = MtrTilt * agiRadians

                UnitVectX = Sin(CurTiltAngle) * Sin(CurTiltOrient)
                UnitVectY = Cos(CurTiltAngle) * Sin(CurTiltOrient)
                UnitVectZ = Cos(PiValue - CurTiltOrient)
                gsnCurMtrOrient = MtrOrient
                gsnCurMtrTilt = MtrTilt
                gdbCurXVect = UnitVectX
                gdbCurYVect = UnitVectY
                gdbCurZVect = UnitVectZ
            Else
                UnitVectX = gdbCurXVect
                UnitVectY = gdbCurYVect
                UnitVectZ = gdbCurZVect
            End If

            ' Normalises the luminaire-to-point direction; a zero or negative dot product with the
            ' meter vector makes the point return 0.
            VectorX = DeltaX / Distance
            VectorY = DeltaY / Distance
            VectorZ = DeltaZ / Distance

            DotProduct = (UnitVectX * VectorX + UnitVectY * VectorY + UnitVectZ * VectorZ)
            If DotProduct <= 0.0 Then
                CandelaValue = 0.0
                gfnCalcPtxPtNoCosCorrection = 0.0
                Exit Function
            End If
        End If

        ' The dot product has served only as the facing test; resetting it to 1 removes any cosine
        ' weighting from both the limit check and the result.
        DotProduct = 1.0
        ' With a positive gsnLimitVal, points whose squared distance exceeds gdbLumLimitFactor /
        ' gsnLimitVal return 0; for example, factor 100 and limit 1 cut off everything beyond
        ' distance 10.
        If gsnLimitVal > 0.0 Then
            If Distance * Distance > gdbLumLimitFactor * DotProduct / gsnLimitVal Then
                CandelaValue = 0.0
                gfnCalcPtxPtNoCosCorrection = 0.0
                Exit Function
            End If
        End If

        ' A caller-supplied candela bypasses the table lookup and, for this call only, the
        ' luminaire and tilt factors.
        If CdValSet = True Then
            Candela = CandelaValue
            LuminaireFactor = 1.0
            TiltFactor = 1.0
        Else
            ' Projects the offset onto the luminaire's axes taken from the XAxis, YAxis and ZAxis
            ' globals, giving the direction in the luminaire's own frame.
            DotProductX = DeltaX * (XAxisXc) + DeltaY * (XAxisYc) + DeltaZ * (XAxisZc)
            DotProductY = DeltaX * (YAxisXc) + DeltaY * (YAxisYc) + DeltaZ * (YAxisZc)
            DotProductZ = DeltaX * (ZAxisXc) + DeltaY * (ZAxisYc) + DeltaZ * (ZAxisZc)

            ' Gamma1 is measured from the luminaire's negative Z axis, so straight along -Z gives
            ' 0 and along +Z gives 180. Theta is the azimuth in the local X-Y plane, brought into
            ' the range 0 to 360.
            If DotProductX = 0.0 And DotProductY = 0.0 Then
                If DotProductZ <= 0.0 Then
                    Theta = 0.0
                    Gamma1 = 0.0

                ElseIf DotProductZ > 0.0 Then
                    Theta = 0.0
                    Gamma1 = 180.0
                End If
            Else
                If DotProductX = 0.0 Then
                    If DotProductY > 0.0 Then
                        Theta = 90.0
                    Else
                        Theta = 270.0
                    End If
                Else
                    ' Atan alone returns -90 to 90, so the quadrant is fixed from the signs. For
                    ' example, X = -1, Y = -1 gives 45 + 180 = 225, and X = 1, Y = -1 gives -45 +
                    ' 360 = 315.
                    Theta = CSng(Atan(DotProductY / DotProductX) * agiDegrees)
                    If DotProductX < 0.0 And DotProductY >= 0.0 Then
                        Theta = 180.0 + Theta
                    ElseIf DotProductX < 0.0 And DotProductY < 0.0 Then
                        Theta = 180.0 + Theta
                    ElseIf DotProductX >= 0.0 And DotProductY < 0.0 Then
                        Theta = 360.0 + Theta
                    End If
                End If

                If DotProductZ = 0.0 Then
                    Gamma1 = 90.0
                Else
                    ' Takes Atan of the horizontal length over -Z; a negative result is moved into
                    ' 90 to 180. For example, a local offset of (1, 0, -1) gives 45, and (1, 0, 1)
                    ' gives -45 + 180 = 135.
                    Gamma1 = CSng(Atan(Sqrt(DotProductX * DotProductX + DotProductY * DotProductY) / (-DotProductZ)) * agiDegrees)
                    If Gamma1 < 0.0 Then Gamma1 = 180.0 + Gamma1
                End If
            End If

            ' Folds a Theta that reaches 360 back to the 0 end of the horizontal search range.
            If Theta >= 360 Then Theta = Theta - 360

            Select Case ginPhotoType
                Case 1

                    ' Type 1 folds Theta into the range covered by the last horizontal angle. A
                    ' last angle of 90 mirrors into one quadrant (200 becomes 20, 300 becomes 60),
                    ' and 180 mirrors across the 0-180 line (300 becomes 60). A last angle of 270
                    ' maps 30 to 150 and 300 to 240. Any other last angle leaves Theta unchanged.
                    Select Case gsnHorAngles(ginNumberofHorAngles)
                        Case 90
                            If Theta > 90 And Theta <= 180 Then
                                Theta = 180 - Theta
                            ElseIf Theta > 180 And Theta < 270 Then
                                Theta = Theta - 180
                            ElseIf Theta >= 270 And Theta <= 360 Then
                                Theta = 360 - Theta
                            End If

                        Case 180
                            If Theta > 180 And Theta <= 360 Then Theta = 360 - Theta
                        Case 270
                            If Theta >= 0 And Theta < 90 Then
                                Theta = 180 - Theta
                            ElseIf Theta > 270 And Theta <= 360 Then
                                Theta = 270 - (Theta - 270)
                            End If
                    End Select

                    ' A table starting at vertical 90 returns 0 for Gamma1 below 90. A table
                    ' ending at 90 returns 0 for Gamma1 between 90 and 270, and one ending at 180
                    ' folds anything above 180 back.
                    If Gamma1 < 90 And gsnVertAngles(1) = 90 Then
                        CandelaValue = 0.0
                        gfnCalcPtxPtNoCosCorrection = 0.0
                        Exit Function
                    End If

                    Select Case gsnVertAngles(ginNumberofVertAngles)

                        Case 90
                            If Gamma1 > 90 And Gamma1 < 270 Then
                                CandelaValue = 0.0
                                gfnCalcPtxPtNoCosCorrection = 0.0
                                Exit Function
                            ElseIf Gamma1 >= 270 And Gamma1 <= 360 Then
                                Gamma1 = 360 - Gamma1
                            End If
                        Case Is = 180
                            If Gamma1 > 180 And Gamma1 <= 360 Then
                                Gamma1 = 360 - Gamma1
                            End If


                    End Select


                ' Type 2 keeps only directions within 90 of the luminaire's -Z axis, then converts
                ' the pair to the table's angles. The new Gamma1 is atan(cos Theta · tan Gamma1),
                ' and then Theta becomes atan(-tan Theta · sin of the new Gamma1). For example,
                ' Theta 30 and Gamma1 45 give Gamma1 ≈ 40.9 and Theta ≈ -20.7.
                Case 2
                    If Gamma1 > 90 Or Gamma1 < -90 Then
                        CandelaValue = 0.0
                        gfnCalcPtxPtNoCosCorrection = 0.0
                        Exit Function
                    End If


                    ' At Gamma1 = 90 the tangent is unbounded, so the four axis azimuths are
                    ' mapped directly. Any other azimuth gets Gamma1 = ±90 by side before Theta is
                    ' converted.
                    If Gamma1 = 90.0 Then


                        If Theta = 0.0 Then
                            Gamma1 = 90.0
                            Theta = 0.0
                        ElseIf Theta = 90.0 Then
                            Gamma1 = 0.0
                            Theta = -90.0
                        ElseIf Theta = 180.0 Then
                            Gamma1 = -90.0
                            Theta = 0.0
                        ElseIf Theta = 270.0 Then
                            Gamma1 = 0.0
                            Theta = 90.0
                        Else
                            If Theta > 90.0 And Theta < 270.0 Then
                                Gamma1 = -90.0
                            Else
                                Gamma1 = 90.0
                            End If

                            Theta = CSng(Atan(-Tan(Theta * agiRadians) * Sin(Gamma1 * agiRadians)) * agiDegrees)
                        End If
                    Else

                        Gamma1 = CSng(Atan(Cos(Theta * agiRadians) * Tan(Gamma1 * agiRadians)) * agiDegrees)

                        Theta = CSng(Atan(-Tan(Theta * agiRadians) * Sin(Gamma1 * agiRadians)) * agiDegrees)


                    End If


                    ' When a table starts at 0, negative angles are mirrored onto the stored side;
                    ' the -20.7 above becomes 20.7.
                    If Theta < 0.0 And gsnHorAngles(1) = 0.0 Then Theta = Math.Abs(Theta)
                    If Gamma1 < 0.0 And gsnVertAngles(1) = 0.0 Then Gamma1 = Math.Abs(Gamma1)


            End Select


            ' Searches for the first vertical table angle above Gamma1 and brackets with that
            ' angle and the one before. The bracket collapses to the one before when Gamma1 is
            ' within 0.1 of it. With angles 0, 5, 10, Gamma1 7 brackets 5 and 10, while 5.05 uses
            ' 5 alone. Gamma1 below the first angle, or at or above the last, clamps both indices
            ' to that end.
            ThetaIndex1 = ginNumberofVertAngles
            ThetaIndex2 = ginNumberofVertAngles
            For GammaIndex = 1 To ginNumberofVertAngles
                If gsnVertAngles(GammaIndex) > Gamma1 Then
                    ' For agiTypeC, a first larger angle of 0 means Gamma1 is negative. The value
                    ' is then taken straight from gdbCandela(1, 1), and the interpolation is
                    ' skipped via label 100.
                    If ginPhotoType = agiTypeC And gsnVertAngles(GammaIndex) = 0.0 Then
                        Candela = gdbCandela(1, 1)
                        GoTo 100
                    End If
                    If GammaIndex = 1 Then
                        ThetaIndex1 = 1
                        ThetaIndex2 = 1
                    Else
                        ThetaIndex1 = CShort(GammaIndex - 1)
                        If Math.Abs(gsnVertAngles(GammaIndex - 1) - Gamma1) > 0.1 Then
                            ThetaIndex2 = GammaIndex
                        Else
                            ThetaIndex2 = CShort(GammaIndex - 1)
                        End If
                    End If
                    Exit For

                End If
            Next

            ' The horizontal search brackets Theta the same way. With a single horizontal angle,
            ' no entry exceeds Theta unless Theta is below it, so both indices stay on that plane.
            Index3 = ginNumberofHorAngles
            Index4 = ginNumberofHorAngles

            For GammaIndex = 1 To ginNumberofHorAngles
                If gsnHorAngles(GammaIndex) > Theta Then
                    If GammaIndex = 1 Then
                        Index3 = 1
                        Index4 = 1
                    Else
                        Index3 = CShort(GammaIndex - 1)
                        If Math.Abs(gsnHorAngles(GammaIndex - 1) - Theta) > 0.1 Then
                            Index4 = GammaIndex
                        Else
                            Index4 = CShort(GammaIndex - 1)
                        End If
                    End If
                    Exit For

                End If
            Next

            ' Interpolates along the vertical angles within planes Index3 and Index4, then between
            ' those two results across the horizontal angles at Theta. Equal indices pass the same
            ' value twice.
            Call gsbInterpolateOverloadDS(gdbCandela(Index3, ThetaIndex1), gsnVertAngles(ThetaIndex1), _
                               gdbCandela(Index3, ThetaIndex2), gsnVertAngles(ThetaIndex2), Candela1, Gamma1)
            Call gsbInterpolateOverloadDS(gdbCandela(Index4, ThetaIndex1), gsnVertAngles(ThetaIndex1), _
                               gdbCandela(Index4, ThetaIndex2), gsnVertAngles(ThetaIndex2), Candela2, Gamma1)
            Call gsbInterpolateOverloadDS(Candela1, gsnHorAngles(Index3), Candela2, gsnHorAngles(Index4), Candela, Theta)
        End If

100:
        ' Every looked-up candela is scaled by the luminaire, tilt and units factors, a supplied
        ' one by the units factor. CandelaValue hands the scaled value back to the caller.
        Candela = Candela * LuminaireFactor * TiltFactor * gsnUnitsFactor
        CandelaValue = Candela

        ' Divides candela by the squared distance, with DotProduct already 1; for example, 1000 cd
        ' at distance 2 gives 250.
        TempValue = Candela * DotProduct / (Distance * Distance)
        If NoRounding = True Then
            gfnCalcPtxPtNoCosCorrection = CSng(TempValue)
        Else
            gfnCalcPtxPtNoCosCorrection = gfnRoundSysResCalcPts(TempValue)
        End If

    End Function

    ''' <summary>
    ''' Follows the same rejection, lookup and scaling path as gfnCalcPtxPtNoCosCorrection, but
    ''' keeps the computed meter dot product. Both the limit check and the result therefore depend
    ''' on that dot product. The result divides by four times the squared vertical offset rather
    ''' than the squared distance.
    ''' </summary>
    Public Function gfnCalcPtxPtHemiIllum(ByRef PtX As Double, ByRef PtY As Double, _
                              ByRef PtZ As Double, ByRef MtrOrient As Single, _
                              ByRef MtrTilt As Single, Optional ByRef CandelaValue As Double = 0.0, _
                              Optional ByRef CdValSet As Boolean = False, _
                              Optional ByRef NoRounding As Boolean = False) As Single
        Dim TempValue As Double
        Dim Distance As Double
        Dim DeltaX, DeltaY, DeltaZ As Double


        Dim DotProductX, DotProductY, DotProductZ As Double

        Dim VectorX, VectorY, VectorZ As Double
        Dim CurTiltAngle, CurTiltOrient As Double
        Dim UnitVectX, UnitVectY, UnitVectZ As Double
        Dim DotProduct As Double

        Dim Gamma1, Theta As Single
        Dim Candela, Candela1, Candela2 As Double

        Dim GammaIndex As Short
        Dim ThetaIndex1, ThetaIndex2, Index3, Index4 As Short
        Dim LuminaireFactor As Single = gsnLuminaireFactor
        Dim TiltFactor As Single = gsnTiltFactor

        DeltaX = PtX - LuminaireX
        DeltaY = PtY - LuminaireY
        DeltaZ = PtZ - LuminaireZ

        Distance = Sqrt(DeltaX * DeltaX + DeltaY * DeltaY + DeltaZ * DeltaZ)

        ' A point at the luminaire's position returns 0 before any division by Distance.
        If Distance = 0.0 Then
            gfnCalcPtxPtHemiIllum = 0.0
            CandelaValue = 0.0
            Exit Function
        End If

        'Find the vector along measuree tilt angle and orientation
        If MtrOrient = -99.0 And MtrTilt = -99.0 Then
            DotProduct = 1.0
        Else
            ' Reads and refreshes the same cached meter vector as gfnCalcPtxPtNoCosCorrection.
            If MtrOrient <> gsnCurMtrOrient Or MtrTilt <> gsnCurMtrTilt Then
                CurTiltAngle = (450 - MtrOrient) * agiRadians
                CurTiltOrient = MtrTilt * agiRadians

                UnitVectX = Sin(CurTiltAngle) * Sin(CurTiltOrient)
                UnitVectY = Cos(CurTiltAngle) * Sin(CurTiltOrient)
                UnitVectZ = Cos(PiValue - CurTiltOrient)
                gsnCurMtrOrient = MtrOrient
                gsnCurMtrTilt = MtrTilt
                gdbCurXVect = UnitVectX
                gdbCurYVect = UnitVectY
                gdbCurZVect = UnitVectZ
            Else
                UnitVectX = gdbCurXVect
                UnitVectY = gdbCurYVect
                UnitVectZ = gdbCurZVect
            End If

            VectorX = DeltaX / Distance
            VectorY = DeltaY / Distance
            VectorZ = DeltaZ / Distance

            DotProduct = (UnitVectX * VectorX + UnitVectY * VectorY + UnitVectZ * VectorZ)
            If DotProduct <= 0.0 Then
                CandelaValue = 0.0
                gfnCalcPtxPtHemiIllum = 0.0
                Exit Function
            End If
        End If
        ' DotProduct here is still the meter dot product, or 1 for -99/-99, so a smaller dot
        ' product shortens the cutoff distance.
        If gsnLimitVal > 0.0 Then
            If Distance * Distance > gdbLumLimitFactor * DotProduct / gsnLimitVal Then
                CandelaValue = 0.0
                gfnCalcPtxPtHemiIllum = 0.0
                Exit Function
            End If
        End If

        If CdValSet = True Then
            Candela = CandelaValue
            LuminaireFactor = 1.0
            TiltFactor = 1.0
        Else
            ' The frame projection, angle folding and bracketed interpolation below match
            ' gfnCalcPtxPtNoCosCorrection step for step.
            DotProductX = DeltaX * (XAxisXc) + DeltaY * (XAxisYc) + DeltaZ * (XAxisZc)
            DotProductY = DeltaX * (YAxisXc) + DeltaY * (YAxisYc) + DeltaZ * (YAxisZc)
            DotProductZ = DeltaX * (ZAxisXc) + DeltaY * (ZAxisYc) + DeltaZ * (ZAxisZc)

            If DotProductX = 0.0 And DotProductY = 0.0 Then
                If DotProductZ <= 0.0 Then
                    Theta = 0.0
                    Gamma1 = 0.0

                ElseIf DotProductZ > 0.0 Then
                    Theta = 0.0
                    Gamma1 = 180.0
                End If
            Else
                If DotProductX = 0.0 Then
                    If DotProductY > 0.0 Then
                        Theta = 90.0
                    Else
                        Theta = 270.0
                    End If
                Else
                    Theta = CSng(Atan(DotProductY / DotProductX) * agiDegrees)
                    If DotProductX < 0.0 And DotProductY >= 0.0 Then
                        Theta = 180.0 + Theta
                    ElseIf DotProductX < 0.0 And DotProductY < 0.0 Then
                        Theta = 180.0 + Theta
                    ElseIf DotProductX >= 0.0 And DotProductY < 0.0 Then
                        Theta = 360.0 + Theta
                    End If
                End If

                If DotProductZ = 0.0 Then
                    Gamma1 = 90.0
                Else
                    Gamma1 = CSng(Atan(Sqrt(DotProductX * DotProductX + DotProductY * DotProductY) / (-DotProductZ)) * agiDegrees)
                    If Gamma1 < 0.0 Then Gamma1 = 180.0 + Gamma1
                End If
            End If

            If Theta >= 360 Then Theta = Theta - 360

            Select Case ginPhotoType
                Case 1

                    Select Case gsnHorAngles(ginNumberofHorAngles)
                        Case 90
                            If Theta > 90 And Theta <= 180 Then
                                Theta = 180 - Theta
                            ElseIf Theta > 180 And Theta < 270 Then
                                Theta = Theta - 180
                            ElseIf Theta >= 270 And Theta <= 360 Then
                                Theta = 360 - Theta
                            End If

                        Case 180
                            If Theta > 180 And Theta <= 360 Then Theta = 360 - Theta
                        Case 270
                            If Theta >= 0 And Theta < 90 Then
                                Theta = 180 - Theta
                            ElseIf Theta > 270 And Theta <= 360 Then
                                Theta = 270 - (Theta - 270)
                            End If
                    End Select

                    If Gamma1 < 90 And gsnVertAngles(1) = 90 Then
                        CandelaValue = 0.0
                        gfnCalcPtxPtHemiIllum = 0.0
                        Exit Function
                    End If

                    Select Case gsnVertAngles(ginNumberofVertAngles)

                        Case 90
                            If Gamma1 > 90 And Gamma1 < 270 Then
                                CandelaValue = 0.0
                                gfnCalcPtxPtHemiIllum = 0.0
                                Exit Function
                            ElseIf Gamma1 >= 270 And Gamma1 <= 360 Then
                                Gamma1 = 360 - Gamma1
                            End If
                        Case Is = 180
                            If Gamma1 > 180 And Gamma1 <= 360 Then
                                Gamma1 = 360 - Gamma1
                            End If


                    End Select


                Case 2
                    If Gamma1 > 90 Or Gamma1 < -90 Then
                        CandelaValue = 0.0
                        gfnCalcPtxPtHemiIllum = 0.0
                        Exit Function
                    End If


                    If Gamma1 = 90.0 Then


                        If Theta = 0.0 Then
                            Gamma1 = 90.0
                            Theta = 0.0
                        ElseIf Theta = 90.0 Then
                            Gamma1 = 0.0
                            Theta = -90.0
                        ElseIf Theta = 180.0 Then
                            Gamma1 = -90.0
                            Theta = 0.0
                        ElseIf Theta = 270.0 Then
                            Gamma1 = 0.0
                            Theta = 90.0
                        Else
                            If Theta > 90.0 And Theta < 270.0 Then
                                Gamma1 = -90.0
                            Else
                                Gamma1 = 90.0
                            End If

                            Theta = CSng(Atan(-Tan(Theta * agiRadians) * Sin(Gamma1 * agiRadians)) * agiDegrees)
                        End If
                    Else

                        Gamma1 = CSng(Atan(Cos(Theta * agiRadians) * Tan(Gamma1 * agiRadians)) * agiDegrees)

                        Theta = CSng(Atan(-Tan(Theta * agiRadians) * Sin(Gamma1 * agiRadians)) * agiDegrees)


                    End If


                    If Theta < 0.0 And gsnHorAngles(1) = 0.0 Then Theta = Math.Abs(Theta)
                    If Gamma1 < 0.0 And gsnVertAngles(1) = 0.0 Then Gamma1 = Math.Abs(Gamma1)


            End Select


            ThetaIndex1 = ginNumberofVertAngles
            ThetaIndex2 = ginNumberofVertAngles
            For GammaIndex = 1 To ginNumberofVertAngles
                If gsnVertAngles(GammaIndex) > Gamma1 Then
                    If ginPhotoType = agiTypeC And gsnVertAngles(GammaIndex) = 0.0 Then
                        Candela = gdbCandela(1, 1)
                        GoTo 100
                    End If
                    If GammaIndex = 1 Then
                        ThetaIndex1 = 1
                        ThetaIndex2 = 1
                    Else
                        ThetaIndex1 = CShort(GammaIndex - 1)
                        If Math.Abs(gsnVertAngles(GammaIndex - 1) - Gamma1) > 0.1 Then
                            ThetaIndex2 = GammaIndex
                        Else
                            ThetaIndex2 = CShort(GammaIndex - 1)
                        End If
                    End If
                    Exit For

                End If
            Next

            Index3 = ginNumberofHorAngles
            Index4 = ginNumberofHorAngles

            For GammaIndex = 1 To ginNumberofHorAngles
                If gsnHorAngles(GammaIndex) > Theta Then
                    If GammaIndex = 1 Then
                        Index3 = 1
                        Index4 = 1
                    Else
                        Index3 = CShort(GammaIndex - 1)
                        If Math.Abs(gsnHorAngles(GammaIndex - 1) - Theta) > 0.1 Then
                            Index4 = GammaIndex
                        Else
                            Index4 = CShort(GammaIndex - 1)
                        End If
                    End If
                    Exit For

                End If
            Next

            Call gsbInterpolateOverloadDS(gdbCandela(Index3, ThetaIndex1), gsnVertAngles(ThetaIndex1), _
                               gdbCandela(Index3, ThetaIndex2), gsnVertAngles(ThetaIndex2), Candela1, Gamma1)
            Call gsbInterpolateOverloadDS(gdbCandela(Index4, ThetaIndex1), gsnVertAngles(ThetaIndex1), _
                               gdbCandela(Index4, ThetaIndex2), gsnVertAngles(ThetaIndex2), Candela2, Gamma1)
            Call gsbInterpolateOverloadDS(Candela1, gsnHorAngles(Index3), Candela2, gsnHorAngles(Index4), Candela, Theta)
        End If

100:
        Candela = Candela * LuminaireFactor * TiltFactor * gsnUnitsFactor
        CandelaValue = Candela

        ' Weights candela by c³ + c², with c = DotProduct, and divides by 4·DeltaZ². For example,
        ' 1000 cd with c = 1 and DeltaZ = 2 gives 1000 · 2 / 16 = 125.
        TempValue = Candela * (DotProduct ^ 3 + DotProduct ^ 2) / (4 * (DeltaZ * DeltaZ))
        If NoRounding = True Then
            gfnCalcPtxPtHemiIllum = CSng(TempValue)
        Else
            gfnCalcPtxPtHemiIllum = gfnRoundSysResCalcPts(TempValue)
        End If

    End Function


End Module
