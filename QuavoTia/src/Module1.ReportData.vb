Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module Module1

    Public gsnVertAngles() As Single
    Private _cachedVertAngles() As Single
    Private _cachedCandela(,) As Double
    Private _cachedHorCount, _cachedVertCount As Short
    Private _cachedFactor As Single
    Public Function gfnCalcTargetLum(ByRef PtX As Double, ByRef PtY As Double, ByRef PtZ As Double, ByRef ObsX As Double, ByRef ObsY As Double, ByRef ObsZ As Double, ByRef TargetSize As Single, ByRef TargetReflect As Single, ByRef CandelaValue As Double) As Single
        Dim nnnn As Single,
            ClipAngleRad As Single, CorrLumZ As Double,
            CorrLumX As Double, CorrLumY As Single,
            DistConst As Single, CurVHAngle,
            CurVAngle, CurHAngle As Single,
            ClipPlane As Boolean,
            CosClipAngleRad As Double, SinClipAngleRad As Double,
            LumHAngle As Single

        ' ClipPlane is reset before each gsbCalcOrientTilt call because it is passed ByRef.
        ClipPlane = False
        Call gsbCalcOrientTilt(LuminaireX, LuminaireY, LuminaireZ, PtX, PtY, PtZ, CurHAngle, CurVHAngle, CurVAngle, nnnn, ClipPlane)
        ClipAngleRad = CurVAngle
        CosClipAngleRad = Math.Cos(ClipAngleRad * agiRadians)
        SinClipAngleRad = Math.Sin(ClipAngleRad * agiRadians)
        LumHAngle = CurHAngle
        ClipPlane = False
        ' This second call overwrites CurHAngle and CurVAngle. The luminaire-to-point horizontal
        ' angle and the cos and sin of its vertical angle must already be saved from the first
        ' call.
        Call gsbCalcOrientTilt(ObsX, ObsY, ObsZ, PtX, PtY, PtZ, CurHAngle, CurVHAngle, CurVAngle, nnnn, ClipPlane)
        ' Combines the luminaire heading with the observer-to-point heading. Values beyond 180 in
        ' magnitude after the single ±360 wrap count as facing away, and the result is 0.
        If CurHAngle > 90 Then
            CurHAngle = LumHAngle + (450 - CurHAngle)
        Else
            CurHAngle = LumHAngle + (90 - CurHAngle)
        End If
        If CurHAngle >= 360 Then CurHAngle = CurHAngle - 360 'if the angle is greater than 360 then subtract 360
        If CurHAngle <= -360 Then CurHAngle = CurHAngle + 360
        nnnn = Math.Abs(CurHAngle)
        ' In this branch the function value is never assigned, so it returns 0.
        If nnnn > 180 Then
            CorrLumY = 0
        Else
            ' Display units 0 and 1 divide heights by 3.28, from feet to metres. CorrLumX holds
            ' the point's height here.
            Select Case ginDisplayUnits
                Case 0, 1
                    CorrLumZ = LuminaireZ / 3.28
                    CorrLumX = PtZ / 3.28
                Case Else
                    CorrLumZ = LuminaireZ
                    CorrLumX = PtZ
            End Select
            DistConst = CorrLumZ - CorrLumX - TargetReflect * TargetSize
            ' A zero or negative height difference gives 0, so the division below never sees a
            ' zero or negative divisor.
            If DistConst > 0 Then
                CorrLumY = (CandelaValue * (CosClipAngleRad * CosClipAngleRad) * SinClipAngleRad _
                            * Math.Cos((90 - nnnn) * agiRadians) * TargetReflect) / (DistConst * DistConst * PiValue)
            Else
                CorrLumY = 0
            End If
            ' 10.76 converts between per square metre and per square foot. A ginNumericUnits value
            ' other than 0 or 1 leaves the function at 0.
            Select Case ginDisplayUnits
                Case 0, 1
                    Select Case ginNumericUnits
                        Case 0
                            gfnCalcTargetLum = CorrLumY
                        Case 1
                            gfnCalcTargetLum = CorrLumY / 10.76
                    End Select
                Case Else
                    Select Case ginNumericUnits
                        Case 0
                            gfnCalcTargetLum = CorrLumY * 10.76
                        Case 1
                            gfnCalcTargetLum = CorrLumY
                    End Select
            End Select
        End If
    End Function
    Public Function mfnMaxReflectance(ByRef Red As Integer, ByRef Green As Integer, ByRef Blue As Integer) As Single
        Dim Max As Integer
        Dim Scale As Single, Lum As Single
        Max = Red
        If Green > Max Then Max = Green
        If Blue > Max Then Max = Blue
        If Max > 0 Then
            ' The brightest channel is scaled to 255 before weighting, so the result is the best
            ' reflectance for that hue. The result is truncated to two decimals. Example:
            ' (255,0,0) gives 0.2125, stored as 0.21. All-zero input returns 0.
            Scale = 255 / Max
            Lum = (agiRedBandWeight * Red * Scale) + agiGreenBandWeight * Green * Scale + agiBlueBandWeight * Blue * Scale
            mfnMaxReflectance = Int(Lum / 255 * 100) / 100
        Else
            mfnMaxReflectance = 0
        End If
    End Function
    Public Sub gsbRGBValues(ByRef CurColor As Integer, ByRef Red As Integer, ByRef Green As Integer, ByRef Blue As Integer)
        Dim Color As Integer
        Color = CurColor
        ' The colour is packed with red in the low byte, green in the next and blue above.
        ' Example: 660510 gives Blue 10, Green 20, Red 30. Values of 16777216 or more push Blue
        ' above 255.
        Blue = Int(Color / (256 * 256))
        Color = Color - (Blue * 256 * 256)
        Green = Int(Color / 256)
        Red = Int(Color - (Green * 256))
    End Sub
    Public Sub gsbNemaType(ByRef Angle As Single, ByRef NemaType As String)
        ' Case ranges overlap at their ends and the first match wins, so 18, 29, 46, 70, 100 and
        ' 130 fall in the lower type. Example: 18 gives "1". Below 10 or above 180 gives "0".
        Select Case Angle
            Case 10 To 18
                NemaType = "1"
            Case 18 To 29
                NemaType = "2"
            Case 29 To 46
                NemaType = "3"
            Case 46 To 70
                NemaType = "4"
            Case 70 To 100
                NemaType = "5"
            Case 100 To 130
                NemaType = "6"
            Case 130 To 180
                NemaType = "7"
            Case Else
                NemaType = "0"
        End Select
    End Sub
    Public Sub gsbReportDataFlood(ByRef NemaTypeH As String, ByRef NemaTypeV As String,
                                  Optional ByRef HorBeamAngle As Single = 0,
                                  Optional ByRef VertBeamAngle As Single = 0,
                                  Optional ByRef HorFieldAngle As Single = 0,
                                  Optional ByRef VertFieldAngle As Single = 0)
        'This procedure finds the field and beam angles and the nema type for both the horizontal and vertical.
        'Reports N.A. if photometric type CIE
        Dim i As Integer, j As Integer, k As Integer, l As Integer
        Dim HMaxV As Short, VMaxH As Short
        Dim VertAngle As Single, MaxIntensVert As Double, MaxIntensVertRow As Single
        Dim HorAngle As Single, MaxIntensHor As Single, MaxIntensHorRow As Single
        Dim HalfIntens As Double, CurIntens1 As Double, CurIntens2 As Double
        Dim CurAngle1 As Single, CurAngle2 As Single
        Dim BeamAngle1 As Single, BeamAngle2 As Single
        Dim Found1 As Boolean, Found2 As Boolean
        ' Photometric type 1 returns N.A. Any optional angle arguments keep the caller's values.
        If ginPhotoType = agiTypeC Then 'if photometric type = CIE
            NemaTypeH = "N.A."
            NemaTypeV = "N.A."
            Exit Sub
        End If
        '************************************************************
        'This part finds which array sisition is a tilt of 0
        'This is needed because if only one Horizontal Angle is given then only an up and down angle will be given
        'The up/down angle must be doubled to equal the total beam angle
        For j = 1 To ginNumberofHorAngles
            If gsnHorAngles(j) = 0 Then
                HMaxV = j   'set equal to the row that equals 0 tilt
                Exit For
            End If
        Next j
        For i = 1 To ginNumberofVertAngles
            If gsnVertAngles(i) = 0 Then
                VMaxH = i   'set equal to the column that equals 0 tilt
                Exit For
            End If
        Next i
        'First, find the candlepower of the candela angles
        '***************************************************
        'The field angle is from the max intensity out to 10% intensity at the curve
        MaxIntensVert = 0  'Store the row of highest intensity in the vertical angles
        For j = 1 To ginNumberofHorAngles
            For i = 1 To ginNumberofVertAngles
                ' On equal candela the larger vertical angle wins. On equal candela at the same
                ' vertical angle the first horizontal row found is kept.
                If gdbCandela(j, i) > MaxIntensVert Then
                    MaxIntensVert = gdbCandela(j, i)
                    VertAngle = gsnVertAngles(i)
                    MaxIntensVertRow = i
                    HorAngle = gsnHorAngles(j)
                    MaxIntensHorRow = j
                ElseIf gdbCandela(j, i) = MaxIntensVert Then
                    If gsnVertAngles(i) > VertAngle Then 'verangle
                        MaxIntensVert = gdbCandela(j, i)
                        VertAngle = gsnVertAngles(i)
                        MaxIntensVertRow = i
                        HorAngle = gsnHorAngles(j)
                        MaxIntensHorRow = j
                    End If
                End If
            Next i
        Next j
        ' Despite its name, HalfIntens is 10% of the peak for the field angle. Example: a 20000 cd
        ' peak gives 2000 cd.
        HalfIntens = MaxIntensVert * 0.1 'find the field angle value by multiplying max intensity by 10%
        '************************************************
        'Search from mid intensity row up to the max intensity in the vertical angles to find the angle at 10% intensity
        'Once it is found the first time, don't look for > halfintens again
        Found1 = False : Found2 = False
        ' Walking up the row, the first step that rises through the threshold (≤ then ≥) is
        ' interpolated into BeamAngle1. Later crossings are ignored by Found1.
        For j = 1 To ginNumberofVertAngles - 1
            CurIntens1 = gdbCandela(MaxIntensHorRow, j)             'On the max intensity horizontal row
            CurAngle1 = gsnVertAngles(j)                        'find the half intensity angle
            CurIntens2 = gdbCandela(MaxIntensHorRow, j + 1)         'Look at the next candela angle in the same row
            CurAngle2 = gsnVertAngles(j + 1)                    'Find the curAngles for both candela
            If CurIntens1 <= HalfIntens And CurIntens2 >= HalfIntens And Not Found1 Then
                Found1 = True
                Call gsbInterpolateOverloadSD _
                    (CurAngle1 _
                    , CurIntens1 _
                    , CurAngle2 _
                    , CurIntens2 _
                    , BeamAngle1 _
                    , HalfIntens)
            End If
        Next j
        'Do the same as above, but from the highest angle down to the 0 degree tilt
        For j = ginNumberofVertAngles To 2 Step -1
            ' Walking down from the highest angle, the first rising step sets BeamAngle2, the
            ' upper edge.
            CurIntens1 = gdbCandela(MaxIntensHorRow, j)             'On the max intensity horizontal row
            CurAngle1 = gsnVertAngles(j)                        'find the half intensity angle
            CurIntens2 = gdbCandela(MaxIntensHorRow, j - 1)         'Look at the next candela angle in the same row
            CurAngle2 = gsnVertAngles(j - 1)                    'Find the curAngles for both candela
            If CurIntens1 <= HalfIntens And CurIntens2 >= HalfIntens And Not Found2 Then
                Found2 = True
                Call gsbInterpolateOverloadSD _
                    (CurAngle1 _
                    , CurIntens1 _
                    , CurAngle2 _
                    , CurIntens2 _
                    , BeamAngle2 _
                    , HalfIntens)
            End If
        Next j
        ' A side with no crossing is mirrored about 0 from the side that was found. Example: only
        ' an upper crossing at 15 gives -15 to 15, a 30 degree width.
        If Not Found1 Then BeamAngle1 = -BeamAngle2
        If Not Found2 Then BeamAngle2 = -BeamAngle1
        VertFieldAngle = BeamAngle2 - BeamAngle1
        ' In this first pass both angles start at 0. If neither crossing is found the width is 0,
        ' and it is reported as 180.
        If VertFieldAngle <= 0 Then VertFieldAngle = 180
        VertFieldAngle = gfnRoundOverloadS(VertFieldAngle, 1)
        'Find the horizontal field angle
        '******************************
        'The field angle is from the max intensity out to 10% intensity at the curve
        'Search from mid intensity row up to the max intensity in the horizontal angles to find the angle at 10% intensity
        'Once it is found the first time, don't look for > halfintens again
        Found1 = False : Found2 = False
        For j = 1 To ginNumberofHorAngles - 1
            CurIntens1 = gdbCandela(j, MaxIntensVertRow)             'On the max intensity horizontal row
            CurAngle1 = gsnHorAngles(j)                        'find the half intensity angle
            CurIntens2 = gdbCandela(j + 1, MaxIntensVertRow)         'Look at the next candela angle in the same row
            CurAngle2 = gsnHorAngles(j + 1)                    'Find the curAngles for both candela
            If CurIntens1 <= HalfIntens And CurIntens2 >= HalfIntens And Not Found1 Then
                Found1 = True
                Call gsbInterpolateOverloadSD _
                    (CurAngle1 _
                    , CurIntens1 _
                    , CurAngle2 _
                    , CurIntens2 _
                    , BeamAngle1 _
                    , HalfIntens)
            End If
        Next j
        'Do the same as above, but from the highest angle down to the 0 degree tilt
        For j = ginNumberofHorAngles To 2 Step -1
            CurIntens1 = gdbCandela(j, MaxIntensVertRow)             'On the max intensity horizontal row
            CurAngle1 = gsnHorAngles(j)                        'find the half intensity angle
            CurIntens2 = gdbCandela(j - 1, MaxIntensVertRow)         'Look at the next candela angle in the same row
            CurAngle2 = gsnHorAngles(j - 1)                    'Find the curAngles for both candela
            If CurIntens1 <= HalfIntens And CurIntens2 >= HalfIntens And Not Found2 Then
                Found2 = True
                Call gsbInterpolateOverloadSD _
                    (CurAngle1 _
                    , CurIntens1 _
                    , CurAngle2 _
                    , CurIntens2 _
                    , BeamAngle2 _
                    , HalfIntens)
            End If
        Next j
        If Not Found1 Then BeamAngle1 = -BeamAngle2
        If Not Found2 Then BeamAngle2 = -BeamAngle1
        HorFieldAngle = BeamAngle2 - BeamAngle1
        If HorFieldAngle <= 0 Then HorFieldAngle = 180
        HorFieldAngle = gfnRoundOverloadS(HorFieldAngle, 1)
        '**********************************************************
        Call gsbNemaType(HorFieldAngle, NemaTypeH)
        Call gsbNemaType(VertFieldAngle, NemaTypeV)
        'Beam Angles use this as the criteria for beam angle (50% of max intensity m candelas), same as IES 
        HalfIntens = MaxIntensVert * 0.5 'find the beam angle value by multiplying max intensity by 50%
        'Vertical Beam Angles
        '******************************
        'The beam angle is from the max intensity out to 50% intensity at the curve
        'Search from mid intensity row up to the max intensity in the vertical angles to find the angle at 50% intensity
        'Once it is found the first time, don't look for > halfintens again
        Found1 = False : Found2 = False
        ' HalfIntens is now 50% of the peak. Example: a 20000 cd peak gives 10000 cd.
        For j = 1 To ginNumberofVertAngles - 1
            CurIntens1 = gdbCandela(MaxIntensHorRow, j)             'On the max intensity horizontal row
            CurAngle1 = gsnVertAngles(j)                        'find the half intensity angle
            CurIntens2 = gdbCandela(MaxIntensHorRow, j + 1)         'Look at the next candela angle in the same row
            CurAngle2 = gsnVertAngles(j + 1)                    'Find the curAngles for both candela
            If CurIntens1 <= HalfIntens And CurIntens2 >= HalfIntens And Not Found1 Then
                Found1 = True
                Call gsbInterpolateOverloadSD _
                    (CurAngle1 _
                    , CurIntens1 _
                    , CurAngle2 _
                    , CurIntens2 _
                    , BeamAngle1 _
                    , HalfIntens)
            End If
        Next j
        'Do the same as above, but from the highest angle down to the 0 degree tilt
        For j = ginNumberofVertAngles To 2 Step -1
            CurIntens1 = gdbCandela(MaxIntensHorRow, j)             'On the max intensity horizontal row
            CurAngle1 = gsnVertAngles(j)                        'find the half intensity angle
            CurIntens2 = gdbCandela(MaxIntensHorRow, j - 1)         'Look at the next candela angle in the same row
            CurAngle2 = gsnVertAngles(j - 1)                    'Find the curAngles for both candela
            If CurIntens1 <= HalfIntens And CurIntens2 >= HalfIntens And Not Found2 Then
                Found2 = True
                Call gsbInterpolateOverloadSD _
                    (CurAngle1 _
                    , CurIntens1 _
                    , CurAngle2 _
                    , CurIntens2 _
                    , BeamAngle2 _
                    , HalfIntens)
            End If
        Next j
        If Not Found1 Then BeamAngle1 = -BeamAngle2
        If Not Found2 Then BeamAngle2 = -BeamAngle1
        VertBeamAngle = BeamAngle2 - BeamAngle1
        If VertBeamAngle <= 0 Then VertBeamAngle = 180
        VertBeamAngle = gfnRoundOverloadS(VertBeamAngle, 1)
        'Find the horizontal beam angle
        '******************************
        'The beam angle is from the max intensity out to 50% intensity at the curve
        'Search from mid intensity row up to the max intensity in the horizontal angles to find the angle at 50% intensity
        'Once it is found the first time, don't look for > halfintens again
        Found1 = False : Found2 = False
        For j = 1 To ginNumberofHorAngles - 1
            CurIntens1 = gdbCandela(j, MaxIntensVertRow)             'On the max intensity horizontal row
            CurAngle1 = gsnHorAngles(j)                        'find the half intensity angle
            CurIntens2 = gdbCandela(j + 1, MaxIntensVertRow)         'Look at the next candela angle in the same row
            CurAngle2 = gsnHorAngles(j + 1)                    'Find the curAngles for both candela
            If CurIntens1 <= HalfIntens And CurIntens2 >= HalfIntens And Not Found1 Then
                Found1 = True
                Call gsbInterpolateOverloadSD _
                    (CurAngle1 _
                    , CurIntens1 _
                    , CurAngle2 _
                    , CurIntens2 _
                    , BeamAngle1 _
                    , HalfIntens)
            End If
        Next j
        'Do the same as above, but from the highest angle down to the 0 degree tilt
        For j = ginNumberofHorAngles To 2 Step -1
            CurIntens1 = gdbCandela(j, MaxIntensVertRow)             'On the max intensity horizontal row
            CurAngle1 = gsnHorAngles(j)                        'find the half intensity angle
            CurIntens2 = gdbCandela(j - 1, MaxIntensVertRow)         'Look at the next candela angle in the same row
            CurAngle2 = gsnHorAngles(j - 1)                    'Find the curAngles for both candela
            If CurIntens1 <= HalfIntens And CurIntens2 >= HalfIntens And Not Found2 Then
                Found2 = True
                Call gsbInterpolateOverloadSD _
                    (CurAngle1 _
                    , CurIntens1 _
                    , CurAngle2 _
                    , CurIntens2 _
                    , BeamAngle2 _
                    , HalfIntens)
            End If
        Next j
        If Not Found1 Then BeamAngle1 = -BeamAngle2
        If Not Found2 Then BeamAngle2 = -BeamAngle1
        HorBeamAngle = BeamAngle2 - BeamAngle1
        If HorBeamAngle <= 0 Then HorBeamAngle = 180
        HorBeamAngle = gfnRoundOverloadS(HorBeamAngle, 1)
        '****************************
    End Sub
    Public Sub gsbReportDataRoad(ByRef IESClass As String, ByRef LongClass As String, ByRef Cutoff As String, Optional ByRef MaxCD As Double = 0, Optional ByRef MaxCD80 As Double = 0,
    Optional ByRef MaxCD90 As Double = 0)
        'This procedure finds the ies class and long class of the candela distribution
        Dim i As Integer, j As Integer, k As Integer
        Dim VertAngle As Single, HorAngle As Single,
            SideAngle As Double, TanVertAngle As Single,
            HorSideAngle As Single,
            LongnessText As String,
            LongnessMin As Single, LongnessMax As Single,
            ClassV As String,
            ClipAngleTan As Single,
            AllSided As Boolean,
            VertClippingPlane As Boolean, HorClippingPlane As Boolean,
            FullCutoff As Boolean, CurCutoffC As String, Max80 As Boolean, Max90 As Boolean,
            MaxCDHold As Double, VolAngle As Single, HorAngle1 As Single, ClassH As Short
        Dim SumLight As Double, TotLumens As Single,
            CurAngle1 As Single, CurCandela1 As Double,
            CurAngle2 As Single, CurCandela2 As Double,
            TargetAngle As Single
        'First calculate the maximum candlepower and intensity at 80 degrees
        If ginPhotoType = agiTypeB Then  'CIE
            ' In this routine photometric type 2 is the one reported as N.A. The optional maxima
            ' keep the caller's values.
            IESClass = "N.A."
            LongClass = "N.A."
            Cutoff = "N.A."
            Exit Sub
        End If
        'Calculate max candlepower and candlepower at 80 and 90 degrees
        MaxCD = 0 : MaxCD80 = 0 : MaxCD90 = 0
        Max80 = False : Max90 = False
        MaxCDHold = 0
        ' Horizontal rows run from last to first, so on equal candela at the same vertical angle
        ' the higher horizontal index is kept. Only vertical angles below 90 can set MaxCD.
        For j = ginNumberofHorAngles To 1 Step -1
            For i = 1 To ginNumberofVertAngles
                If gsnVertAngles(i) < 90 Then
                    If gdbCandela(j, i) > MaxCD Then
                        MaxCD = gdbCandela(j, i)
                        VertAngle = gsnVertAngles(i)
                        HorAngle = gsnHorAngles(j)
                    ElseIf gdbCandela(j, i) = MaxCD Then
                        If gsnVertAngles(i) > VertAngle Then 'verangle
                            MaxCD = gdbCandela(j, i)
                            VertAngle = gsnVertAngles(i)
                            HorAngle = gsnHorAngles(j)
                        End If
                    End If
                End If
                ' MaxCD80 takes the largest value anywhere from 80 up to below 90, not only at
                ' exactly 80. MaxCD90 needs exactly 90. MaxCDHold collects everything above 90.
                If gsnVertAngles(i) >= 80 And gsnVertAngles(i) < 90 Then
                    If gdbCandela(j, i) > MaxCD80 Then MaxCD80 = gdbCandela(j, i)
                    If gsnVertAngles(i) = 80 Then Max80 = True
                End If
                If gsnVertAngles(i) = 90 Then
                    If gdbCandela(j, i) > MaxCD90 Then MaxCD90 = gdbCandela(j, i)
                    Max90 = True
                End If
                If gsnVertAngles(i) > 90 Then
                    If gdbCandela(j, i) > MaxCDHold Then MaxCDHold = gdbCandela(j, i)
                End If
            Next i
        Next j
        ' Half of MaxCD, a candela value, passed to gfnIESClass.
        SideAngle = MaxCD / 2
        'If max candela at 80 and 90 degrees not found then Interpolate for it
        If Not Max80 Then
            ' Without an exact 80 degree angle, each row is interpolated at 80 between the angles
            ' that bracket it, and the largest result joins MaxCD80.
            For j = ginNumberofHorAngles To 1 Step -1
                For i = 1 To ginNumberofVertAngles - 1
                    If gsnVertAngles(i) < 80 And gsnVertAngles(i + 1) > 80 Then
                        CurAngle1 = gsnVertAngles(i)
                        CurCandela1 = gdbCandela(j, i)
                        CurAngle2 = gsnVertAngles(i + 1)
                        CurCandela2 = gdbCandela(j, i + 1)
                        TargetAngle = 80
                        Call gsbInterpolateOverloadDS(CurCandela1, CurAngle1, CurCandela2, CurAngle2, SumLight, TargetAngle)
                        SumLight = gfnRoundSysResOverloadD(SumLight)
                        If SumLight > MaxCD80 Then MaxCD80 = SumLight
                    End If
                Next i
            Next j
        End If
        ' Same as above for 90. If no pair of angles brackets 90, MaxCD90 stays 0.
        If Not Max90 Then
            For j = ginNumberofHorAngles To 1 Step -1
                For i = 1 To ginNumberofVertAngles - 1
                    If gsnVertAngles(i) < 90 And gsnVertAngles(i + 1) > 90 Then
                        CurAngle1 = gsnVertAngles(i)
                        CurCandela1 = gdbCandela(j, i)
                        CurAngle2 = gsnVertAngles(i + 1)
                        CurCandela2 = gdbCandela(j, i + 1)
                        TargetAngle = 90
                        Call gsbInterpolateOverloadDS(CurCandela1, CurAngle1, CurCandela2, CurAngle2, SumLight, TargetAngle)
                        SumLight = gfnRoundSysResOverloadD(SumLight)
                        If SumLight > MaxCD90 Then MaxCD90 = SumLight
                    End If
                Next i
            Next j
        End If
        ' A lumens-per-lamp value of -1 marks a file without lamp lumens, and no cutoff class is
        ' given.
        If gsnLumensPerLamp = -1 Then
            CurCutoffC = "N.A."
        Else
            'IES cutoff classification
            TotLumens = gsnTotalLumens 'TotalLumens for the lamps
            ' Limits are fractions of total lamp lumens. Example with 10000 lm: Full Cutoff needs
            ' nothing at or above 90 and at most 1000 cd from 80. Cutoff allows 250 cd and 1000
            ' cd. Semi-Cutoff allows 500 cd and 2000 cd.
            If MaxCD90 = 0 And MaxCDHold = 0 And MaxCD80 <= TotLumens * 0.1 Then
                CurCutoffC = "Full Cutoff"
            ElseIf MaxCD90 <= TotLumens * 0.025 And MaxCDHold <= TotLumens * 0.025 _
                And MaxCD80 <= TotLumens * 0.1 Then
                CurCutoffC = "Cutoff"
            ElseIf MaxCD90 <= TotLumens * 0.05 And MaxCDHold <= TotLumens * 0.05 _
                And MaxCD80 <= TotLumens * 0.2 Then
                CurCutoffC = "Semi-Cutoff"
            Else
                CurCutoffC = "Non-Cutoff"
            End If
        End If
        ' The IES test below uses gsnMaxCdVertAngle, gsnMaxCdHorAngle and gstCIEType. These are
        ' set outside this routine, not by the search above. gstCIEType is written by
        ' gsbReportDataIndoor, so that routine must run first for the Indirect check to apply.
        Cutoff = CurCutoffC
        'If no 90 degrees or more then shouldn't be reported as IES
        If gsnMaxCdVertAngle >= 90 Or gstCIEType = agiCIETypeIndirect Then
            'gsnMaxCdVertAngle is the max candle point in vertical angles
            'gstCIEType is the CIE classification of the distribution
            IESClass = "N.A."
            LongClass = "N.A."
        Else
            'Find the Longness Classification
            TanVertAngle = Math.Tan(VertAngle * agiRadians)
            ' Longness is the horizontal throw of the peak in mounting heights, tan(vertical),
            ' projected by sin(horizontal) when there are several horizontal angles. Example: 70
            ' and 90 give 2.75, Medium. 70 and 30 give 1.37, Short.
            If ginNumberofHorAngles = 1 Then
                ClipAngleTan = Math.Abs(TanVertAngle)
            Else
                ClipAngleTan = Math.Abs(Math.Sin(HorAngle * agiRadians) * TanVertAngle)
            End If
            ' Very Long is capped at 8 as the upper bound handed to gfnIESClass.
            If ClipAngleTan < 1 Then
                LongnessText = "Very Short"
                LongnessMin = 0
                LongnessMax = 1
            ElseIf ClipAngleTan < 2.25 Then
                LongnessText = "Short"
                LongnessMin = 1
                LongnessMax = 2.25
            ElseIf ClipAngleTan < 3.75 Then
                LongnessText = "Medium"
                LongnessMin = 2.25
                LongnessMax = 3.75
            ElseIf ClipAngleTan < 6 Then
                LongnessText = "Long"
                LongnessMin = 3.75
                LongnessMax = 6
            Else
                LongnessText = "Very Long"
                LongnessMin = 6
                LongnessMax = 8
            End If
            LongClass = LongnessText
            'All Sided true if the last horizontal angle is 270 or 360 degrees
            AllSided = (gsnHorAngles(ginNumberofHorAngles) = 360 Or gsnHorAngles(ginNumberofHorAngles) = 270)
            ' A file whose last horizontal angle is 0 has one plane and is taken as Type V.
            If gsnHorAngles(ginNumberofHorAngles) = 0 Then
                ClassV = "Type V"
            Else
                'Now determine the vertical classification
                'First check for type 5 candela angles are same in all horizontal directions
                VertClippingPlane = True
                ' Type V also when every horizontal row matches the next at all angles below 90.
                For j = 1 To ginNumberofHorAngles - 1
                    For i = 1 To ginNumberofVertAngles
                        If gsnVertAngles(i) < 90 Then
                            If gdbCandela(j, i) <> gdbCandela(j + 1, i) Then
                                VertClippingPlane = False
                                Exit For
                            End If
                        End If
                    Next i
                    If Not VertClippingPlane Then Exit For
                Next j
                If VertClippingPlane Then 'TYPE V
                    ClassV = "Type V"
                ElseIf gfnTypeVS() Then
                    ClassV = "Type VS"
                Else
                    ' A peak on the 90 to 270 side with a non-zero vertical angle is not classed.
                    If gsnMaxCdHorAngle > 90 And gsnMaxCdHorAngle < 270 And gsnMaxCdVertAngle > 0 Then
                        ClassV = "N.A."
                        LongClass = "N.A."
                    Else
                        'Test for a Type IV
                        VolAngle = 2.75 : FullCutoff = False
                        ' Widths are tried from widest to narrowest (2.75, 1.75, 1), and the first
                        ' pass wins, so the order matters. For all-sided files a pass must also
                        ' hold with FullCutoff set, or the result is N.A.
                        If gfnIESClass(LongnessMin, LongnessMax, VolAngle, SideAngle, FullCutoff) Then
                            If AllSided Then
                                'Test for Full Cutoff
                                FullCutoff = True
                                If gfnIESClass(LongnessMin, LongnessMax, VolAngle, SideAngle, FullCutoff) Then
                                    ClassV = "Type IV"
                                Else
                                    ClassV = "N.A."
                                    LongClass = "N.A."
                                End If
                            Else
                                ClassV = "Type IV"
                            End If
                        Else
                            'Test for a Type III
                            VolAngle = 1.75 : FullCutoff = False
                            If gfnIESClass(LongnessMin, LongnessMax, VolAngle, SideAngle, FullCutoff) Then
                                If AllSided Then
                                    'Test for Full Cutoff
                                    FullCutoff = True
                                    If gfnIESClass(LongnessMin, LongnessMax, VolAngle, SideAngle, FullCutoff) Then
                                        ClassV = "Type III"
                                    Else
                                        ClassV = "N.A."
                                        LongClass = "N.A."
                                    End If
                                Else
                                    ClassV = "Type III"
                                End If
                            Else
                                'Test for a Type II
                                VolAngle = 1 : FullCutoff = False
                                If gfnIESClass(LongnessMin, LongnessMax, VolAngle, SideAngle, FullCutoff) Then
                                    If AllSided Then
                                        'Test for Full Cutoff
                                        FullCutoff = True
                                        If gfnIESClass(LongnessMin, LongnessMax, VolAngle, SideAngle, FullCutoff) Then
                                            ClassV = "Type II"
                                        Else
                                            ClassV = "N.A."
                                            LongClass = "N.A."
                                        End If
                                    Else
                                        ClassV = "Type II"
                                    End If
                                Else 'TYPE I
                                    If Not AllSided Then
                                        ClassV = "Type I"
                                    Else
                                        ClassV = "Type I"
                                        'Check for Full Cutoff in all horizontal angles, use Type IV, III and II parameters
                                        VolAngle = 2.75 : FullCutoff = True
                                        If gfnIESClass(LongnessMin, LongnessMax, VolAngle, SideAngle, FullCutoff) Then
                                            ClassV = "N.A."
                                            LongClass = "N.A."
                                        End If
                                        VolAngle = 1.75 : FullCutoff = True
                                        If gfnIESClass(LongnessMin, LongnessMax, VolAngle, SideAngle, FullCutoff) Then
                                            ClassV = "N.A."
                                            LongClass = "N.A."
                                        End If
                                        VolAngle = 1 : FullCutoff = True
                                        If gfnIESClass(LongnessMin, LongnessMax, _
                                        VolAngle, SideAngle, FullCutoff) Then
                                            ClassV = "N.A."
                                            LongClass = "N.A."
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            IESClass = ClassV
        End If
    End Sub
    Public Sub gsbReportDataIndoor(ByRef CIEType As String)
        Dim i As Integer, j As Integer, k As Integer, l As Integer,
            TotalDown As Single, TotalUp As Single,
            CosAngle As Single, AvgCandela As Single
        Dim SolidAngle As Single,
        TotalLumens As Single, PercentUp As Single,
            PercentDown As Single,
            numOfAngles As Short
        Dim SumLight As Single,
            CandelaLimitP() As Single,
            ConeAngleP() As Single, PreviousTotalP() As Single,
            HorAngle As Single
        ' Exits with N.A. on photometric type 2 or a lumens value of -1. gstCIEType is still
        ' updated so the road routine sees N.A.
        If ginPhotoType = agiTypeB Or gsnTotalLumens = -1 Then 'CIE
            CIEType = "N.A."
            gstCIEType = CIEType
            Exit Sub
        End If
        'First Calculate total percent of lumens falling inside and outside  from 0 to 90 degrees
        TotalLumens = gsnTotalLumens
        TotalDown = 0
        TotalUp = 0
        numOfAngles = 2
        ReDim CandelaLimitP(numOfAngles), ConeAngleP(numOfAngles)
        HorAngle = 90
        ' Cones are 90 (downward) and 180 (whole sphere). Index 0 is left unset and stays 0.
        For i = 1 To numOfAngles
            ConeAngleP(i) = HorAngle
            HorAngle = HorAngle + 90
        Next i
        If ginNumberofHorAngles = 1 Then
            'For a 1 horizontal angle photometric file.
            'consider the solid angle to be annular along the mounting surface
            'from 0 to theta.
            For i = 1 To ginNumberofVertAngles - 1
                'Find the solid angle
                SolidAngle = (Math.Cos(gsnVertAngles(i + 1) * agiRadians) - Math.Cos(gsnVertAngles(i) * agiRadians)) * 2 * PiValue
                ' The band's solid angle comes out negative for rising angles, hence the Math.Abs
                ' below. With a single horizontal angle only half of each band's average-candela
                ' flux is added.
                AvgCandela = ((gdbCandela(1, i) + gdbCandela(1, i + 1)) / 2)
                For k = 1 To numOfAngles
                    If gsnVertAngles(i) < ConeAngleP(k) And gsnVertAngles(i + 1) <= ConeAngleP(k) Then
                        CandelaLimitP(k) = CandelaLimitP(k) + Math.Abs(SolidAngle * AvgCandela / 2)
                    End If
                Next k
            Next i
        Else
            For j = 1 To ginNumberofHorAngles - 1
                'Find the solid angle of each block
                For i = 1 To ginNumberofVertAngles - 1
                    'Find the solid angle
                    SolidAngle = (Math.Cos(gsnVertAngles(i + 1) * agiRadians) - Math.Cos(gsnVertAngles(i) * agiRadians)) * 2 * PiValue
                    ' Each block gets the share Δh / last horizontal angle of the full annular
                    ' band. Example: a last angle of 90 and Δh of 22.5 give a divisor of 4, so the
                    ' blocks of a quadrant file add up to a full 360 degree band.
                    SolidAngle = SolidAngle / (gsnHorAngles(ginNumberofHorAngles) / (gsnHorAngles(j + 1) - gsnHorAngles(j)))
                    'Find lumens in the block
                    AvgCandela = ((gdbCandela(j, i) + gdbCandela(j, i + 1) + gdbCandela(j + 1, i) _
                        + gdbCandela(j + 1, i + 1)) / 4)
                    For k = 1 To numOfAngles
                        ' A band that straddles 90 degrees, such as 85 to 95, fails the test for
                        ' the 90 degree cone and is counted only in the 180 degree cone, so after
                        ' differencing it ends up in the upward total.
                        If gsnVertAngles(i) < ConeAngleP(k) And gsnVertAngles(i + 1) <= ConeAngleP(k) Then
                            CandelaLimitP(k) = CandelaLimitP(k) + Math.Abs(SolidAngle * AvgCandela)
                        End If
                    Next k
                Next i
            Next j
        End If
        'Find differance of each candela limit
        ReDim PreviousTotalP(numOfAngles)
        ' The copy must be taken before the loop below, because that loop overwrites CandelaLimitP
        ' in place while still reading the earlier cumulative values.
        For i = 1 To numOfAngles
            PreviousTotalP(i) = CandelaLimitP(i)
        Next i
        For i = 1 To numOfAngles
            ' CandelaLimitP holds cumulative totals, 0 to 90 and 0 to 180. Subtracting the copy of
            ' the previous cone turns them into bands. Index 0 is never filled, so the first band
            ' subtracts 0. Example: cumulative 800 and 1000 give 800 down and 200 up.
            CandelaLimitP(i) = gfnRoundOverloadS(CandelaLimitP(i) - PreviousTotalP(i - 1), 0)
            If ConeAngleP(i) <= 90 Then
                TotalDown = TotalDown + CandelaLimitP(i)
            Else
                TotalUp = TotalUp + CandelaLimitP(i)
            End If
        Next i
        SumLight = TotalDown + TotalUp
        ' With no flux both percentages stay 0 and the type falls through to Indirect.
        If SumLight > 0 Then
            PercentDown = TotalDown / SumLight
            PercentUp = TotalUp / SumLight
        End If
        ' The type comes from the downward share alone. Example: 0.8 gives Semi-Direct.
        If PercentDown >= 0.9 Then
            CIEType = agiCIETypeDirect
        ElseIf PercentDown >= 0.6 Then
            CIEType = agiCIETypeSemiDirect
        ElseIf PercentDown >= 0.4 Then
            CIEType = agiCIETypeGeneralDiffuse
        ElseIf PercentDown >= 0.1 Then
            CIEType = agiCIETypeSemiIndirect
        Else
            CIEType = agiCIETypeIndirect
        End If
        gstCIEType = CIEType
    End Sub
    Public Sub gsbCalcGlareMark(ByRef FlashArea As Single, ByRef ColorConst As Single, ByRef LumAvg As Single, ByRef NoPerKm As Short, ByRef SpecificLumIndex As Single, ByRef GlareMark As Single)
        Dim Lum80 As Double, Lum88 As Double, LumRatio As Double
        Dim LogLumRatio As Double, LogLum80 As Double
        ' Any zero input leaves SpecificLumIndex and GlareMark unchanged, which also keeps zero
        ' out of Math.Log. Negative inputs still reach Math.Log.
        If FlashArea = 0 Or LuminaireZ = 0 Or NoPerKm = 0 Or LumAvg = 0 Then Exit Sub 'We are not calculating glare mark
        Lum80 = gfnCandelaValue(80, 270)
        Lum88 = gfnCandelaValue(88, 270)
        ' Lum88 is floored at 1 so the ratio never divides by zero. The ratio is then capped at
        ' 50.
        If Lum88 < 1 Then Lum88 = 1
        LumRatio = (Lum80 / Lum88)
        If LumRatio > 50 Then LumRatio = 50
        If Lum80 <= 0 Then
            LogLum80 = 0
        Else
            LogLum80 = Math.Log(Lum80)
        End If
        If LumRatio <= 1 Then
            LogLumRatio = 0
        Else
            LogLumRatio = Math.Log(LumRatio)
        End If
        SpecificLumIndex = -((3.31 * LogLum80)) + (1.3 * Math.Sqrt(0.434295 * LogLumRatio) / 0.434295) - (0.08 * LogLumRatio) _
                            + (1.29 * Math.Log(FlashArea))
        ' 0.434295 is 1/ln 10, turning the natural logs above into base-10 logs.
        SpecificLumIndex = 13.84 + 0.434295 * SpecificLumIndex + ColorConst
        GlareMark = (0.97 * Math.Log(LumAvg)) + (4.41 * Math.Log(LuminaireZ)) - (1.46 * Math.Log(NoPerKm))
        GlareMark = SpecificLumIndex + 0.434295 * GlareMark
    End Sub
    Public Function gfnCalcRoadVeilLum(ByRef PtX As Double, ByRef PtY As Double, ByRef PtZ As Double, ByRef ObsX As Double, ByRef ObsY As Double, ByRef ObsZ As Double, ByRef Ev As Single, ByRef GridOrient As Single, ByRef KFactor As Single, ByRef CutoffAngle As Single, ByRef CIE30 As Boolean, ByRef ExcludeSmall As Boolean, ByRef ExcludeLarge As Boolean, ByRef AltKFactor As Single) As Single
        'Get the coordinate correct in the Orientation of the design
        'Calc the angle between the observer and the point
        'if greater than .1 or less than one point and less than cutoff angle calculate
        Dim SpecificAngle As Single, GlareAngle As Single, GlareBot As Double, _
            GlareSide As Double, GlareHoz As Double, GlareVert As Double, _
            SinGrid As Double, CosGrid As Double, AdjGlareHoz As Double, AdjGlareVert As Double, _
            CorrLumX As Double, CorrLumY As Double, CorrObsX As Double, CorrObsY As Double, _
            CorrPtX As Double, CorrPtY As Double
        Dim ApplyKFactor As Boolean
        Dim ApplyAltKFactor As Boolean

        ' Rotating luminaire, observer and point by GridOrient lines X up with the viewing
        ' direction used below.
        If GridOrient <> 0 Then
            CosGrid = Math.Cos(GridOrient * agiRadians)
            SinGrid = Math.Sin(GridOrient * agiRadians)
            CorrLumX = LuminaireX * CosGrid + LuminaireY * -SinGrid
            CorrLumY = LuminaireX * SinGrid + LuminaireY * CosGrid
            CorrObsX = ObsX * CosGrid + ObsY * -SinGrid
            CorrObsY = ObsX * SinGrid + ObsY * CosGrid
            CorrPtX = PtX * CosGrid + PtY * -SinGrid
            CorrPtY = PtX * SinGrid + PtY * CosGrid
        Else
            CorrLumX = LuminaireX
            CorrLumY = LuminaireY
            CorrObsX = ObsX
            CorrObsY = ObsY
            CorrPtX = PtX
            CorrPtY = PtY
        End If
        ' GlareSide is the luminaire's sideways offset from the point. GlareHoz is its height
        ' above the observer's eye.
        GlareSide = CorrLumY - CorrPtY
        GlareHoz = LuminaireZ - ObsZ
        GlareVert = System.Math.Sqrt(GlareSide * GlareSide + GlareHoz * GlareHoz)
        ' GlareBot is the forward distance from observer to luminaire. When it is 0, GlareAngle
        ' stays 0 and the result is 0.
        GlareBot = CorrObsX - CorrLumX
        If GlareBot <> 0 Then
            GlareBot = System.Math.Abs(GlareBot)
            SpecificAngle = System.Math.Atan(GlareVert / GlareBot)
            GlareAngle = SpecificAngle * agiDegrees
            ' When the sideways offset rounds to 0, the angle is nudged by 1 degree: down when the
            ' luminaire is at or below eye level, up otherwise.
            If gfnRoundSysResOverloadD(GlareSide) = 0 Then
                If LuminaireZ <= ObsZ Then
                    GlareAngle = GlareAngle - 1
                Else
                    GlareAngle = GlareAngle + 1
                End If
            End If
        End If
        gfnCalcRoadVeilLum = 0
        Dim ApplyCandelaCalc As Boolean
        If GlareAngle > 0 Then
            ApplyCandelaCalc = True
            Select Case GlareAngle
                ' Angles between 0 and 0.1 match neither case and are still computed. The
                ' alternate factor applies only from 0.1 to 1.5, when those angles are included
                ' and AltKFactor is positive.
                Case 0.1 To 1.5
                    If ExcludeSmall Then
                        ApplyCandelaCalc = False
                    Else
                        If AltKFactor > 0 Then
                            ApplyAltKFactor = True
                        End If
                    End If
                Case Is > 60
                    If ExcludeLarge Then ApplyCandelaCalc = False
            End Select
            If ApplyCandelaCalc Then
                If Not ((CorrObsX - CorrLumX = 0) Or (SpecificAngle = 0)) Then
                    ' Only luminaires whose elevation above the eye is within CutoffAngle
                    ' contribute.
                    GlareBot = Math.Atan((LuminaireZ - ObsZ) / Math.Abs(CorrObsX - CorrLumX)) * agiDegrees
                    If GlareBot <= CutoffAngle Then
                        If GlareAngle < 2 Then
                            ' The exponent is 2.3 - 0.7·log10(angle) below 2 degrees and 2 above.
                            ' Example: at 1 degree it is 2.3 and the power is 1, so the result is
                            ' KFactor·Ev. At 10 degrees the power is 100, giving Ev/10 when
                            ' KFactor is 10.
                            GlareSide = (2.3 - 0.7 * (Math.Log(GlareAngle) / Math.Log(10)))
                        Else
                            GlareSide = 2
                        End If
                        GlareHoz = Math.Pow(GlareAngle, GlareSide)
                        If GlareHoz <> 0 Then
                            If CIE30 Then
                                ' Uses SpecificAngle in radians. Example: 0.1 rad gives 0.3·Ev.
                                gfnCalcRoadVeilLum = 0.003 * Ev / (SpecificAngle * SpecificAngle)
                            Else
                                If ApplyAltKFactor Then 
                                    ' The AltKFactor multiplies only the 5/θ² term. Example: at 1
                                    ' degree with AltKFactor 1 the result is 15·Ev.
                                    gfnCalcRoadVeilLum = Ev * ((10 / Math.Pow(GlareAngle, 3)) + (5 / Math.Pow(GlareAngle, 2) * AltKFactor))
                                Else
                                    gfnCalcRoadVeilLum = KFactor * Ev / GlareHoz
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Function
End Module
