' Resamples the current photometric grid through a group of luminaires and sums their
' contributions onto a new angle grid. gsbCombinePhotoData parses lateral and vertical
' start/end/step strings into angle lists and turns each angle pair into a target point at the
' test distance. For each luminaire it then calls gsbLuminaireLocation and takes the value
' CalcPointValue returns for each point, weighted by Factor. Finally it overwrites the global
' angle counts, angle arrays, gdbCandela and photo type. ToInvariantString formats numbers with
' the invariant culture, so "." is the decimal separator under any locale.
Option Strict Off
Option Explicit On
Partial Module Module1

    Structure LCSRatingType
        '________________________________________________________________________________________________________
        'Purpose:
        'Set variable type for all rating system variables
        '________________________________________________________________________________________________________
        Dim RatingSysVer As String
        Dim RatingDesc As String
        Dim ZoneSeparator As String
        Dim Rating As String
        Dim CompleteRatingDesc As String
        Dim LCSRatingZones() As LCSRatingZoneType
    End Structure

    Structure LCSRatingZoneType
        '________________________________________________________________________________________________________
        'Purpose:
        'Set variable type for all rating system variables
        '________________________________________________________________________________________________________
        Dim Rating As String
        Dim Desc As String
        Dim NumberRatings As Short
        Dim RatingID() As String
        Dim NumberLCSZones As Short
        Dim LCSZoneID() As String
        Dim AsyLumLimits(,) As Single
        Dim SymLumLimits(,) As Single
    End Structure

    ' constant values

    ' Global Goniometric variables

    Public Sub gsbCombinePhotoData(ByRef NewCandlePW() As Double, ByRef LatConvert As String, ByRef VertConvert As String, ByRef ConvertType As Short, ByRef TestDistance As Single, ByRef RelativeX() As Double, ByRef RelativeY() As Double, ByRef RelativeZ() As Double, ByRef RelativeOrient() As Single, ByRef Tilt() As Single, ByRef Roll() As Single, ByRef Spin() As Single, ByRef Factor() As Single, ByRef CutOffAngle() As Single)

        'Purpose:Convert goniometric data from whatever format it is in to IES type c. Assumes data is in candela/flux.
        'Allows for variable intervals

        Dim ibItemCount As Short
        Dim iRC As Integer
        Dim Values() As Single
        Dim LatStart() As Single, LatEnd() As Single, LatAdd() As Single, Latitude() As Single, J As Int32, k As Int32, Temp As Single, z As Int32
        Dim VertStart() As Single, vertEnd() As Single, VerticalAdd() As Single, Vertical() As Single, VertI As Integer
        Dim CandCount As Integer
        Dim I As Integer
        Dim x1, LumCount As Long
        Dim IId As Integer
        Dim DistX(), DistY(), DistZ() As Double, VangleDeg() As Single
        Dim Distx1, DistY1, DistZ1 As Double
        Dim hAngle, vAngle As Single
        'Calc Variables
        Dim AimVert, AimLat As Single
        Dim PhotoFlux As Double
        Dim BContinue, Gridlog As Boolean
        Dim MaxDecimals, decimals, pos As Integer
        Dim CurrVal As String

        'Privy to
        'gsnVertAngles() As Single,gsnHorAngles() As Single
        'gdbCandela() As Double
        '________________________________________________________________________________________________________

        MaxDecimals = 0
        ' The decimal precision of the old candela values is measured first, because gdbCandela is
        ' cleared by a ReDim near the end and that precision is reused for rounding the new
        ' values.
        For I = 1 To ginNumberofHorAngles
            For J = 1 To ginNumberofVertAngles
                ' The digits after "." in the Double's invariant string form are counted, so
                ' 12.345 gives 3.
                CurrVal = gdbCandela(I, J).ToString(System.Globalization.CultureInfo.InvariantCulture)
                pos = InStr(CurrVal, ".")
                If pos > 0 Then
                    decimals = (Len(CurrVal) - pos)
                Else
                    decimals = 0
                End If
                If decimals > MaxDecimals Then
                    MaxDecimals = decimals
                End If
            Next J
        Next I
        ' The cap means the final rounding never keeps more than seven decimal places.
        If MaxDecimals > 7 Then MaxDecimals = 7

        'Split up the latitude angle string
        CandCount = 0
        ' LatConvert is read as start, end, step triples from Values starting at index 1, so its
        ' items should come in complete groups of three.
        Call gsbBreakup(LatConvert, Values, ibItemCount)
        iRC = ibItemCount / 3
        ReDim LatStart(iRC), LatEnd(iRC), LatAdd(iRC)
        k = 0
        For I = 1 To ibItemCount Step 3
            k = k + 1
            LatStart(k) = Values(I)
            LatEnd(k) = Values(I + 1)
            LatAdd(k) = Values(I + 2)
            ' This count only sizes the array. For 0, 90, 22.5 it gives (90-0)/22.5+1 = 5. Because
            ' CandCount is an Integer, fractional results are rounded, and the real count is taken
            ' later.
            CandCount = CandCount + (((LatEnd(k) - LatStart(k)) / LatAdd(k)) + 1)
        Next I

        'Calc latitude angles
        ReDim Latitude(CandCount)
        k = 0
        For I = 1 To iRC
            Temp = gfnRoundSysResOverloadS(LatStart(I))
            ' The start angle is always stored once, even if it lies past the end. Rounding after
            ' each step keeps float drift from skipping the end value, giving 0, 22.5, 45, 67.5,
            ' 90. The count is taken from the angles stored.
            Do
                k = k + 1
                Latitude(k) = Temp
                Temp = Temp + LatAdd(I)
                Temp = gfnRoundSysResOverloadS(Temp)
            Loop Until Temp > LatEnd(I)
        Next I
        ' CandCount becomes the number of angles actually stored, which can differ from the
        ' estimate when a range does not divide evenly.
        CandCount = k

        'Get the Vert angle
        VertI = 0
        ' The vertical angles follow the same triple scheme as the lateral ones and reuse Values.
        Call gsbBreakup(VertConvert, Values, ibItemCount)
        iRC = ibItemCount / 3
        ReDim VertStart(iRC), vertEnd(iRC), VerticalAdd(iRC)
        k = 0
        For I = 1 To ibItemCount Step 3
            k = k + 1
            VertStart(k) = Values(I)
            vertEnd(k) = Values(I + 1)
            VerticalAdd(k) = Values(I + 2)
            VertI = VertI + (((vertEnd(k) - VertStart(k)) / VerticalAdd(k)) + 1)
        Next I

        ReDim Vertical(VertI)
        k = 0
        For I = 1 To iRC
            Temp = gfnRoundSysResOverloadS(VertStart(I))
            Do
                k = k + 1
                Vertical(k) = Temp
                Temp = Temp + VerticalAdd(I)
                Temp = gfnRoundSysResOverloadS(Temp)
            Loop Until Temp > vertEnd(I)
        Next I
        ' VertI likewise becomes the count of vertical angles actually stored.
        VertI = k
        'Now calc total candelas and store data
        z = VertI * CandCount
        ' There is one point per lateral and vertical pair, ordered lateral first. Index IId =
        ' (I-1)*VertI + J, so 5 lateral by 19 vertical angles gives 95 points. The storage loop at
        ' the end relies on this same order.
        ReDim DistX(z), DistY(z), DistZ(z), VangleDeg(z)
        ' Preserve keeps any values the caller already placed in NewCandlePW, and the sums below
        ' add onto them.
        ReDim Preserve NewCandlePW(z)


        IId = 1
        For I = 1 To CandCount
            For J = 1 To VertI
                hAngle = Latitude(I)
                vAngle = Vertical(J)
                VangleDeg(IId) = vAngle
                ' For ConvertType 1, ±90 is nudged to ±89.99 because the tangent grows without
                ' bound there. Each point lies on the plane Z = 0: with v = 0 and h = 45, X = 0
                ' and Y = -TestDistance.
                If ConvertType = 1 Then '
                    'Convert
                    If vAngle = 90 Then
                        vAngle = 89.99
                    ElseIf vAngle = -90 Then
                        vAngle = -89.99
                    End If
                    If hAngle = 90 Then
                        hAngle = 89.99
                    ElseIf hAngle = -90 Then
                        hAngle = -89.99
                    End If

                    'Convert to radians
                    vAngle = vAngle * agiRadians
                    hAngle = hAngle * agiRadians
                    'Calc the x,y,z coords
                    DistX(IId) = Math.Tan(vAngle) * TestDistance
                    DistY(IId) = -Math.Tan(hAngle) / Math.Cos(vAngle) * TestDistance
                    DistZ(IId) = 0
                Else
                    ' In the other branch the vertical angle is polar. Below 90 the point lies on
                    ' Z = 0 at radius tan(v)*TestDistance, so v = 45, h = 0 gives X =
                    ' TestDistance, Y = 0. Exactly 90 puts it on a circle at height TestDistance,
                    ' and above 90 it goes on a plane at twice that height.
                    Select Case vAngle

                        Case 90

                            hAngle = hAngle * agiRadians
                            DistX(IId) = Math.Cos(hAngle) * TestDistance
                            DistY(IId) = Math.Sin(hAngle) * TestDistance
                            DistZ(IId) = TestDistance
                        Case Is > 90

                            vAngle = vAngle * agiRadians
                            hAngle = hAngle * agiRadians
                            DistX(IId) = -(Math.Cos(hAngle) * Math.Tan(vAngle) * TestDistance)
                            DistY(IId) = -(Math.Sin(hAngle) * Math.Tan(vAngle) * TestDistance)
                            DistZ(IId) = TestDistance * 2
                        Case Else
                            vAngle = vAngle * agiRadians
                            hAngle = hAngle * agiRadians
                            DistX(IId) = Math.Cos(hAngle) * Math.Tan(vAngle) * TestDistance
                            DistY(IId) = Math.Sin(hAngle) * Math.Tan(vAngle) * TestDistance
                            DistZ(IId) = 0
                    End Select

                End If
                IId = IId + 1
            Next J
        Next I

        ' These three globals are set to 1 before any CalcPointValue call in the summation.
        gsnLuminaireFactor = 1
        gsnTiltFactor = 1
        gsnUnitsFactor = 1
        'Now Integrate all the photos
        LumCount = UBound(RelativeX)
        ' Every per-luminaire array is indexed from 1 up to UBound(RelativeX), so each must be at
        ' least that long.
        For x1 = 1 To LumCount
            'Orient the luminaire
            Call gsbLuminaireLocation(RelativeX(x1), RelativeY(x1), RelativeZ(x1), RelativeOrient(x1), Tilt(x1), Roll(x1), Spin(x1), 1)
            'Now sum
            For IId = 1 To z
                'CalcPtx, Pty, PTz, AimVert, AimLat, ToFlux, Opal, Gridlog
                Distx1 = DistX(IId)
                DistY1 = DistY(IId)
                DistZ1 = DistZ(IId)
                ' The test uses the original vertical angle in degrees, not the nudged or
                ' converted one. Points past a luminaire's cut-off get nothing from that
                ' luminaire.
                If VangleDeg(IId) <= CutOffAngle(x1) Then
                    ' The aim angles depend on the plane the point was placed on. Z = 0 gives 0, 0
                    ' and Z = 2*TestDistance gives 0, 180. The remaining points, at height
                    ' TestDistance from the exact-90 case, get -99, -99.
                    If DistZ1 = 0 Then
                        AimVert = 0
                        AimLat = 0
                    ElseIf DistZ1 = TestDistance * 2 Then
                        AimVert = 0
                        AimLat = 180
                    Else
                        AimVert = -99
                        AimLat = -99
                    End If
                    ' The outputs are reset before each call because CalcPointValue returns them
                    ' by reference.
                    PhotoFlux = 0
                    BContinue = False
                    Gridlog = False
                    Call CalcPointValue(Distx1, DistY1, DistZ1, AimVert, AimLat, PhotoFlux, BContinue, Gridlog)
                    ' Each luminaire's contribution is scaled by its own Factor and added to the
                    ' running total for that point.
                    NewCandlePW(IId) = NewCandlePW(IId) + PhotoFlux * Factor(x1)
                End If
            Next IId
        Next x1

        ' The global grid is replaced only after all the summation above has finished.
        ginNumberofVertAngles = VertI
        ginNumberofHorAngles = CandCount
        ' Any other ConvertType leaves ginPhotoType unchanged.
        Select Case ConvertType
            Case agiConvertCB
                ginPhotoType = agiTypeB
            Case agiConvertBC
                ginPhotoType = agiTypeC
        End Select

        'Store the new angles
        ReDim gsnVertAngles(ginNumberofVertAngles), gsnHorAngles(ginNumberofHorAngles)
        ' A ReDim without Preserve clears all old candela values; that is why MaxDecimals was
        ' measured first.
        ReDim gdbCandela(ginNumberofHorAngles, ginNumberofVertAngles)

        For I = 1 To ginNumberofVertAngles
            gsnVertAngles(I) = Vertical(I)
        Next I
        For I = 1 To ginNumberofHorAngles
            gsnHorAngles(I) = Latitude(I)
        Next I

        'Store the new values
        k = 1
        ' k walks NewCandlePW in the same lateral-first order as IId. Each value is rounded to
        ' MaxDecimals, which is 3 if the largest old precision came from 12.345.
        For I = 1 To ginNumberofHorAngles
            For J = 1 To ginNumberofVertAngles
                gdbCandela(I, J) = gfnRoundOverloadD(NewCandlePW(k), MaxDecimals)
                k = k + 1
            Next J
        Next I


    End Sub

    ''' <summary>
    ''' Formatting with the invariant culture gives the same text under any system locale: 4.4 with
    ''' "0.00##" gives "4.40".
    ''' </summary>
    Public Function ToInvariantString(ByVal value As Double, ByVal format As String) As String
        Return value.ToString(format, System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The Integer overload works the same way, so 4 with "0" gives "4".
    ''' </summary>
    Public Function ToInvariantString(ByVal value As Integer, ByVal format As String) As String
        Return value.ToString(format, System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Calls both overloads once each. The results go into local variables and are not returned.
    ''' </summary>
    Public Sub Test()
        Dim nn As Double = 4.4, ss1 As Object, ss2 As Object
        Dim nn2 As Integer = 4

        ss1 = ToInvariantString(nn, "0.00##")
        ss2 = ToInvariantString(nn2, "0")
    End Sub

End Module
