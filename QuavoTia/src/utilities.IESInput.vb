' Reads luminaire photometric data into the caller's arrays and derives lumen and rating figures
' from it. InputPhotoFile parses a file that has keyword lines, then a TILT line, then numeric
' values. It checks the values, adding any error text to RtnErrMsg, and passes valid data to
' gsbPhotometricData twice: the first time with no flux, the second with the computed flux.
' CalcUWLRLumens may reorient the current photometrics through gsbConvertPhotoFile before summing
' zonal lumens. CalcBUGRating loads a rating table into the shared LCSRating once, caches it
' across calls, and maps zone lumens to B, U and G values.
Partial Public Class utilities
    Implements System.IDisposable

    ' Error Codes for Private Functions in COM - Luminaire Parameters File (agiPhoto)
#Region "Error Variables for AGI Photometric Files"
#End Region

#Region "Luminaire Parameters File Routine - Input Data from Photometric File"

    ''' <summary>
    ''' Returns True only when no error text was gathered and nothing threw. Every array is filled
    ''' from index 1, and index 0 is left unused. Most checks add to RtnErrMsg and let parsing go
    ''' on, so one call can report several messages. Only running out of data or finding a negative
    ''' candela jumps straight to BottomOfCode.
    ''' </summary>
    Public Function InputPhotoFile(ByRef FileName As String, ByRef Keywords() As String, ByRef TiltInclude As Boolean, _
                       ByRef LampGeo As Int16, ByRef TiltAngles() As Single, ByRef TiltFactors() As Single, _
                       ByRef NumberLamps As Int16, ByRef LumensPerLamp As Single, ByRef Multiplier As Single, ByRef PhotoType As Int16, ByRef UnitsType As Int16, _
                       ByRef LumWidth As Single, ByRef LumLength As Single, ByRef LumHeight As Single, ByRef BallastFactor As Single, ByRef Watts As Single, _
                       ByRef VertAngles() As Single, ByRef HorAngles() As Single, ByRef Candela(,) As Double, ByRef MaxCD As Double, ByRef MaxCdVertAngle As Single, ByRef MaxCdHorAngle As Single, ByRef RtnErrMsg As String) As Boolean

        '***********************************************************************************************************
        '*** Routine which inputs an AGI Type C or Type B photometric file and extracts data for development     ***
        '*** of a Luminaire File (LMP extension).                                                                 ***
        '*** Various checks are performed on the input photometric data and if any errors are encountered, such  ***
        '*** errors are reported in RtnErrMsg.                                                                   ***
        '***********************************************************************************************************


        Dim SaveThetaDistrib As Single
        ' DoTiltCalcs and ZeroCdCheck are not assigned in this function, so they hold False when
        ' first passed to gsbPhotometricData.
        Dim DoTiltCalcs As Boolean
        Dim ZeroCdFound As Boolean
        Dim ZeroCdCheck As Boolean
        ' LsFlux is still 0 at the first gsbPhotometricData call. It is set from the lamp lumens,
        ' or from CalcLuminaireLumens, before the second call.
        Dim LsFlux As Single
        ' Holds the first horizontal plane's candela at vertical index PhotoHalf, so every later
        ' plane's value at that index can be compared with it.
        Dim PhotoHalfCd As Double

        Dim m As Int32, n As Int32
        Dim i As Int32

        ' The file number from FreeFile is closed either at BottomOfCode or in the Catch block.
        Dim FileInput As Int16
        ' Vertical index used in the cross-plane candela comparison for Type C: NumVert when the
        ' vertical angles start at 90, otherwise 1.
        Dim PhotoHalf As Int16
        Dim WorkStr1 As String

        Dim Recline As String

        Dim Keyword As Boolean
        Dim BracketPosition As Int16
        ' Counts the stored header lines. It starts at 0, so the first line lands in Keywords(1).
        Dim WorkInput As Int32

        Dim WorkStr As String

        Dim NumTilt As Int32
        Dim NumVert As Int32
        Dim NumHoriz As Int32
        Dim WorkSng As Single
        Dim WorkInt2 As Int16
        ' Each value is read into an Object and then converted with CInt, CSng or CDbl. Text that
        ' will not convert throws and ends in the Catch block.
        Dim RecObject As Object = Nothing

        RtnErrMsg = ""

        Try
            FileInput = FreeFile

            FileOpen(FileInput, FileName, OpenMode.Input)

            ' First read all the keywords.
            Do Until EOF(FileInput) = True
                Keyword = False
                ' Input next line from file
                Recline = LineInput(FileInput)

                ' Check for ending bracket in Recline, if present then a Keyword
                BracketPosition = InStr(Recline, "]")
                ' Text up to the first "]" is kept as is and joined to the trimmed rest of the
                ' line, after gfnRemoveChr is applied with "|". For example, "[TEST]   ABC" is
                ' stored as "[TEST]ABC". At most 255 characters after the bracket are kept.
                If BracketPosition > 0 Then
                    WorkStr1 = Trim(Mid$(Recline, BracketPosition + 1, 255))
                    WorkStr1 = gfnRemoveChr(WorkStr1, "|", "", "")
                    WorkStr = Mid$(Recline, 1, BracketPosition)
                    WorkInput = WorkInput + 1
                    ReDim Preserve Keywords(WorkInput)
                    Keywords(WorkInput) = WorkStr & WorkStr1
                Else
                    ' Next check if TILT line
                    If Left(Recline, 5) = "TILT=" Then
                        ' Next check to see if TILT=INCLUDE or TILT=NONE
                        If Trim(Mid$(Recline, 6, 7)) = "INCLUDE" Then
                            TiltInclude = True
                        ElseIf Trim(Mid$(Recline, 6, 4)) = "NONE" Then
                            TiltInclude = False
                        Else
                            ' Any TILT value other than INCLUDE or NONE is flagged, and
                            ' TiltInclude keeps whatever value the caller passed in.
                            RtnErrMsg = RtnErrMsg & agiPhotoErr2
                        End If

                        ' The TILT line ends the header, and everything after it is read as
                        ' values. With no TILT line, every line goes into Keywords and the later
                        ' reads fail past the end of the file, which lands in the Catch block.
                        Exit Do
                    End If

                    ' Lines with no "]" that are not the TILT line are also stored in Keywords,
                    ' word for word.
                    WorkInput = WorkInput + 1
                    ReDim Preserve Keywords(WorkInput)
                    Keywords(WorkInput) = Recline
                End If
            Loop

            ' The tilt block is read only for TILT=INCLUDE. It holds the geometry, the count, all
            ' the angles and then all the factors, rather than angle and factor pairs.
            If TiltInclude = True Then
                ' Get lamp geometry type
                Input(FileInput, RecObject)
                LampGeo = CInt(RecObject)

                ' Get number of tilt angles, then get tilt angles and multiplying factors
                Input(FileInput, RecObject)
                NumTilt = CInt(RecObject)
                ' Both arrays are sized to NumTilt and filled from index 1.
                ReDim TiltAngles(NumTilt)
                ReDim TiltFactors(NumTilt)
                For i = 1 To NumTilt
                    Input(FileInput, RecObject)
                    TiltAngles(i) = CSng(RecObject)
                Next i
                For i = 1 To NumTilt
                    Input(FileInput, RecObject)
                    TiltFactors(i) = CSng(RecObject)
                Next i
            End If

            ' Get the number of lamps and lumens per lamp
            Input(FileInput, RecObject)
            ' The lamp count is read as a Single so that a fractional count is caught. CShort then
            ' rounds to even, so 2.5 becomes 2 and 3.5 becomes 4.
            WorkSng = CSng(RecObject)
            If WorkSng <> Int(WorkSng) Then
                RtnErrMsg = RtnErrMsg & agiPhotoErr27 ' Number of lamps not an integer.
            End If
            NumberLamps = CShort(WorkSng)
            If NumberLamps <= 0 Then
                RtnErrMsg = RtnErrMsg & agiPhotoErr3
            End If

            Input(FileInput, RecObject)
            LumensPerLamp = CSng(RecObject)
            ' Lamp lumens pass only if positive or exactly -1. The value -1 later selects
            ' CalcLuminaireLumens, while 0 or -2 are flagged.
            If Not (LumensPerLamp > 0) And Not (LumensPerLamp = -1) Then
                RtnErrMsg = RtnErrMsg & agiPhotoErr4
            End If

            ' Get multiplier
            Input(FileInput, RecObject)
            Multiplier = CSng(RecObject)
            ' The multiplier is applied to every candela value further down.
            If Multiplier <= 0 Then RtnErrMsg = RtnErrMsg & agiPhotoErr5

            ' Get the number of vertical angles, number of horizontal angles, photometric type, photometric
            ' units type, luminaire type
            Input(FileInput, RecObject)
            NumVert = CInt(RecObject)

            Input(FileInput, RecObject)
            NumHoriz = CInt(RecObject)

            Input(FileInput, RecObject)
            ' Any photometric type other than agiTypeC or agiTypeB is flagged. Parsing goes on,
            ' but all the type-specific angle checks below are then skipped.
            WorkInt2 = CShort(RecObject)
            PhotoType = WorkInt2

            If Not (PhotoType = agiTypeC) And Not (PhotoType = agiTypeB) Then
                RtnErrMsg = RtnErrMsg & agiPhotoErr6 ' Photometric Type incorrectly specified
            End If

            Input(FileInput, RecObject)
            ' The units type is not checked here and is passed on unchanged.
            UnitsType = CShort(RecObject)

            Input(FileInput, RecObject)
            LumWidth = CSng(RecObject)
            Input(FileInput, RecObject)
            LumLength = CSng(RecObject)
            ' Height is read with LineInput, which takes the rest of the line. So width, length
            ' and height share one line, and height must be the last value on it.
            RecObject = LineInput(FileInput)
            LumHeight = CSng(RecObject)

            Input(FileInput, RecObject)
            BallastFactor = CSng(RecObject)
            If BallastFactor <= 0 Then
                RtnErrMsg = RtnErrMsg & agiPhotoErr7 ' Ballast Factor must be positive
            End If

            Input(FileInput, RecObject)
            ' This value only moves the read position on to watts. PhotoType already holds its own
            ' copy of the earlier WorkInt2 value.
            WorkInt2 = CShort(RecObject)

            RecObject = LineInput(FileInput)
            Watts = CSng(RecObject)

            ' Next input the vertical angles
            ReDim VertAngles(NumVert)
            ' Next input the horizontal angles
            ReDim HorAngles(NumHoriz)
            ' Candela is indexed as (horizontal plane, vertical angle), matching the file order:
            ' each plane lists all of its vertical values.
            ReDim Candela(NumHoriz, NumVert)

            'Data entry in AGI is different than input order expected in IESNA91 file format (1 per line vs many per line)
            'Therefore we get last value of each line by input from Recline after Input complete for that line
            For m = 1 To NumVert
                ' If the data ends early, error text is set and the jump to BottomOfCode closes
                ' the file and makes the function return False.
                If EOF(FileInput) Then
                    RtnErrMsg = RtnErrMsg & agiPhotoErr8
                    GoTo BottomOfCode
                Else
                    ' The last angle of the group is read with LineInput so the line end is
                    ' consumed. This means the group must end its line.
                    If m = NumVert Then
                        RecObject = LineInput(FileInput)
                        VertAngles(m) = CSng(RecObject)
                    Else
                        Input(FileInput, RecObject)
                        VertAngles(m) = CSng(RecObject)
                    End If
                End If
                If m > 1 Then
                    ' Angles must strictly increase. For example, 0, 45, 45 is flagged at the
                    ' third value.
                    If VertAngles(m) <= VertAngles(m - 1) Then
                        RtnErrMsg = RtnErrMsg & agiPhotoErr9
                    End If
                End If
            Next m
            ' For a 0 to 180 range, PhotoHalf is 1, the 0° entry. For a 90 to 180 range, PhotoHalf
            ' is NumVert, the 180° entry.
            If PhotoType = agiTypeC Then
                If VertAngles(1) = 90 Then
                    PhotoHalf = NumVert
                Else
                    PhotoHalf = 1
                End If
                If Not (VertAngles(1) = 0) And Not (VertAngles(1) = 90) Then
                    RtnErrMsg = RtnErrMsg & agiPhotoErr10
                End If
                If Not (VertAngles(NumVert) = 90) And Not (VertAngles(NumVert) = 180) Then
                    RtnErrMsg = RtnErrMsg & agiPhotoErr11
                End If
            ElseIf PhotoType = agiTypeB Then
                ' Type B vertical angles must start at 0 or -90 and end at 90.
                If Not (VertAngles(1) = 0) And Not (VertAngles(1) = -90) Then
                    RtnErrMsg = RtnErrMsg & agiPhotoErr12
                End If
                If Not (VertAngles(NumVert) = 90) Then
                    RtnErrMsg = RtnErrMsg & agiPhotoErr13
                End If
            End If

            For m = 1 To NumHoriz
                If EOF(FileInput) Then
                    RtnErrMsg = RtnErrMsg & agiPhotoErr14
                    GoTo BottomOfCode
                Else
                    If m = NumHoriz Then
                        RecObject = LineInput(FileInput)
                        HorAngles(m) = CSng(RecObject)
                    Else
                        Input(FileInput, RecObject)
                        HorAngles(m) = CSng(RecObject)
                    End If
                End If
                If m > 1 Then
                    If HorAngles(m) <= HorAngles(m - 1) Then
                        RtnErrMsg = RtnErrMsg & agiPhotoErr15
                    End If
                End If
            Next m
            ' Now check if the first horizontal angle = 0 or 90 for Type C
            If PhotoType = agiTypeC Then
                ' Type C horizontal angles must start at 0 or 90.
                If Not (HorAngles(1) = 0) And Not (HorAngles(1) = 90) Then
                    RtnErrMsg = RtnErrMsg & agiPhotoErr16
                End If
                ' A range starting at 90 must end at 270.
                If HorAngles(1) = 90 Then
                    If Not (HorAngles(NumHoriz) = 270) Then
                        RtnErrMsg = RtnErrMsg & agiPhotoErr17
                    End If
                End If
                ' Now make further checks if first horizontal angle is 0
                If HorAngles(1) = 0 Then
                    ' A range starting at 0 must end at 0, 90, 180 or 360. So 0 to 180 passes and
                    ' 0 to 270 is flagged.
                    If Not (HorAngles(NumHoriz) = 0) And Not (HorAngles(NumHoriz) = 90) And Not (HorAngles(NumHoriz) = 180) And Not (HorAngles(NumHoriz) = 360) Then
                        RtnErrMsg = RtnErrMsg & agiPhotoErr18
                    End If
                End If
            ElseIf PhotoType = agiTypeB Then
                ' Type B horizontal angles must start at 0 or -90 and end at 90.
                If Not (HorAngles(1) = 0) And Not (HorAngles(1) = -90) Then
                    RtnErrMsg = RtnErrMsg & agiPhotoErr25
                End If
                If Not (HorAngles(NumHoriz) = 90) Then
                    RtnErrMsg = RtnErrMsg & agiPhotoErr19
                End If
            End If

            'Set a flag - later depending on whether this flag is set to true, Error message is issued
            'The logic is such that, zero candela is only allowed at one point due to algorithm used in Local Illuminance
            'Calculation - for discussion of this see IESNA91, pg 10-35,10-36. Problem faced with AGi photo files is they
            'allow more than one point with 0 candela - this doesn't work with our algorithm.
            ZeroCdFound = False
            ' Set by any positive raw value. A grid made only of zeros is flagged after the loop.
            Dim NonZeroCdFound As Boolean

            NonZeroCdFound = False
            For m = 1 To NumHoriz
                For n = 1 To NumVert
                    If EOF(FileInput) Then
                        RtnErrMsg = RtnErrMsg & agiPhotoErr20
                        GoTo BottomOfCode
                    Else
                        If n = NumVert Then
                            RecObject = LineInput(FileInput)
                            Candela(m, n) = CDbl(RecObject)
                        Else
                            Input(FileInput, RecObject)
                            Candela(m, n) = CDbl(RecObject)
                        End If
                    End If
                    ' A negative value stops parsing at once, unlike the other checks.
                    If Candela(m, n) < 0 Then
                        RtnErrMsg = RtnErrMsg & agiPhotoErr21
                        GoTo BottomOfCode
                    End If
                    If Candela(m, n) > 0 Then
                        NonZeroCdFound = True
                    End If

                    ' Values are stored already scaled, so MaxCD is in scaled units. A raw 100
                    ' with multiplier 1.5 is stored as 150.
                    Candela(m, n) = Candela(m, n) * Multiplier
                    ' MaxCD is not reset here, so the caller's incoming value also takes part in
                    ' the maximum. On a tie, the larger vertical angle wins. With 500 cd at 0° and
                    ' again at 30°, MaxCdVertAngle ends at 30.
                    If Candela(m, n) > MaxCD Then
                        MaxCD = Candela(m, n)
                        MaxCdVertAngle = VertAngles(n)
                        MaxCdHorAngle = HorAngles(m)
                    ElseIf Candela(m, n) = MaxCD Then
                        If VertAngles(n) > MaxCdVertAngle Then
                            MaxCD = Candela(m, n)
                            MaxCdVertAngle = VertAngles(n)
                            MaxCdHorAngle = HorAngles(m)
                        End If
                    End If
                    'Check for first zero value...if found and not first time through flag it.
                    If PhotoType = agiTypeC Then
                        If m = 1 And n = PhotoHalf Then
                            PhotoHalfCd = Candela(m, n)
                        ElseIf n = PhotoHalf Then
                            If Not (Candela(m, n) = PhotoHalfCd) Then
                                ZeroCdFound = True
                            End If
                        End If
                    End If
                Next n
            Next m
            ' If there was more than one zero value, flag error message
            If ZeroCdFound = True Then
                RtnErrMsg = RtnErrMsg & agiPhotoErr22
            End If

            If NonZeroCdFound = False Then
                RtnErrMsg = RtnErrMsg & agiPhotoErr32 ' All Candela Values cannot be 0.
            End If

' Reached both normally and by the GoTo jumps. Any error text returns False before any data is
' handed on.
BottomOfCode:
            FileClose(FileInput)

            If RtnErrMsg <> "" Then
                InputPhotoFile = False
                Exit Function
            End If

            SaveThetaDistrib = 1.0
            ' This call hands over the data with LsFlux still 0. CalcLuminaireLumens, which takes
            ' no arguments, is called after it, and the second call repeats the handover with the
            ' flux filled in.
            gsbPhotometricData(NumberLamps, LumensPerLamp, PhotoType, NumVert, NumHoriz, _
             VertAngles, HorAngles, Candela, SaveThetaDistrib, LsFlux, UnitsType, _
             LumLength, LumWidth, LumHeight, BallastFactor, Watts, MaxCD, _
             MaxCdVertAngle, MaxCdHorAngle, DoTiltCalcs, ZeroCdCheck)

            If LumensPerLamp = -1 Then
                LsFlux = CalcLuminaireLumens()

            Else
                ' For example, 2 lamps at 5000 lm give 10000.
                LsFlux = LumensPerLamp * NumberLamps
            End If
            gsbPhotometricData(NumberLamps, LumensPerLamp, PhotoType, NumVert, NumHoriz, _
             VertAngles, HorAngles, Candela, SaveThetaDistrib, LsFlux, UnitsType, _
             LumLength, LumWidth, LumHeight, BallastFactor, Watts, MaxCD, _
             MaxCdVertAngle, MaxCdHorAngle, DoTiltCalcs, ZeroCdCheck)

            InputPhotoFile = True
        Catch ex As Exception
            ' Any exception, such as a missing file, a bad number or a read past the end, adds
            ' agiPhotoErr23 and returns False. Outputs already written stay as they were changed.
            RtnErrMsg = RtnErrMsg & agiPhotoErr23
            FileClose(FileInput)
            InputPhotoFile = False

        End Try
    End Function
#End Region
    ''' <summary>
    ''' Works on the photometrics already loaded. Type C data with no tilt, roll or spin is used as
    ''' it is. Anything else is first reinitialised and converted through gsbConvertPhotoFile with
    ''' the given orientation. Then 20 zones are summed: total lumens is all four zone values and
    ''' uplight is the two Upl values.
    ''' </summary>
    Public Sub CalcUWLRLumens(ByRef Tilt As Single, ByRef Roll As Single, ByRef Spin As Single, _
                              ByRef RtnTotalLumens As Single, ByRef RtnUplightLumens As Single)

        'Routine to get IES distribution lumens and Uplight

        Dim TiltFactor As Single
        Dim NumZones As Int16
        Dim ThetaLowEdge() As Single
        Dim ThetaHighEdge() As Single
        Dim ThetaMidpoint() As Single
        Dim i As Int16
        Dim zoneWidth As Single
        Dim lowEdge As Single
        Dim outputStr1 As String
        Dim outputStr2 As String
        Dim SaveThetaDistrib As Single
        Dim DirZone1 As Single
        Dim DirZone2 As Single
        Dim UplZone1 As Single
        Dim UplZone2 As Single

        If ginPhotoType = agiTypeC And Tilt = 0 And Roll = 0 And Spin = 0 Then
            'Do nothing just use present photometrics
        Else
            ' TiltFactor is zeroed before gsbInitPTxPt receives it.
            TiltFactor = 0 'inits the Tilt Factor
            gsbInitPTxPt(0, 0, TiltFactor)
            ' The two angle strings and the orientation are passed to gsbConvertPhotoFile
            ' together.
            outputStr1 = "0, 360, 5"
            outputStr2 = "0, 180, 5"
            'get the calculation photometrics in the correct form
            gsbConvertPhotoFile(outputStr1, outputStr2, 0, SaveThetaDistrib, Tilt, Roll, Spin)
        End If

        ' Make sure that NumZones is an even number
        NumZones = 20

        ' The arrays are sized 0 to NumZones and filled from index 1.
        ReDim ThetaLowEdge(NumZones)
        ReDim ThetaHighEdge(NumZones)
        ReDim ThetaMidpoint(NumZones)

        'load in the correct values for angles
        zoneWidth = 0.25
        ' Only the midpoints are filled: ThetaMidpoint(i) = 0.25 × i, giving 0.25, 0.5, up to 5.0
        ' at i = 20. The edge arrays are passed as allocated.
        lowEdge = zoneWidth
        For i = 1 To NumZones
            ThetaMidpoint(i) = lowEdge
            lowEdge = lowEdge + zoneWidth
        Next i

        gsbCalcZonalLumensRoad(ThetaLowEdge, ThetaHighEdge, ThetaMidpoint, DirZone1, UplZone1, DirZone2, UplZone2)
        ' Total lumens adds both Dir values and both Upl values.
        RtnTotalLumens = DirZone1 + UplZone1 + DirZone2 + UplZone2
        RtnUplightLumens = UplZone1 + UplZone2


    End Sub
#Region "BUG Rating Calculation"

    ''' <summary>
    ''' Returns True once B, U and G are set, or False with a message in ErrMsg. Each lumen input is
    ''' matched to the table's LCS zone IDs, such as "FL" or "BVH".
    ''' </summary>
    Public Function CalcBUGRating(ByRef LCSFilename As String, _
                               ByRef FL As Single, ByRef FM As Single, ByRef FH As Single, ByRef FVH As Single, _
                               ByRef BL As Single, ByRef BM As Single, ByRef BH As Single, ByRef BVH As Single, _
                               ByRef UL As Single, ByRef UH As Single, ByRef IESClass As String, ByRef BValue As Short, ByRef UValue As Short, ByRef GValue As Short, ByRef ErrMsg As String) As Boolean

        ' Routine to calculate LCS ratings

        Dim FileInput As Int16
        Try
            Dim IESTypeKeyword As Boolean
            Dim NumZones As Int32
            Dim Zone As Int32
            Dim ZoneWork As String
            Dim LumenCalc As Single
            Dim NumRatings As Int32
            Dim NumLCSZones As Int32
            Dim NumRatingsMax As Int32
            Dim LcsZone As Int32
            Dim LcsZoneMax As Int32
            Dim Rate As Int32

            ' Start by determining if the Rating file has already been read in
            If LCSRating.RatingDesc = "" Then

                ' The table is read once and kept in LCSRating. An empty RatingDesc means it is
                ' not loaded yet, so an empty description line in the file causes the file to be
                ' reread on every call.
                FileInput = FreeFile

                FileOpen(FileInput, LCSFilename, OpenMode.Input)

                LCSRating.RatingSysVer = LineInput(FileInput)
                LCSRating.RatingDesc = LineInput(FileInput)

                ' Layout: version line, description line, separator, zone count, and then for each
                ' zone: description line, rating count and IDs, LCS zone count and IDs, the
                ' asymmetric limit grid and the symmetric limit grid.
                Input(FileInput, LCSRating.ZoneSeparator)

                Input(FileInput, NumZones)
                ReDim LCSRating.LCSRatingZones(NumZones)

                For Zone = 1 To NumZones
                    LCSRating.LCSRatingZones(Zone).Desc = LineInput(FileInput)

                    Input(FileInput, NumRatings)

                    ReDim LCSRating.LCSRatingZones(Zone).RatingID(NumRatings)
                    LCSRating.LCSRatingZones(Zone).NumberRatings = CShort(NumRatings)

                    For Rate = 1 To NumRatings
                        Input(FileInput, LCSRating.LCSRatingZones(Zone).RatingID(Rate))
                    Next Rate

                    Input(FileInput, NumLCSZones)
                    ReDim LCSRating.LCSRatingZones(Zone).LCSZoneID(NumLCSZones)
                    LCSRating.LCSRatingZones(Zone).NumberLCSZones = CShort(NumLCSZones)

                    For LcsZone = 1 To NumLCSZones
                        Input(FileInput, LCSRating.LCSRatingZones(Zone).LCSZoneID(LcsZone))
                    Next LcsZone

                    ' Each grid is read row by row: every rating for LCS zone 1, then for zone 2,
                    ' and so on.
                    ReDim LCSRating.LCSRatingZones(Zone).AsyLumLimits(NumLCSZones, NumRatings)

                    For LcsZone = 1 To NumLCSZones
                        For Rate = 1 To NumRatings
                            Input(FileInput, LCSRating.LCSRatingZones(Zone).AsyLumLimits(LcsZone, Rate))
                        Next Rate
                    Next LcsZone

                    ReDim LCSRating.LCSRatingZones(Zone).SymLumLimits(NumLCSZones, NumRatings)
                    For LcsZone = 1 To NumLCSZones
                        For Rate = 1 To NumRatings
                            Input(FileInput, LCSRating.LCSRatingZones(Zone).SymLumLimits(LcsZone, Rate))
                        Next Rate
                    Next LcsZone
                Next Zone

                FileClose(FileInput)

            End If

            ' Type V and Type VS use the symmetric limits
            If IESClass = "Type V" Or IESClass = "Type VS" Then
                IESTypeKeyword = True
            Else
                IESTypeKeyword = False
            End If

            ' Done loading table, now calculate BUG Rating
            NumZones = UBound(LCSRating.LCSRatingZones)
            For Zone = 1 To NumZones

                ' Starting at 1 means a zone's result is never below its first RatingID.
                LcsZoneMax = 1
                For LcsZone = 1 To LCSRating.LCSRatingZones(Zone).NumberLCSZones
                    ZoneWork = LCSRating.LCSRatingZones(Zone).LCSZoneID(LcsZone)

                    ' An ID not listed here leaves LumenCalc at its previous value.
                    Select Case ZoneWork
                        Case "FL"
                            LumenCalc = FL
                        Case "FM"
                            LumenCalc = FM
                        Case "FH"
                            LumenCalc = FH
                        Case "FVH"
                            LumenCalc = FVH
                        Case "BL"
                            LumenCalc = BL
                        Case "BM"
                            LumenCalc = BM
                        Case "BH"
                            LumenCalc = BH
                        Case "BVH"
                            LumenCalc = BVH
                        Case "UL"
                            LumenCalc = UL
                        Case "UH"
                            LumenCalc = UH
                    End Select


                    If IESTypeKeyword = True Then

                        NumRatingsMax = LCSRating.LCSRatingZones(Zone).NumberRatings
                        ' Picks the first rating whose limit is at or above the lumens. If none
                        ' is, the last rating is used. With limits 100, 200 and 500, 150 lm gives
                        ' rating 2 and 600 lm gives rating 3.
                        For Rate = 1 To LCSRating.LCSRatingZones(Zone).NumberRatings
                            If LumenCalc <= LCSRating.LCSRatingZones(Zone).SymLumLimits(LcsZone, Rate) Then
                                NumRatingsMax = Rate
                                Exit For
                            End If
                        Next Rate
                    Else

                        NumRatingsMax = LCSRating.LCSRatingZones(Zone).NumberRatings
                        For Rate = 1 To LCSRating.LCSRatingZones(Zone).NumberRatings
                            If LumenCalc <= LCSRating.LCSRatingZones(Zone).AsyLumLimits(LcsZone, Rate) Then
                                NumRatingsMax = Rate
                                Exit For
                            End If
                        Next Rate
                    End If


                    ' A zone takes the worst rating found across its LCS zones.
                    If NumRatingsMax > LcsZoneMax Then
                        LcsZoneMax = NumRatingsMax
                    End If

                Next LcsZone

                ' The last character of the rating ID gives the value, so "B3" gives 3 and a
                ' non-digit gives 0. Zone 1 sets B, zone 2 sets U, and every later zone overwrites
                ' G.
                If Zone = 1 Then
                    BValue = CShort(Val(Microsoft.VisualBasic.Right$(LCSRating.LCSRatingZones(Zone).RatingID(LcsZoneMax), 1)))
                ElseIf Zone = 2 Then
                    UValue = CShort(Val(Microsoft.VisualBasic.Right$(LCSRating.LCSRatingZones(Zone).RatingID(LcsZoneMax), 1)))
                Else
                    GValue = CShort(Val(Microsoft.VisualBasic.Right$(LCSRating.LCSRatingZones(Zone).RatingID(LcsZoneMax), 1)))
                End If
            Next Zone

            CalcBUGRating = True

        Catch ex As Exception
            ' FileInput is nonzero only if this call opened the file. In that case RatingDesc is
            ' cleared so the next call reloads the table.
            If FileInput <> 0 Then
                FileClose(FileInput)
                LCSRating.RatingDesc = ""
            End If
            CalcBUGRating = False
            ' The message includes the description of the runtime error.
            ErrMsg = "Unable to calculate LCS Rating - An error occurred while attempting to read the LCSRating.txt file: " & Microsoft.VisualBasic.Err.Description & ". Please contact PelbeZo for assistance."

        End Try


    End Function

#End Region

End Class
