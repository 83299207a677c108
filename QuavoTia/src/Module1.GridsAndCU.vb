Option Strict Off
Option Explicit On

Imports System.Math
Partial Module Module1

    ''' <summary>
    ''' Builds three corners (top-left, top-right, bottom-right) of a rectangular calculation plane
    ''' around the origin for the chosen Direction and hands them to gsbCalcGrid. Distance is the
    ''' offset of the plane from the origin, and Extents scales its half-size. GridSpcLr and
    ''' GridSpcTb are ByRef, so the spacing chosen here is written back to the caller, while
    ''' GridOffsetY alone is ByVal.
    ''' </summary>
    Public Sub gsbTemplateGrid(ByRef Direction As Short, ByRef Distance As Single, ByRef Extents As Short, ByRef NoPtsTb As Integer, ByRef NoPtsLr As Integer, ByRef PtX(,) As Double, ByRef PtY(,) As Double, ByRef PtZ(,) As Double, ByRef MtrOrient(,) As Single, ByRef MtrTilt(,) As Single, ByRef GridOrient As Single, ByRef GridTilt As Single, ByRef GridSpcLr As Single, ByRef GridSpcTb As Single, ByRef GridStatic As Boolean, ByRef GridWidth As Double, ByRef GridHeight As Double, ByRef GridZ As Double, ByRef GridOffsetX As Double, ByVal GridOffsetY As Double)
        Dim GridPointSet As Short
        Dim AlignX, AlignY, AlignZ As Double
        Dim TlX, TlY, TlZ As Double
        Dim TrX, [TrY], TrZ As Double
        Dim BrX, BrY, BrZ As Double

        ' Spacing is always a fifth of Distance in both directions. For example, Distance = 10
        ' gives 2-unit spacing both ways, whatever GridSpcLr and GridSpcTb held before the call.
        GridSpcLr = Distance / 5
        GridSpcTb = GridSpcLr
        ' GridPointSet = 1 and a zero alignment point are passed to gsbCalcGrid unchanged on every
        ' call.
        GridPointSet = 1
        AlignX = 0 : AlignY = 0 : AlignZ = 0

        ' (X1, X2) is the unit vector along GridOrient and (X3, X4) is the unit vector 90 degrees
        ' from it. The side and end cases build each corner as Tngt along the first vector plus
        ' Intsc along the second.
        Dim X1 As Double = Cos(GridOrient * agiRadians)
        Dim X2 As Double = Sin(GridOrient * agiRadians)
        Dim X3 As Double = Cos((GridOrient + 90) * agiRadians)
        Dim X4 As Double = Sin((GridOrient + 90) * agiRadians)

        Select Case Direction
            Case 0 'wall
                ' A static wall grid ignores Distance and Extents. It spans GridWidth by
                ' GridHeight from the offsets, at the fixed height GridZ.
                If GridStatic Then
                    TlX = GridOffsetX : TlY = GridOffsetY : TlZ = GridZ
                    TrX = GridOffsetX + GridWidth : [TrY] = GridOffsetY : TrZ = GridZ
                    BrX = GridOffsetX + GridWidth : BrY = GridOffsetY + GridHeight : BrZ = GridZ
                Else
                    ' Otherwise the plane is a square from -Distance*Extents to +Distance*Extents
                    ' in X and Y, lying at Z = -Distance. Extents = 0 collapses it to a single
                    ' point.
                    TlX = -(Distance * Extents) : TlY = -(Distance * Extents) : TlZ = -Distance
                    TrX = Distance * Extents : [TrY] = -(Distance * Extents) : TrZ = -Distance
                    BrX = Distance * Extents : BrY = Distance * Extents : BrZ = -Distance
                End If
            Case 1 'ceiling
                ' The ceiling plane sits at Z = +Distance. Y runs from + to - here, which is the
                ' reverse of the wall case.
                TlX = -(Distance * Extents) : TlY = Distance * Extents : TlZ = Distance
                TrX = Distance * Extents : [TrY] = Distance * Extents : TrZ = Distance
                BrX = Distance * Extents : BrY = -(Distance * Extents) : BrZ = Distance
            Case 2 'side 1
                ' Side 1 is a vertical plane offset +Distance along the perpendicular vector,
                ' running along the orientation vector and spanning Z from -Distance*Extents to
                ' +Distance*Extents. With GridOrient = 0, Distance = 10 and Extents = 2, the
                ' corners are Tl (-20, 10, -20), Tr (20, 10, -20) and Br (20, 10, 20).
                Dim Tngt As Double = -(Distance * Extents)
                Dim Intsc As Double = Distance
                TlX = (Tngt * X1) + (Intsc * X3) : TlY = (Tngt * X2) + (Intsc * X4) : TlZ = -(Distance * Extents)
                Tngt = Distance * Extents
                Intsc = Distance
                TrX = (Tngt * X1) + (Intsc * X3) : [TrY] = (Tngt * X2) + (Intsc * X4) : TrZ = -(Distance * Extents)
                Tngt = Distance * Extents
                Intsc = Distance
                BrX = (Tngt * X1) + (Intsc * X3) : BrY = (Tngt * X2) + (Intsc * X4) : BrZ = Distance * Extents
            Case 3 'side 2
                ' Side 2 negates both horizontal components of side 1, so the plane lies on the
                ' opposite side of the origin and its corners run the other way. With GridOrient =
                ' 0, Distance = 10 and Extents = 2, Tl is (20, -10, -20).
                Dim Tngt As Double = Distance * Extents
                Dim Intsc As Double = -Distance
                TlX = (Tngt * X1) + (Intsc * X3) : TlY = (Tngt * X2) + (Intsc * X4) : TlZ = -(Distance * Extents)
                Tngt = -(Distance * Extents)
                Intsc = -Distance
                TrX = (Tngt * X1) + (Intsc * X3) : [TrY] = (Tngt * X2) + (Intsc * X4) : TrZ = -(Distance * Extents)
                Tngt = -(Distance * Extents)
                Intsc = -Distance
                BrX = (Tngt * X1) + (Intsc * X3) : BrY = (Tngt * X2) + (Intsc * X4) : BrZ = Distance * Extents
            Case 4 'end 1
                ' The end planes swap roles with the sides. Distance goes along the orientation
                ' vector and the half-width Distance*Extents goes along the perpendicular.
                Dim Tngt As Double = Distance
                Dim Intsc As Double = Distance * Extents
                TlX = (Tngt * X1) + (Intsc * X3) : TlY = (Tngt * X2) + (Intsc * X4) : TlZ = -(Distance * Extents)
                Tngt = Distance
                Intsc = -(Distance * Extents)
                TrX = (Tngt * X1) + (Intsc * X3) : [TrY] = (Tngt * X2) + (Intsc * X4) : TrZ = -(Distance * Extents)
                Tngt = Distance
                Intsc = -(Distance * Extents)
                BrX = (Tngt * X1) + (Intsc * X3) : BrY = (Tngt * X2) + (Intsc * X4) : BrZ = Distance * Extents
            Case 5 'end 2
                ' End 2 mirrors end 1 through the origin by negating both horizontal components.
                Dim Tngt As Double = -Distance
                Dim Intsc As Double = -(Distance * Extents)
                TlX = (Tngt * X1) + (Intsc * X3) : TlY = (Tngt * X2) + (Intsc * X4) : TlZ = -(Distance * Extents)
                Tngt = -Distance
                Intsc = Distance * Extents
                TrX = (Tngt * X1) + (Intsc * X3) : [TrY] = (Tngt * X2) + (Intsc * X4) : TrZ = -(Distance * Extents)
                Tngt = -Distance
                Intsc = Distance * Extents
                BrX = (Tngt * X1) + (Intsc * X3) : BrY = (Tngt * X2) + (Intsc * X4) : BrZ = Distance * Extents
        End Select
        ' The point and aim arrays and the point counts are passed ByRef, so whatever gsbCalcGrid
        ' writes into them reaches this method's caller.
        gsbCalcGrid(GridSpcLr, GridSpcTb, GridPointSet, AlignX, AlignY, AlignZ, TlX, TlY, TlZ, TrX, [TrY], TrZ, BrX, BrY, BrZ, NoPtsTb, NoPtsLr, PtX, PtY, PtZ, MtrOrient, MtrTilt, GridOrient, GridTilt)
    End Sub

    ''' <summary>
    ''' Places points every PtSpc along a polyline given as endpoint pairs: elements (1,2) form the
    ''' first segment, (3,4) the second, and so on; index 0 is not read. It also assigns each point
    ''' an orientation and tilt according to MtrType. The output arrays are grown one element at a
    ''' time from index 1, and NoPts returns the count.
    ''' </summary>
    Public Sub gsbCalcPtsOnLine(ByRef LineX() As Double, ByRef LineY() As Double, ByRef LineZ() As Double, ByRef PtSpc As Single, ByRef MtrType As Short, ByRef MtrVal1 As Double, ByRef MtrVal2 As Double, ByRef MtrVal3 As Double, ByRef NoPts As Integer, ByRef PtX() As Double, ByRef PtY() As Double, ByRef PtZ() As Double, ByRef MtrOrient() As Single, ByRef MtrTilt() As Single)
        Dim PtNo As Integer
        Dim J As Integer
        Dim NoLines As Integer
        Dim Slack As Single
        Dim LineLength As Single
        Dim XLen As Double
        Dim YLen As Double
        Dim ZLen As Double
        Dim XNs As Double
        Dim YNs As Double
        Dim ZNs As Double
        Dim X1 As Double
        Dim Y1 As Double
        Dim Z1 As Double
        Dim X2 As Double
        Dim Y2 As Double
        Dim Z2 As Double
        Dim NoPtsThisSeg As Integer
        Dim PtNo2 As Integer
        Dim Orient As Single
        Dim Tilt As Single
        ' Types 0 and 2 fix one aim for all points. Types 3 to 5 recompute the aim per point
        ' inside the loop. Any other type keeps Orient and Tilt at their initial value of zero.
        Select Case MtrType
            Case 0
                Orient = 0 : Tilt = 0
            Case 2
                Orient = MtrVal1
                Tilt = MtrVal2
        End Select
        ' Slack carries the distance still owed from the end of one segment to the next point, so
        ' the spacing stays even across segment joints.
        Slack = 0
        NoLines = UBound(LineX)
        Dim LineOrient, LineAngle, LineTilt As Single
        ' The loop steps by 2 because each segment uses two consecutive entries of the line
        ' arrays.
        For PtNo = 1 To NoLines Step 2
            'for each section
            X1 = LineX(PtNo) : Y1 = LineY(PtNo) : Z1 = LineZ(PtNo)
            X2 = LineX(PtNo + 1) : Y2 = LineY(PtNo + 1) : Z2 = LineZ(PtNo + 1)
            ' Only LineOrient and LineLength from this call are used below. LineOrient feeds
            ' MtrType 4 and 5, and LineLength is the segment length.
            gsbCalcOrientTilt(X1, Y1, Z1, X2, Y2, Z2, LineOrient, LineAngle, LineTilt, LineLength, False)
            If LineLength > 0 Then
                XLen = X2 - X1
                YLen = Y2 - Y1
                ZLen = Z2 - Z1
                ' XNs, YNs and ZNs form the unit direction of the segment, so multiplying by a
                ' distance moves that far along it.
                XNs = XLen / LineLength
                YNs = YLen / LineLength
                ZNs = ZLen / LineLength
                'put slack at beginning
                If Slack <> 0 Then
                    X1 = X1 + XNs * Slack
                    Y1 = Y1 + YNs * Slack
                    Z1 = Z1 + ZNs * Slack
                End If
                ' LineLength can go negative when the carried slack is longer than this segment.
                LineLength = LineLength - Slack
                ' The count includes a point at the shifted start. For example, a length of 5 with
                ' PtSpc = 2 gives Int(2.5) + 1 = 3 points, at 0, 2 and 4. A negative length can
                ' give 0 or fewer points, in which case the inner loop is skipped.
                NoPtsThisSeg = Int(LineLength / PtSpc) + 1
                For J = 1 To NoPtsThisSeg
                    PtNo2 = PtNo2 + 1
                    ' Every point enlarges all five arrays with ReDim Preserve, which keeps them
                    ' the same length and indexed from 1.
                    ReDim Preserve PtX(PtNo2), PtY(PtNo2), PtZ(PtNo2), MtrOrient(PtNo2), MtrTilt(PtNo2)
                    PtX(PtNo2) = X1 + XNs * PtSpc * (J - 1)
                    PtY(PtNo2) = Y1 + YNs * PtSpc * (J - 1)
                    PtZ(PtNo2) = Z1 + ZNs * PtSpc * (J - 1)
                    'recalc tv angles here for type 3
                    Select Case MtrType
                        Case 3
                            ' Type 3 aims each point using gsbTVangles, with (MtrVal1, MtrVal2,
                            ' MtrVal3) as its first position and the new point as its second.
                            Call gsbTVangles(MtrVal1, MtrVal2, MtrVal3, PtX(PtNo2), PtY(PtNo2), PtZ(PtNo2), Orient, Tilt)
                        Case 4
                            ' Types 4 and 5 stand the surface vertical (Tilt 90), facing 180
                            ' degrees apart relative to the segment direction.
                            Orient = LineOrient - 180
                            Tilt = 90
                        Case 5
                            Orient = LineOrient
                            Tilt = 90
                    End Select
                    MtrOrient(PtNo2) = Orient
                    MtrTilt(PtNo2) = Tilt
                Next J
                ' Slack is the distance remaining to the next point after this segment ends.
                ' Length 5 with spacing 2 leaves 1 after the last point, so Slack = 2 - 1 = 1. If
                ' an earlier slack of 1.5 meets a segment of length 1, LineLength is -0.5 and no
                ' points are placed; Slack becomes 2 - (-0.5 + 2) = 0.5, the correct remainder.
                Slack = PtSpc - (LineLength - (NoPtsThisSeg - 1) * PtSpc)
            Else
                ' A zero-length segment places no points and leaves the carried slack unchanged.
                Slack = Slack + LineLength
            End If
        Next PtNo
        NoPts = PtNo2
    End Sub

    ''' <summary>
    ''' With the environment luminance zero or negative, the rating is pinned at the minimum of 10.
    ''' </summary>
    Public Function gfnCalcGlareRating(ByRef LuminanceLum As Single, ByRef LuminanceEnviro As Single) As Single
        'input luminance for luminaire and average luminance for environment
        'calculates the context dependent GR for use in calculating the CGR
        Dim TempVal As Double
        If LuminanceEnviro > 0 Then
            TempVal = ((10 * LuminanceLum) / LuminanceEnviro)
            If TempVal > 0 Then
                ' VB's Log is the natural log, so the division gives log base 10: GR = 27 +
                ' 24*log10(10*Llum/Lenv). For example, Llum = 100 and Lenv = 10 give log10(100) =
                ' 2 and GR = 75.
                gfnCalcGlareRating = 27 + 24 * ((Log(TempVal)) / (Log(10)))
            Else
                gfnCalcGlareRating = 0
            End If
            ' The result is clamped to 10..90. This also lifts the zero from a non-positive ratio
            ' up to 10.
            If gfnCalcGlareRating < 10 Then gfnCalcGlareRating = 10
            If gfnCalcGlareRating > 90 Then gfnCalcGlareRating = 90
        Else
            gfnCalcGlareRating = 10
        End If
    End Function
    ''' <summary>
    ''' Returns the arc cosine in degrees. Inputs at or beyond ±1 are clamped to 0 or 180, which
    ''' also avoids the zero square root in the formula below.
    ''' </summary>
    Public Function gfnACos(ByRef Val1 As Double) As Double
        If Val1 >= 1 Then
            gfnACos = 0
        ElseIf Val1 <= -1 Then
            gfnACos = 180
        Else
            ' This uses the identity acos(x) = atan(-x/sqrt(1-x²)) + 90°. For example, x = 0.5
            ' gives atan(-0.577) = -30, so the result is 60.
            gfnACos = Atan(-Val1 / Sqrt(-(Val1 * Val1) + 1)) * agiDegrees + 90
        End If
    End Function
    ''' <summary>
    ''' Multiplication and division evaluate left to right here, so the base is
    ''' ((AvgIll*Reflect)/PiValue)*0.035. For example, 500 and 0.5 give about 2.785, and raising
    ''' that to 0.9 gives about 2.51.
    ''' </summary>
    Public Function gfnCalcLuminanceEnviro(ByRef AvgIll As Single, ByRef Reflect As Single) As Double
        'calculates the luminance of the room based on average illuminance, reflectivity of room etc
        gfnCalcLuminanceEnviro = ((AvgIll * Reflect / PiValue * 0.035) ^ 0.9)
    End Function
    Public Function gfnCalcLuminanceLum(ByRef ObsX As Double, ByRef ObsY As Double, ByRef ObsZ As Double, ByRef PtX As Double, ByRef PtY As Double, ByRef PtZ As Double) As Double
        'calculates the luminance of the LUMINAIRE by calculating what the
        'illuminance at observer position would be if a plane was there
        Dim Angle As Double
        Dim PtxPt As Single
        ' The angle is measured at the observer, between the direction to the point and the
        ' direction to the module-level luminaire position LuminaireX/Y/Z. Those fields must hold
        ' the current luminaire before this is called. gfnAngleBetween returns 0 for coincident
        ' positions, which falls into the zero branch below.
        Angle = gfnAngleBetween(ObsX, ObsY, ObsZ, PtX, PtY, PtZ, LuminaireX, LuminaireY, LuminaireZ)
        If Angle <= 1.5 Or Angle >= 60 Then
            'if outside of the 60 degree zone then there is no effect
            gfnCalcLuminanceLum = 0
        Else
            'calc the orientation and tilt of
            'the surface that would be on the POUSTC, so it is normal to observer
            Dim MtrOrient As Single
            Dim MtrTilt As Single
            ' The aim is computed from the point toward the observer, so the surface evaluated at
            ' the observer faces back along that line.
            gsbTVangles(PtX, PtY, PtZ, ObsX, ObsY, ObsZ, MtrOrient, MtrTilt)
            'then calc the illuminance at observer on that surface
            PtxPt = CalcPointValue(ObsX, ObsY, ObsZ, MtrOrient, MtrTilt, 0, False, False)
            ' The value at the observer is divided by the square of the angle in degrees. At 2
            ' degrees it is divided by 4; near the 60-degree limit it is divided by 3600.
            gfnCalcLuminanceLum = PtxPt / (Angle * Angle)
        End If
    End Function
    ''' <summary>
    ''' Derives zonal lumens, the up/down split, the coefficient of utilization and the spacing
    ''' criteria from the loaded photometry. It reads the module-level candela tables gdbCandela,
    ''' gsnVertAngles, gsnHorAngles and gsnTotalLumens. All results go out through the ByRef
    ''' parameters; reflectances and RCR are read only.
    ''' </summary>
    Public Sub gsbCalcCU(ByRef CeilingReflect As Single, ByRef WallReflect As Single, ByRef FloorReflect As Single, ByRef RCR As Single, ByRef CU As Single, ByRef SpcCriteriaX As Single, ByRef SpcCriteriaY As Single, ByRef PercentDown As Single, ByRef PercentUp As Single, ByRef LumensZone1 As Single, ByRef LumensZone2 As Single, ByRef LumensZone3 As Single, ByRef LumensZone4 As Single, ByRef LumensZone5 As Single, ByRef LumensZone6 As Single, ByRef LumensZone7 As Single, ByRef LumensZone8 As Single, ByRef LumensZone9 As Single)
        Dim ZoneNo As Integer
        Dim LampNo As Integer
        Dim VertNo As Integer
        Dim NoRows As Integer
        Dim HorNo As Double
        Dim Zone As Short
        Dim ArcSize As Double
        Dim LampAvg As Double
        Dim ZoneLum As Single
        Dim IESZone() As Single
        Dim IESZoneFactors(9) As Single
        Dim DirectFactor(9) As Single
        Dim TempDirectSum As Single
        Dim TotalLumens As Single
        Dim UpwardLumens As Single
        Dim DownwardLumens As Single
        Dim UtilityFactor As Double
        Dim RCRFactor As Double
        Dim DirectRatio As Double
        Dim DRLeft As Double
        Dim DRRight As Double
        Dim DRDenom As Double
        Dim CRLeft As Double
        Dim CRRight As Double
        Dim CRDenom As Double
        Dim FRLeft As Double
        Dim FRRight As Double
        Dim FRDenom As Double
        Dim OtherFactor As Double
        Dim ZoneFactor As Double
        Dim UtilityLeft As Double
        Dim UtilityRight As Double
        Dim UFLeft As Double
        Dim UFRight As Double
        Dim UDRatio As Double
        Dim UFCompl As Double

        Dim DirectFluxReflectTotal As Single
        Dim DirectFluxAtPoint As Single
        Dim PtxPtFactor As Single

        Dim ObsX As Double
        Dim ObsY As Double
        Dim ObsZ As Double
        Dim LumObsX, LumObsY, LumObsZ As Double

        'create factors for each zone
        'based on curves in 6.5.5 lightingdesign handbook of nema
        IESZoneFactors(1) = 0 : DirectFactor(1) = 0
        ' Each of the nine 10-degree zones from 0 to 90 gets a pair of constants, K and A. Zone
        ' flux is later weighted by exp(-K * RCR^A). Zone 1 has K = 0, so its flux always counts
        ' in full.
        IESZoneFactors(2) = 0.041 : DirectFactor(2) = 0.98
        IESZoneFactors(3) = 0.07 : DirectFactor(3) = 1.05
        IESZoneFactors(4) = 0.1 : DirectFactor(4) = 1.12
        IESZoneFactors(5) = 0.136 : DirectFactor(5) = 1.16
        IESZoneFactors(6) = 0.19 : DirectFactor(6) = 1.25
        IESZoneFactors(7) = 0.315 : DirectFactor(7) = 1.25
        IESZoneFactors(8) = 0.64 : DirectFactor(8) = 1.25
        IESZoneFactors(9) = 2.1 : DirectFactor(9) = 0.8

        'initialize iesZone array
        ReDim IESZone(9)
        ' Each pass covers the band between two consecutive vertical angles, so there is one band
        ' fewer than there are angles.
        NoRows = ginNumberofVertAngles - 1
        For LampNo = 1 To NoRows
            'calc average delta of candela to the next row
            'this is to compensate for the lowering of candela at larger
            'angle from the o point (like a flattened sphere shape)
            ArcSize = Abs(2 * PiValue * (Cos(gsnVertAngles(LampNo + 1) * agiRadians) - Cos(gsnVertAngles(LampNo) * agiRadians)))
            'sum all the candela values in this row
            LampAvg = 0 : HorNo = 0
            ' gdbCandela is indexed (horizontal, vertical) here, so VertNo actually walks the
            ' horizontal angles and LampNo the vertical rows. Each term averages the upper and
            ' lower edges of the band.
            For VertNo = 1 To ginNumberofHorAngles
                ' For example, bilateral data at 0, 90 and 180 counts HorNo = 1 + 2 + 1 = 4
                ' planes, which matches the four planes of the full circle.
                If gsnHorAngles(ginNumberofHorAngles) = 360 Or VertNo = 1 Or VertNo = ginNumberofHorAngles Then
                    'for photometries with 360 degree symmetry all candela values are summed
                    'candelas on the edge of symmetric planes shared for both planes
                    'so are counted once
                    'candela on the edge of asymmetrical patches contained only in one plane
                    'are counted twice
                    HorNo = HorNo + 1
                    LampAvg = LampAvg + (gdbCandela(VertNo, LampNo) + gdbCandela(VertNo, LampNo + 1)) / 2
                Else
                    'for quadrant, bilateral, and monocercal photometries the candela values
                    'all represent two surfaces in the 360 degree configuration to be summed
                    HorNo = HorNo + 2
                    LampAvg = LampAvg + (2 * gdbCandela(VertNo, LampNo) + 2 * gdbCandela(VertNo, LampNo + 1)) / 2
                End If
            Next VertNo
            'average the candela in the row
            LampAvg = (LampAvg / HorNo)
            ' A band is assigned by its upper angle. A band ending at or below 90 degrees adds its
            ' flux (solid angle times average candela) to the downward sum and to its zone. Bands
            ' above 90 degrees go to UpwardLumens.
            If gsnVertAngles(LampNo + 1) <= 90 Then
                'determine which ies zone the row falls in and add to the sum of all candela in that zoned
                ZoneLum = ArcSize * LampAvg : TempDirectSum = TempDirectSum + ZoneLum
                ' Because every band reaching here ends at or below 90, one of the first nine
                ' cases always matches and zone 0 is never used.
                Select Case gsnVertAngles(LampNo + 1)
                    Case Is <= 10 : Zone = 1
                    Case Is <= 20 : Zone = 2
                    Case Is <= 30 : Zone = 3
                    Case Is <= 40 : Zone = 4
                    Case Is <= 50 : Zone = 5
                    Case Is <= 60 : Zone = 6
                    Case Is <= 70 : Zone = 7
                    Case Is <= 80 : Zone = 8
                    Case Is <= 90 : Zone = 9
                    Case Else : Zone = 0
                End Select
                IESZone(Zone) = IESZone(Zone) + ZoneLum
            Else
                'add to the sum of all the candela above 90 deg
                ZoneLum = ArcSize * LampAvg : UpwardLumens = UpwardLumens + ZoneLum
            End If
        Next LampNo
        ' Despite its name, DownwardLumens is the total of both the upward and downward computed
        ' flux. It serves only as the denominator of DirectRatio.
        DownwardLumens = UpwardLumens + TempDirectSum
        'calculate upwardflux and downwardflux
        TotalLumens = gsnTotalLumens
        ' PercentUp and PercentDown are fractions of the rated gsnTotalLumens rather than of the
        ' computed flux, so together they can come to less than 1.
        PercentUp = UpwardLumens / TotalLumens
        PercentDown = TempDirectSum / TotalLumens
        'calculate percentage direct
        DirectRatio = TempDirectSum / DownwardLumens
        'calculate utility factor at designated rcr
        UtilityFactor = 0 : OtherFactor = 0
        For ZoneNo = 1 To 9
            ' Steeper zones fall off faster as RCR grows. At RCR = 5, zone 9 gets exp(-2.1 *
            ' 5^0.8) ≈ exp(-7.6) ≈ 0.0005, while zone 1 keeps a weight of 1.
            ZoneFactor = Exp(-(IESZoneFactors(ZoneNo) * (RCR ^ DirectFactor(ZoneNo))))
            OtherFactor = OtherFactor + ZoneFactor * IESZone(ZoneNo)
        Next ZoneNo
        ' UtilityFactor is the weighted zone flux divided by the downward flux. It stays 0 when
        ' there is no downward flux.
        If TempDirectSum > 0 Then UtilityFactor = (1 / TempDirectSum) * OtherFactor
        LumensZone1 = IESZone(1)
        LumensZone2 = IESZone(2)
        LumensZone3 = IESZone(3)
        LumensZone4 = IESZone(4)
        LumensZone5 = IESZone(5)
        LumensZone6 = IESZone(6)
        LumensZone7 = IESZone(7)
        LumensZone8 = IESZone(8)
        LumensZone9 = IESZone(9)
        'calculate utility ratio
        RCRFactor = 0.026 + (0.503 * Exp(-(0.27 * RCR))) + (0.47 * Exp(-(0.119 * RCR)))
        ' At RCR = 0, DRLeft and UtilityRight would be zero, so the closed form is used instead.
        ' For example, Down = 0.6, Up = 0.2, ceiling 0.8 and floor 0.2 give (0.6 + 0.16)/(1 -
        ' 0.16) ≈ 0.905.
        If RCR = 0 Then
            CU = (PercentDown + (CeilingReflect * PercentUp)) / (1 - (CeilingReflect * FloorReflect))
        Else
            'effective reflectances
            DRLeft = (1 - WallReflect) * (1 - RCRFactor * RCRFactor) * RCR
            DRRight = (2.5 * WallReflect * (1 - RCRFactor * RCRFactor)) + (RCR * RCRFactor * (1 - WallReflect))
            DRDenom = DRLeft / DRRight
            CRLeft = (1 - CeilingReflect) * (1 + RCRFactor)
            CRRight = 1 + (CeilingReflect * RCRFactor)
            CRDenom = CRLeft / CRRight
            FRLeft = (1 - FloorReflect) * (1 + RCRFactor)
            FRRight = 1 + (FloorReflect * RCRFactor)
            FRDenom = FRLeft / FRRight
            'intermediate factors
            OtherFactor = DRDenom + CRDenom + FRDenom
            UtilityLeft = (2.5 * WallReflect * DRDenom * FRDenom * (1 - UtilityFactor)) * PercentDown
            UtilityRight = RCR * (1 - WallReflect) * (1 - FloorReflect) * OtherFactor
            UFLeft = (CeilingReflect * CRDenom * FRDenom) * PercentUp
            UFRight = ((1 - CeilingReflect) * (1 - FloorReflect)) * OtherFactor
            UFCompl = 1 - ((FloorReflect * FRDenom * (DRDenom + CRDenom)) / ((1 - FloorReflect) * OtherFactor))
            UDRatio = UtilityFactor * PercentDown / (1 - FloorReflect)
            'calculate cu
            CU = (UtilityLeft / UtilityRight) + (UFLeft / UFRight) + (UFCompl * UDRatio)
        End If
        'expanded space criteria
        If DirectRatio >= 0.6 Then
            PtxPtFactor = 0
            gsbInitPTxPt(0, 0, PtxPtFactor)
            LumObsX = 0
            LumObsY = 0
            LumObsZ = 1
            ' The photometry is positioned at (0, 0, 1) above the observer plane through
            ' gsbLuminaireLocation, and the value directly below it is the reference.
            gsbLuminaireLocation(LumObsX, LumObsY, LumObsZ, 0, 0, 0, 0, 1)
            ObsX = 0
            ObsY = 0
            ObsZ = 0
            'direct flux at the point
            DirectFluxAtPoint = CalcPointValue(ObsX, ObsY, ObsZ, 0, 0, 0, False, False)
            'start the observer 0.01 from the point on the x axis
            ObsX = 0.01
            LumObsY = 0
            LumObsZ = 1
            'iterate movement of observer away from point on x axis
            'until set 50% of direct flux at the point)
            Do
                DirectFluxReflectTotal = CalcPointValue(ObsX, ObsY, ObsZ, 0, 0, 0, False, False)
                If DirectFluxReflectTotal * 2 <= DirectFluxAtPoint Then Exit Do
                ObsX = ObsX + 0.01
            Loop
            SpcCriteriaX = ObsX * 2
            ' ObsX is reset so that the Y pass walks from the point directly below along Y only.
            ObsX = 0
            ObsY = 0.01
            LumObsZ = 1
            'iterate movement of observer away from point on y axis
            'until set 50% of direct flux at the point)
            Do
                DirectFluxReflectTotal = CalcPointValue(ObsX, ObsY, ObsZ, 0, 0, 0, False, False)
                If DirectFluxReflectTotal * 2 <= DirectFluxAtPoint Then Exit Do
                ObsY = ObsY + 0.01
            Loop
            SpcCriteriaY = ObsY * 2
        Else : SpcCriteriaX = 0 : SpcCriteriaY = 0
        End If
    End Sub

    ''' <summary>
    ''' Computes the room cavity ratio, the floor area and the effective ceiling and floor cavity
    ''' reflectances. The two reflectances are overwritten in place, so a second call on the same
    ''' variables would start from already-converted values.
    ''' </summary>
    Public Sub gsbCalcRCR(ByRef RoomX As Single, ByRef RoomY As Single, ByRef CavityHt As Single, ByRef CeilingCavity As Single, ByRef FloorCavity As Single, ByRef CeilingReflect As Single, ByRef WallReflect As Single, ByRef FloorReflect As Single, ByRef RCR As Single, ByRef area As Single)
        'calcualte rooom cavity ratio primary and auxilary
        RCR = 5 * CavityHt * (RoomX + RoomY) / (RoomX * RoomY)
        Dim RCRCeiling As Double = 5 * CeilingCavity * (RoomX + RoomY) / (RoomX * RoomY)
        Dim RCRFloor As Double = 5 * FloorCavity * (RoomX + RoomY) / (RoomX * RoomY)
        'calculate conversion factors
        Dim RFactorCeiling As Double = 0.026 + (0.503 * Exp(-(0.27 * RCRCeiling))) + (0.47 * Exp(-(0.119 * RCRCeiling)))
        Dim RFactorFloor As Double = 0.026 + (0.503 * Exp(-(0.27 * RCRFloor))) + (0.47 * Exp(-(0.119 * RCRFloor)))
        area = RoomX * RoomY
        ' This is the wall area of the ceiling cavity, its height times the room perimeter. A zero
        ' cavity height makes it 0 and leaves CeilingReflect untouched.
        Dim revArea As Single = CeilingCavity * RoomX * 2 + CeilingCavity * RoomY * 2
        Dim Numer As Double, Denom As Double, Factor As Double, Refl As Single, NewRefl As Single
        If revArea > 0 Then
            ' revParam is floor area over cavity wall area, so a shallow cavity gives a large
            ' value.
            Dim revParam As Single = area / revArea : Refl = CeilingReflect : Factor = RFactorCeiling
            Numer = (Refl * WallReflect * Factor * (2 * revParam * (1 - Factor) - Factor)) + (Refl * (Factor * Factor)) + (WallReflect * revParam * ((1 - Factor) * (1 - Factor)))
            Denom = 1 - (Refl * WallReflect * revParam * ((1 - Factor) * (1 - Factor))) - (WallReflect * (1 - (2 * revParam * (1 - Factor))))
            NewRefl = Numer / Denom : CeilingReflect = NewRefl
        End If
        ' The same conversion is repeated for the floor cavity with its own height and curve
        ' factor. A zero floor cavity leaves FloorReflect unchanged.
        revArea = FloorCavity * RoomX * 2 + FloorCavity * RoomY * 2
        If revArea > 0 Then
            Dim revParam As Single = area / revArea : Refl = FloorReflect : Factor = RFactorFloor
            Numer = (Refl * WallReflect * Factor * (2 * revParam * (1 - Factor) - Factor)) + (Refl * (Factor * Factor)) + (WallReflect * revParam * ((1 - Factor) * (1 - Factor)))
            Denom = 1 - (Refl * WallReflect * revParam * ((1 - Factor) * (1 - Factor))) - (WallReflect * (1 - (2 * revParam * (1 - Factor))))
            NewRefl = Numer / Denom : FloorReflect = NewRefl
        End If
    End Sub
    ''' <summary>
    ''' Returns road surface luminance at a point seen from an observer, using the module-level
    ''' luminaire position and a candela value supplied by the caller. Heights may be converted to
    ''' metres, and the result is scaled by the unit settings.
    ''' </summary>
    Public Function gfnCalcRoadLuminance(ByRef PtX As Double, ByRef PtY As Double, ByRef PtZ As Double, ByRef ObsX As Double, ByRef ObsY As Double, ByRef ObsZ As Double, ByRef CandelaValue As Double) As Single
        'calculate the luminance
        Dim HalfVertAngle As Single
        Dim TiX As Double
        Dim AOrigX As Double
        Dim TempOrient, TempAngle, TempTilt, TempDist As Single
        Dim TempLumOrient As Single
        Dim TransmX As Single
        Dim TransmY As Double
        Dim TransmHorizAngle As Single
        Dim TransmLum As Single

        'calcorienttilt of light to pt and get luminance for tilt
        gsbCalcOrientTilt(LuminaireX, LuminaireY, LuminaireZ, PtX, PtY, PtZ, TempOrient, TempAngle, TempTilt, TempDist, False)
        'calculate the local x,y values so we can get candela values
        HalfVertAngle = TempTilt
        TempLumOrient = TempOrient
        TransmX = Tan(HalfVertAngle * agiRadians)
        'calcorienttilt of the pt to observer
        gsbCalcOrientTilt(PtX, PtY, PtZ, ObsX, ObsY, ObsZ, TempOrient, TempAngle, TempTilt, TempDist, False)
        'now get the horiz angle
        TransmHorizAngle = TempLumOrient - TempOrient
        If TransmHorizAngle > 180 Then TransmHorizAngle = 360 - TransmHorizAngle
        If TransmHorizAngle < -180 Then TransmHorizAngle = 360 + TransmHorizAngle
        TransmHorizAngle = Abs(TransmHorizAngle)
        ' gsbRValue fills TransmY for this horizontal angle and tangent.
        Call gsbRValue(1, TransmHorizAngle, TransmX, TransmY, "", 0)
        Select Case ginDisplayUnits
            ' For display units 0 and 1, heights are divided by 3.28 (feet per metre), so the
            ' mounting height below is in metres.
            Case 0 To 1 : TiX = LuminaireZ / 3.28 : AOrigX = PtZ / 3.28
            Case Else : TiX = LuminaireZ : AOrigX = PtZ
        End Select
        TiX = TiX - AOrigX
        ' Only a luminaire above the point contributes; otherwise the result is 0.
        If TiX <= 0 Then gfnCalcRoadLuminance = 0 : Exit Function
        ' This is the value from gsbRValue times the candela, divided by 10000 and by the squared
        ' height. For example, 1000 * 500 / (10000 * 10²) = 0.5.
        TransmLum = (TransmY * CandelaValue / (10000 * (TiX * TiX)))
        ' 10.76 converts between the two numeric unit systems. A ginNumericUnits value other than
        ' 0 or 1 leaves the function returning 0.
        Select Case ginDisplayUnits
            Case 0 To 1
                Select Case ginNumericUnits
                    Case 0 : gfnCalcRoadLuminance = TransmLum
                    Case 1 : gfnCalcRoadLuminance = TransmLum / 10.76
                End Select
            Case Else
                Select Case ginNumericUnits
                    Case 0 : gfnCalcRoadLuminance = TransmLum * 10.76
                    Case 1 : gfnCalcRoadLuminance = TransmLum
                End Select
        End Select
    End Function
    ''' <summary>
    ''' Returns the angle in degrees at the observer between the vectors to Pt and to Lum. For
    ''' example, an observer at the origin, Pt (1,0,0) and Lum (0,1,0) give a dot product of 0 and a
    ''' result of 90.
    ''' </summary>
    Public Function gfnAngleBetween(ByRef ObsX As Double, ByRef ObsY As Double, ByRef ObsZ As Double, ByRef PtX As Double, ByRef PtY As Double, ByRef PtZ As Double, ByRef LumX As Double, ByRef LumY As Double, ByRef LumZ As Double) As Double
        Dim PtTempX, PtTempY, PtTempZ, LumTempX, LumTempY, LumTempZ, DotProduct, PtDist, LumDist As Double
        PtTempX = PtX - ObsX : PtTempY = PtY - ObsY : PtTempZ = PtZ - ObsZ
        LumTempX = LumX - ObsX : LumTempY = LumY - ObsY : LumTempZ = LumZ - ObsZ
        DotProduct = PtTempX * LumTempX + PtTempY * LumTempY + PtTempZ * LumTempZ
        PtDist = Sqrt(PtTempX * PtTempX + PtTempY * PtTempY + PtTempZ * PtTempZ)
        LumDist = Sqrt(LumTempX * LumTempX + LumTempY * LumTempY + LumTempZ * LumTempZ)
        If PtDist = 0 Or LumDist = 0 Then
            gfnAngleBetween = 0 ' can not calculate point is on top of observer
            Exit Function
        End If
        gfnAngleBetween = gfnACos(DotProduct / (PtDist * LumDist))
    End Function
    ''' <summary>
    ''' Interpolates a candela value from the loaded table for a vertical and horizontal angle. Both
    ''' angles are ByRef and are rewritten during normalization, so the caller's variables change.
    ''' Angles outside the data fold onto the stored range by symmetry, or return 0 where the data
    ''' has no coverage.
    ''' </summary>
    Public Function gfnCandelaValue(ByRef VertAngle As Single, ByRef HorAngle As Single) As Double
        'calculate the candela values at points
        Dim CUpBracket As Double
        Dim CDownBracket As Double
        Dim CValue As Double
        Dim UpVertBracket As Short
        Dim DownVertBracket As Short
        Dim UpDownHorBracket As Short
        Dim UpHorBracket As Short
        Dim LoopNo As Short
        'transform the vert/horizontal angle to reflect actual polar curve
        'determine if half circle or full circle photometry
        Select Case ginPhotoType
            Case 1
                'full circle photometry
                'normalize horizontal angle
                Select Case gsnHorAngles(ginNumberofHorAngles)
                    Case 90
                        'quadrant type
                        If HorAngle > 90 And HorAngle <= 180 Then 'E->S
                            HorAngle = 180 - HorAngle
                        ElseIf HorAngle > 180 And HorAngle < 270 Then 'S->W
                            HorAngle = HorAngle - 180
                        ElseIf HorAngle >= 270 And HorAngle <= 360 Then  'W->E
                            HorAngle = 360 - HorAngle
                        End If
                    Case 180
                        'bilateral type
                        'n->n, e->w
                        If HorAngle > 180 And HorAngle <= 360 Then  'W->E
                            HorAngle = 360 - HorAngle
                        End If
                    Case 270
                        'monocercal type
                        'n->s->n and e->w->e
                        If HorAngle >= 0 And HorAngle < 90 Then  'S->N or W->E
                            HorAngle = 180 - HorAngle
                        ElseIf HorAngle > 270 And HorAngle <= 360 Then  'N->S or E->W
                            HorAngle = 270 - (HorAngle - 270)
                        End If
                End Select
                'normalize vertical angle
                If VertAngle < 90 And gsnVertAngles(1) = 90 Then
                    'invalid angle for bilateral photometry below zero
                    gfnCandelaValue = 0 : Exit Function
                End If
                Select Case gsnVertAngles(ginNumberofVertAngles)
                    Case 90
                        'continuous horizon
                        If VertAngle > 90 And VertAngle < 270 Then
                            gfnCandelaValue = 0 : Exit Function
                        ElseIf VertAngle >= 270 And VertAngle <= 360 Then
                            VertAngle = 360 - VertAngle
                        End If
                    ' When the data ends at 180, angles past 180 mirror back. For example, 200
                    ' becomes 160.
                    Case 180
                        'nadir represented
                        If VertAngle > 180 And VertAngle <= 360 Then
                            VertAngle = 360 - VertAngle
                        End If
                End Select
            Case 2
                'half lamp
                'normalize vert/horiz angles from obliquity to
                '0 type photometric angles
                '           Cos(e) = Cos(A1) * Cos(A2)
                '           Tan(A4) = -Tan(A2) * Sin(e)
                '      where:   e=pt on 0 type photometric (gamma)
                '              A1=obliq vert angle (beta)
                '              A2=obliq horiz angle (alfa)
                '              A4=horiz 0 type on 0 type (phi)
                If VertAngle > 90 Or VertAngle < -90 Then
                    gfnCandelaValue = 0
                    Exit Function
                End If
                ' At exactly 90 degrees the general formula would take tan(90), so the four
                ' cardinal horizontal angles map directly and the others use ±90 degrees with the
                ' horizontal formula.
                If VertAngle = 90 Then
                    If HorAngle = 0 Then
                        VertAngle = 90 : HorAngle = 0
                    ElseIf HorAngle = 90 Then
                        VertAngle = 0 : HorAngle = -90
                    ElseIf HorAngle = 180 Then
                        VertAngle = -90 : HorAngle = 0
                    ElseIf HorAngle = 270 Then
                        VertAngle = 0 : HorAngle = 90
                    Else
                        If HorAngle > 90 And HorAngle < 270 Then
                            VertAngle = -90
                        Else
                            VertAngle = 90
                        End If
                        HorAngle = Atan(-Tan(HorAngle * agiRadians) * Sin(VertAngle * agiRadians)) * agiDegrees
                    End If
                Else
                    VertAngle = Atan(Cos(HorAngle * agiRadians) * Tan(VertAngle * agiRadians)) * agiDegrees
                    ' This line reads the VertAngle just rewritten by the line above, so their
                    ' order matters. For example, V = 30 and H = 0 give VertAngle = atan(tan 30) =
                    ' 30 and HorAngle = atan(0) = 0.
                    HorAngle = Atan(-Tan(HorAngle * agiRadians) * Sin(VertAngle * agiRadians)) * agiDegrees
                End If
                ' When the stored angles start at 0, negative results are mirrored to positive.
                If HorAngle < 0 And gsnHorAngles(1) = 0 Then
                    HorAngle = Abs(HorAngle)
                End If
                If VertAngle < 0 And gsnVertAngles(1) = 0 Then
                    VertAngle = Abs(VertAngle)
                End If
        End Select
        'force angles to valid data ranges
        'VertAngle and HorAngle must be within the data spread of values of
        'gnoVertAngles() and gnoHorAngles()
        'find the values in the angle arrays to interpolate in between
        UpVertBracket = ginNumberofVertAngles : DownVertBracket = ginNumberofVertAngles
        ' For example, with vertical angles 0, 5, 10, ..., an angle of 7.3 first finds 10 at
        ' LoopNo 3, giving brackets 2 and 3. An angle of 5.05 lies within 0.1 of 5, so both
        ' brackets collapse to 2.
        For LoopNo = 1 To ginNumberofVertAngles
            If gsnVertAngles(LoopNo) > VertAngle Then
                ' When the first angle above the request is 0 for this photometry type, the
                ' request is below the data, and the first stored value is returned directly.
                If ginPhotoType = agiTypeC And gsnVertAngles(LoopNo) = 0 Then
                    'full symmetry return cbpmcal if below zero for
                    'cbpm -- this is why angle is normalized above
                    gfnCandelaValue = gdbCandela(1, 1)
                    Exit Function
                Else
                    ' An angle below the first stored value uses the first row for both brackets.
                    If LoopNo = 1 Then
                        UpVertBracket = 1 : DownVertBracket = 1
                    Else
                        UpVertBracket = LoopNo - 1
                        'test for a range of 1 tenth of a degree to collapse to one
                        If Abs(gsnVertAngles(LoopNo - 1) - VertAngle) > 0.1 Then
                            DownVertBracket = LoopNo
                        Else
                            DownVertBracket = LoopNo - 1
                        End If
                    End If
                End If
                Exit For
            End If
        Next LoopNo
        ' Horizontal bracketing follows the same rules. UpDownHorBracket is the lower index and
        ' UpHorBracket the upper one.
        UpDownHorBracket = ginNumberofHorAngles : UpHorBracket = ginNumberofHorAngles
        For LoopNo = 1 To ginNumberofHorAngles
            If gsnHorAngles(LoopNo) > HorAngle Then
                If LoopNo = 1 Then
                    UpDownHorBracket = 1 : UpHorBracket = 1
                Else
                    UpDownHorBracket = LoopNo - 1
                    'test for a range of 1 tenth of a degree to collapse to one
                    If Abs(gsnHorAngles(LoopNo - 1) - HorAngle) > 0.1 Then
                        UpHorBracket = LoopNo
                    Else
                        UpHorBracket = LoopNo - 1
                    End If
                End If
                Exit For
            End If
        Next LoopNo
        'calculate value for point
        'We have candela values represented by the corners of the following
        'matrix (UPVERTBRACKET,UPDOWNHORBRACKET),(DOWNVERTBRACKET,UPHORBRACKET)
        'we have angle values represented by both vertical angles and horizontal
        'angles with the corresponding pt on the matrix corresponding
        'to the intersection points of these vertical and horizontal bracketing angles.
        'GDBCANDELA(z,x)
        gsbInterpolateOverloadDS(gdbCandela(UpDownHorBracket, UpVertBracket), gsnVertAngles(UpVertBracket), gdbCandela(UpDownHorBracket, DownVertBracket), gsnVertAngles(DownVertBracket), CUpBracket, VertAngle)
        gsbInterpolateOverloadDS(gdbCandela(UpHorBracket, UpVertBracket), gsnVertAngles(UpVertBracket), gdbCandela(UpHorBracket, DownVertBracket), gsnVertAngles(DownVertBracket), CDownBracket, VertAngle)
        gsbInterpolateOverloadDS(CUpBracket, gsnHorAngles(UpDownHorBracket), CDownBracket, gsnHorAngles(UpHorBracket), CValue, HorAngle)
        gfnCandelaValue = CValue
    End Function
    ''' <summary>
    ''' Computes the coefficient of utilization from RCR, the three reflectances and the up/down
    ''' fractions, using the caller's DirectRatio where gsbCalcCU uses its zonal factor. Here,
    ''' UtilityFactor holds the RCR curve value, not a zonal factor.
    ''' </summary>
    Public Function gfnCalcCUShort(ByRef RCR As Single, ByRef CeilingReflect As Single, ByRef WallReflect As Single, ByRef FloorReflect As Single, ByRef DirectRatio As Double, ByRef PercentUp As Single, ByRef PercentDown As Single) As Single
        'calculate utility ratio
        Dim UtilityFactor As Double = (0.026 + (0.503 * Exp(-(0.27 * RCR))) + (0.47 * Exp(-(0.119 * RCR))))
        ' RCR = 0 takes the closed form, because CRCLeft and CURight would otherwise be zero.
        If RCR = 0 Then Return (PercentDown + (CeilingReflect * PercentUp)) / (1 - (CeilingReflect * FloorReflect))
        'effective reflectances
        Dim Temp As Double
        Dim CRCLeft As Double = (1 - WallReflect) * (1 - UtilityFactor * UtilityFactor) * RCR
        Dim CRCRight As Double = (2.5 * WallReflect * (1 - UtilityFactor * UtilityFactor)) + (RCR * UtilityFactor * (1 - WallReflect))
        Dim CRCDenom As Double = CRCLeft / CRCRight
        Dim CRLeft As Double = (1 - CeilingReflect) * (1 + UtilityFactor)
        Dim CRRight As Double = 1 + (CeilingReflect * UtilityFactor)
        Dim CRDenom As Double = CRLeft / CRRight
        Dim FRLeft As Double = (1 - FloorReflect) * (1 + UtilityFactor)
        Dim FRRight As Double = 1 + (FloorReflect * UtilityFactor)
        Dim FRDenom As Double = FRLeft / FRRight
        'intermediate factors
        Temp = CRCDenom + CRDenom + FRDenom
        ' CULeft is the term weighted by (1 - DirectRatio); UDRatio below is weighted by
        ' DirectRatio itself.
        Dim CULeft As Double = (2.5 * WallReflect * CRCDenom * FRDenom * (1 - DirectRatio)) * PercentDown
        Dim CURight As Double = RCR * (1 - WallReflect) * (1 - FloorReflect) * Temp
        Dim UFLeft As Double = (CeilingReflect * CRDenom * FRDenom) * PercentUp
        Dim UFRight As Double = ((1 - CeilingReflect) * (1 - FloorReflect)) * Temp
        Dim UFCompl As Double = 1 - ((FloorReflect * FRDenom * (CRCDenom + CRDenom)) / ((1 - FloorReflect) * Temp))
        Dim UDRatio As Double = DirectRatio * PercentDown / (1 - FloorReflect)
        'calculate cu
        Return (CULeft / CURight) + (UFLeft / UFRight) + (UFCompl * UDRatio)
    End Function
End Module
