' Reads a CIBSE TM14 photometric text file into the program's standard photometric arrays, then
' reshapes the angle grid before handing it on. Header lines become tagged keyword entries, and
' numeric fields are then read in a fixed order: lamp data, dimensions, angle counts, vertical
' angles, horizontal angles, and finally the candela table plane by plane. Problems are appended
' to RtnErrMsg rather than thrown, and any message present once the file is closed makes the
' function return False. On clean input, flags set during reading decide whether planes are
' rotated, padded or closed with extra angles, and the result is passed to gsbPhotometricData.
Option Strict Off
Option Explicit On

Partial Public Class utilities
    Implements System.IDisposable

    ''' <summary>
    ''' Fills VertAngles, HorAngles, Keywords and Candela from index 1, leaving index 0 unused, with
    ''' Candela indexed as (horizontal plane, vertical angle). Returns True only when no message has
    ''' been collected.
    ''' </summary>
    Public Function InputPhotoFileTM14(ByRef FileName As String, ByRef Keywords() As String, ByRef TiltInclude As Boolean, ByRef LampGeo As Short, ByRef TiltAngles() As Single, ByRef TiltFactors() As Single, ByRef NumberLamps As Short, ByRef LumensPerLamp As Single, ByRef Multiplier As Single, ByRef PhotoType As Short, ByRef UnitsType As Short, ByRef LumWidth As Single, ByRef LumLength As Single, ByRef LumHeight As Single, ByRef BallastFactor As Single, ByRef Watts As Single, ByRef VertAngles() As Single, ByRef HorAngles() As Single, ByRef Candela(,) As Double, ByRef MaxCD As Double, ByRef MaxCdVertAngle As Single, ByRef MaxCdHorAngle As Single, ByRef RtnErrMsg As String) As Boolean

        'input a TM14 photometric file and put it in the standard arrays

        Dim i As Short
        Dim junk As String
        Dim Temp As String
        Dim LenDecPoint As Short
        Dim cd As Double
        Dim NumVertAngles As Integer
        Dim NumHorAngles As Integer
        Dim j As Integer
        Dim k As Integer
        Dim m As Integer
        Dim AdjacentVert As Double
        Dim NewHorAngle As Single
        Dim Temp2VertAngles() As Single
        Dim TempVertAngles() As Single
        Dim Temp2HorAngles() As Single
        Dim TempCandela(,) As Double
        Dim Temp2Candela(,) As Double
        Dim VertLength As Integer
        Dim HorLength As Integer
        Dim NumberKeywords As Integer

        ' These flags are set while reading but acted on only after the file is closed. They apply
        ' in a fixed order: rotation, front vertical insert, end vertical append, front horizontal
        ' insert, closing plane, then the 360 plane.
        Dim NeedToArrangeTypeCverts As Boolean
        Dim NeedToArrangeTypeChorz As Boolean
        Dim NeedToShiftTypeChorz As Boolean

        Dim Typ46kludge As Boolean
        Dim Typ46Warning As Boolean
        Dim Typ46Flag As Boolean
        Dim TypC45kludge As Boolean
        Dim TypC315kludge As Boolean
        Dim ProblemData As Boolean
        Dim CheckedPoles As Boolean

        Dim UseAngle1 As Single
        Dim UseAngle2 As Single
        Dim UseHorAngle As Single
        Dim OrigDesignAngle As Single

        Dim UseMultiplier As Single
        Dim TotalLumens As Single

        ' Cleared first, so only messages from this call decide the result.
        RtnErrMsg = ""
        Try
            i = CShort(FreeFile())
            FileOpen(i, FileName, OpenMode.Input)
            ' If the trimmed first line is not the CIBSE/1 marker, the function exits without
            ' assigning a result, so it returns the Boolean default of False.
            junk = LineInput(i) 'should be "CIBSE/1"
            If Trim(junk) <> "CIBSE/1" Then
                RtnErrMsg = RtnErrMsg & agiPhotoErr33
                FileClose(i)
                Exit Function
            End If

            ' NumberKeywords starts at 0, so the first entry lands at index 1. Each ReDim Preserve
            ' grows the array by one while keeping earlier entries.
            junk = LineInput(i) 'test name
            NumberKeywords = NumberKeywords + 1
            ReDim Preserve Keywords(NumberKeywords)
            Keywords(NumberKeywords) = "[TEST] " & junk
            junk = LineInput(i) 'catalog number
            NumberKeywords = NumberKeywords + 1
            ReDim Preserve Keywords(NumberKeywords)
            Keywords(NumberKeywords) = "[LUMCAT] " & junk
            junk = LineInput(i) 'luminaire
            NumberKeywords = NumberKeywords + 1
            ReDim Preserve Keywords(NumberKeywords)
            Keywords(NumberKeywords) = "[LUMINAIRE] " & junk
            junk = LineInput(i) 'lamp
            NumberKeywords = NumberKeywords + 1
            ReDim Preserve Keywords(NumberKeywords)
            Keywords(NumberKeywords) = "[LAMP] " & junk
            junk = LineInput(i) 'other keywords
            NumberKeywords = NumberKeywords + 1
            ReDim Preserve Keywords(NumberKeywords)
            Keywords(NumberKeywords) = junk
            ' The sixth and seventh lines are consumed even when empty, so numeric data always
            ' starts on the eighth line; only non-empty ones are kept as keywords.
            junk = LineInput(i) 'another possibility
            If junk <> "" Then
                NumberKeywords = NumberKeywords + 1
                ReDim Preserve Keywords(NumberKeywords)
                Keywords(NumberKeywords) = junk
            End If
            junk = LineInput(i) 'and another
            If junk <> "" Then
                NumberKeywords = NumberKeywords + 1
                ReDim Preserve Keywords(NumberKeywords)
                Keywords(NumberKeywords) = junk
            End If
            ' TM14 input is always given units type 2 and no tilt data.
            UnitsType = 2
            TiltInclude = False

            ' Input reads the next delimited field, so the fields must appear in exactly this
            ' order. A lamp count below 1 becomes 1. Multiplier equals the lamp count and scales
            ' every candela value as it is read; for example, 2 lamps double each value.
            Input(i, NumberLamps)
            If NumberLamps < 1 Then NumberLamps = 1
            LumensPerLamp = 1000.0#
            Multiplier = NumberLamps
            Input(i, PhotoType)
            Input(i, LumLength)
            Input(i, LumWidth)
            Input(i, LumHeight)
            Input(i, BallastFactor)
            Input(i, Watts)
            ' These two text fields are stored as tagged keywords and not interpreted further.
            Input(i, junk)
            NumberKeywords = NumberKeywords + 1
            ReDim Preserve Keywords(NumberKeywords)
            Keywords(NumberKeywords) = "[_TM14_VA] " & junk
            Input(i, junk) 'the design angle
            NumberKeywords = NumberKeywords + 1
            ReDim Preserve Keywords(NumberKeywords)
            Keywords(NumberKeywords) = "[_TM14_DESIGNANGLE] " & junk

            NeedToArrangeTypeCverts = False
            NeedToShiftTypeChorz = False
            TypC315kludge = False
            NeedToArrangeTypeChorz = False
            Typ46Warning = False
            Typ46kludge = False

            ' A zero or negative count jumps straight to alldone, because the arrays cannot be
            ' sized from it.
            Input(i, NumVertAngles)
            If NumVertAngles <= 0 Then
                RtnErrMsg = RtnErrMsg & agiPhotoErr39
                GoTo alldone 'almost certainly will not find another error msg
            End If
            Input(i, NumHorAngles)
            If NumHorAngles <= 0 Then
                RtnErrMsg = RtnErrMsg & agiPhotoErr40
                GoTo alldone 'almost certainly will not find another error msg
            End If
            ReDim VertAngles(NumVertAngles)
            ReDim HorAngles(NumHorAngles)
            ReDim Candela(NumHorAngles, NumVertAngles)

            ' Hitting end of file before all angles are read stops reading. A non-increasing angle
            ' only adds a message, once per bad pair, and reading goes on.
            For j = 1 To NumVertAngles
                If EOF(i) Then
                    RtnErrMsg = RtnErrMsg & agiPhotoErr8
                    GoTo alldone
                End If
                Input(i, VertAngles(j))
                If j > 1 Then
                    If VertAngles(j) <= VertAngles(j - 1) Then
                        RtnErrMsg = RtnErrMsg & agiPhotoErr9
                    End If
                End If
            Next j
            ' For Type C, m picks the vertical index whose candela must match across all planes:
            ' the last column when angles start at 90, otherwise the first. The first angle must
            ' be 0 or 90 and the last must be 90 or 180.
            If PhotoType = agiTypeC Then
                'check first and last vert angles
                If VertAngles(1) = 90.0# Then
                    m = NumVertAngles
                Else
                    m = 1
                End If
                If VertAngles(1) <> 0.0# And VertAngles(1) <> 90.0# Then
                    RtnErrMsg = RtnErrMsg & agiPhotoErr10
                End If
                If VertAngles(NumVertAngles) <> 90.0# And VertAngles(NumVertAngles) <> 180.0# Then
                    RtnErrMsg = RtnErrMsg & agiPhotoErr11
                End If
            ElseIf PhotoType = agiTypeB Then
                'just check that angles are not less than -90 or greater than 90
                If VertAngles(1) < -90.0# Then RtnErrMsg = RtnErrMsg & agiPhotoErr34
                If VertAngles(NumVertAngles) > 90.0# Then RtnErrMsg = RtnErrMsg & agiPhotoErr35
                ' For Type B, a first angle other than 0 or -90 schedules a zero column at the
                ' front: -90 if the data starts below zero, 0 otherwise. For example, 5 gives 0
                ' and -85 gives -90. A last angle other than 90 schedules a column appended at 90.
                If VertAngles(1) <> 0 And VertAngles(1) <> (-90.0#) Then
                    NeedToArrangeTypeCverts = True
                    If VertAngles(1) < 0.0# Then
                        UseAngle1 = -90.0#
                    Else
                        UseAngle1 = 0.0#
                    End If
                End If
                If VertAngles(NumVertAngles) <> (90.0#) Then
                    TypC315kludge = True
                    UseAngle2 = 90.0#
                End If
            End If

            For j = 1 To NumHorAngles
                If EOF(i) Then
                    RtnErrMsg = RtnErrMsg & agiPhotoErr14
                    GoTo alldone
                End If
                Input(i, HorAngles(j))
            Next j
            ' For Type C, the first horizontal angle must be 0, 90 or 270, and a set starting at
            ' 90 must end at 270. A set starting at 270 is rotated after the file closes.
            If PhotoType = agiTypeC Then
                'check horiz angles
                If HorAngles(1) <> 0.0# And HorAngles(1) <> 90.0# And HorAngles(1) <> 270.0# Then
                    RtnErrMsg = RtnErrMsg & agiPhotoErr36
                End If
                If HorAngles(1) = 90.0# And HorAngles(NumHorAngles) <> 270.0# Then
                    RtnErrMsg = RtnErrMsg & agiPhotoErr17
                End If
                If HorAngles(1) = 270.0# Then
                    Typ46kludge = True
                End If
            ElseIf PhotoType = agiTypeB Then
                'just check that angles are not less than -90 or greater than 90
                If HorAngles(1) < -90.0# Then RtnErrMsg = RtnErrMsg & agiPhotoErr37
                If HorAngles(NumHorAngles) > 90.0# Then RtnErrMsg = RtnErrMsg & agiPhotoErr38
                ' A zero-candela first plane is inserted later for this case: -90 if the data
                ' starts below zero, 0 if above.
                If HorAngles(1) <> 0 And HorAngles(1) <> (-90.0#) Then
                    NeedToShiftTypeChorz = True
                    If HorAngles(1) < 0.0# Then
                        UseHorAngle = -90.0#
                    Else
                        UseHorAngle = 0.0#
                    End If
                End If
            End If
            'ok, check for data errors at poles
            ProblemData = False
            CheckedPoles = False
            ' Values are read plane by plane: every vertical value for the first horizontal angle,
            ' then every value for the next.
            For j = 1 To NumHorAngles
                For k = 1 To NumVertAngles
                    If EOF(i) Then
                        RtnErrMsg = RtnErrMsg & agiPhotoErr20
                        GoTo alldone
                    End If
                    Input(i, cd)
                    'round to entry's # of decimals
                    Temp = cd.ToString(System.Globalization.CultureInfo.InvariantCulture)
                    LenDecPoint = CShort(InStr(Temp, "."))
                    If LenDecPoint > 0 Then
                        LenDecPoint = CShort((Len(Temp) - LenDecPoint))
                    Else
                        LenDecPoint = 0
                    End If
                    Candela(j, k) = gfnRoundOverloadD(cd * Multiplier, LenDecPoint) 'from Module1
                    If cd > 0.0# Then ProblemData = True
                    ' The maximum search starts from whatever MaxCD the caller passed in. Ties go
                    ' to the higher vertical angle; on an equal vertical angle, the earlier plane
                    ' is kept.
                    If Candela(j, k) > MaxCD Then
                        'save brightest point
                        MaxCD = Candela(j, k)
                        MaxCdVertAngle = VertAngles(k)
                        MaxCdHorAngle = HorAngles(j)
                    ElseIf Candela(j, k) = MaxCD Then
                        'if equal candela then take highest vert angle
                        If VertAngles(k) > MaxCdVertAngle Then
                            'save brightest point
                            MaxCD = Candela(j, k)
                            MaxCdVertAngle = VertAngles(k)
                            MaxCdHorAngle = HorAngles(j)
                        End If
                    End If
                    ' For Type C, the first plane's value at pole index m is the reference. Any
                    ' later plane with a different value there sets the warning, which is reported
                    ' once after the loop.
                    If PhotoType = agiTypeC Then
                        If j = 1 And k = m Then
                            AdjacentVert = Candela(j, k)
                        ElseIf k = m Then
                            If Candela(j, k) <> AdjacentVert Then
                                Typ46Warning = True
                            End If
                        End If
                    End If
                Next k
            Next j
            If Typ46Warning Then
                RtnErrMsg = RtnErrMsg & agiPhotoErr22 'warning - candela at the pole differs between horz angles
            End If

            'check for no candela
            If ProblemData = False Then
                RtnErrMsg = RtnErrMsg & agiPhotoErr32
            End If

' Both the normal end of reading and every early GoTo arrive here, so the file is closed before
' the messages are checked.
alldone:
            FileClose(i)
            If RtnErrMsg <> "" Then
                InputPhotoFileTM14 = False
                Exit Function
            End If

            ' Each horizontal angle h becomes 450 - h, wrapped below 360. For example, 270 becomes
            ' 180, 0 becomes 90 and 90 becomes 0. Candela is copied to Temp2Candela first because
            ' it is overwritten in place. The new angles are sorted in Temp2VertAngles, and each
            ' sorted slot m takes the first source plane j carrying that angle.
            If Typ46kludge Then
                'resequence the horz angles
                ReDim Temp2VertAngles(NumHorAngles)
                ReDim TempVertAngles(NumVertAngles)
                ReDim Temp2HorAngles(NumHorAngles)
                ReDim Temp2Candela(NumHorAngles, NumVertAngles)
                For j = 1 To NumHorAngles
                    NewHorAngle = 450.0# - HorAngles(j)
                    If NewHorAngle >= 360.0# Then NewHorAngle = NewHorAngle - 360.0#
                    Temp2HorAngles(j) = NewHorAngle
                    Temp2VertAngles(j) = NewHorAngle 'yes, this is a ridiculous step
                    For k = 1 To NumVertAngles
                        TempVertAngles(k) = VertAngles(k)
                        Temp2Candela(j, k) = Candela(j, k)
                    Next k
                Next j
                gsbSortValuesS(Temp2VertAngles)
                For m = 1 To NumHorAngles
                    For j = 1 To NumHorAngles
                        If Temp2HorAngles(j) = Temp2VertAngles(m) Then
                            HorAngles(m) = Temp2VertAngles(m)
                            For k = 1 To NumVertAngles
                                ' Rewrites VertAngles with their own values, so vertical angles
                                ' are unchanged by the rotation.
                                VertAngles(k) = TempVertAngles(k)
                                Candela(m, k) = Temp2Candela(j, k)
                            Next k
                            Exit For
                        End If
                    Next j
                Next m
                ' The peak's horizontal angle goes through the same mapping, so it still names the
                ' same plane after rotation.
                MaxCdHorAngle = 450.0# - MaxCdHorAngle
                If MaxCdHorAngle >= 360.0# Then MaxCdHorAngle = MaxCdHorAngle - 360.0#
                ' A rotated set ending above 180 and below 360, other than the 90 to 270 span,
                ' gets a closing plane at 360 that copies the first plane. For example, a set
                ' ending at 315 is closed at 360.
                If HorAngles(NumHorAngles) > 180.0# And HorAngles(NumHorAngles) < 360.0# Then
                    If HorAngles(1) = 90.0# And HorAngles(NumHorAngles) = 270.0# Then
                    Else
                        NeedToArrangeTypeChorz = True
                        OrigDesignAngle = 360.0#
                    End If
                End If
            End If

            ' Candela passes through TempCandela because a plain ReDim clears the array. The shift
            ' then runs from the top index downward, so each value is moved before its slot is
            ' overwritten.
            If NeedToArrangeTypeCverts Then
                'insert a first vert angle with zero candela
                'first, add another vert angle to the array
                VertLength = NumVertAngles
                HorLength = NumHorAngles
                NumVertAngles = NumVertAngles + 1
                ReDim Preserve VertAngles(NumVertAngles)
                ReDim TempCandela(NumHorAngles, NumVertAngles)
                For j = 1 To HorLength
                    For k = 1 To VertLength
                        TempCandela(j, k) = Candela(j, k)
                    Next k
                Next j
                ReDim Candela(HorLength, NumVertAngles)
                For j = 1 To HorLength
                    For k = 1 To VertLength
                        Candela(j, k) = TempCandela(j, k)
                    Next k
                Next j

                'shift the vert angle data down
                For k = NumVertAngles To 2 Step -1
                    VertAngles(k) = VertAngles(k - 1)
                Next k
                For j = 1 To HorLength
                    For k = NumVertAngles To 2 Step -1
                        Candela(j, k) = Candela(j, k - 1)
                    Next k
                Next j
                'for each horz value set the top vert angle candela to zero
                For j = 1 To HorLength
                    ' The new first column is zero in every plane and takes the angle chosen while
                    ' reading, -90 or 0.
                    Candela(j, 1) = 0.0#
                Next j
                VertAngles(1) = UseAngle1
            End If

            ' The column appended at 90 keeps the zero values left by ReDim, since only the old
            ' columns are copied back.
            If TypC315kludge Then
                'first, add another vert angle to the end of the array
                VertLength = NumVertAngles
                HorLength = NumHorAngles
                NumVertAngles = NumVertAngles + 1
                ReDim Preserve VertAngles(NumVertAngles)
                ReDim TempCandela(NumHorAngles, NumVertAngles)
                For j = 1 To HorLength
                    For k = 1 To VertLength
                        TempCandela(j, k) = Candela(j, k)
                    Next k
                Next j
                ReDim Candela(HorLength, NumVertAngles)
                For j = 1 To HorLength
                    For k = 1 To VertLength
                        Candela(j, k) = TempCandela(j, k)
                    Next k
                Next j
                VertAngles(NumVertAngles) = UseAngle2
            End If

            ' ReDim Preserve can only resize the last dimension, so adding a horizontal plane
            ' requires the copy through TempCandela. Planes then shift down from the last index,
            ' and plane 1 is zeroed.
            If NeedToShiftTypeChorz Then
                'first, add another horz angle to the array
                VertLength = NumVertAngles
                HorLength = NumHorAngles
                NumHorAngles = NumHorAngles + 1
                ReDim Preserve HorAngles(NumHorAngles)
                ReDim TempCandela(NumHorAngles, NumVertAngles)

                For j = 1 To HorLength
                    For k = 1 To VertLength
                        TempCandela(j, k) = Candela(j, k)
                    Next k
                Next j

                ReDim Candela(NumHorAngles, NumVertAngles)
                For j = 1 To HorLength
                    For k = 1 To VertLength
                        Candela(j, k) = TempCandela(j, k)
                    Next k
                Next j
                'shift the data down and zero the first distribution
                For j = NumHorAngles To 2 Step -1
                    HorAngles(j) = HorAngles(j - 1)
                Next j
                For j = NumHorAngles To 2 Step -1
                    For k = 1 To NumVertAngles
                        Candela(j, k) = Candela(j - 1, k)
                    Next k
                Next j
                For k = 1 To NumVertAngles
                    Candela(1, k) = 0.0#
                Next k
                HorAngles(1) = UseHorAngle
            End If

            ' The added last plane takes OrigDesignAngle, which is set to 360 in the rotation step
            ' above.
            If NeedToArrangeTypeChorz Then
                'add a horz angle at the end of the array
                VertLength = NumVertAngles
                HorLength = NumHorAngles
                NumHorAngles = NumHorAngles + 1
                ReDim Preserve HorAngles(NumHorAngles)
                ReDim TempCandela(NumHorAngles, NumVertAngles)

                For j = 1 To HorLength
                    For k = 1 To VertLength
                        TempCandela(j, k) = Candela(j, k)
                    Next k
                Next j
                ReDim Candela(NumHorAngles, NumVertAngles)
                For j = 1 To HorLength
                    For k = 1 To VertLength
                        Candela(j, k) = TempCandela(j, k)
                    Next k
                Next j
                ' Only closing planes at 270 or 360 copy the first plane, since those meet it
                ' again around the circle.
                HorAngles(NumHorAngles) = OrigDesignAngle
                If OrigDesignAngle = 270.0# Or OrigDesignAngle = 360.0# Then
                    For k = 1 To NumVertAngles
                        Candela(NumHorAngles, k) = Candela(1, k)
                    Next k
                End If
            End If

            ' For Type C, a set starting at 0 and ending at or above 270 but not at 360 gets a 360
            ' plane copied from the 0 plane. For example, 0 to 345 in steps of 15 is 24 planes and
            ' becomes 25.
            If PhotoType = agiTypeC Then
                If HorAngles(1) = 0 And HorAngles(NumHorAngles) >= 270.0# Then
                    If HorAngles(NumHorAngles) <> 360.0# Then
                        'add a horz angle at 360
                        ReDim Temp2Candela(NumHorAngles, NumVertAngles)
                        For j = 1 To NumHorAngles
                            For k = 1 To NumVertAngles
                                Temp2Candela(j, k) = Candela(j, k)
                            Next k
                        Next j
                        NumHorAngles = NumHorAngles + 1
                        ReDim Preserve HorAngles(NumHorAngles)
                        HorAngles(NumHorAngles) = 360.0#
                        ReDim Candela(NumHorAngles, NumVertAngles)
                        For j = 1 To NumHorAngles
                            For k = 1 To NumVertAngles
                                If j = NumHorAngles Then
                                    Candela(j, k) = Temp2Candela(1, k)
                                Else
                                    Candela(j, k) = Temp2Candela(j, k)
                                End If
                            Next k
                        Next j
                    End If
                End If
            End If

            ' Candela already includes Multiplier, so a multiplier of 1 is passed on. With lumens
            ' per lamp set to 1000 above, 2 lamps give 2000 total lumens.
            UseMultiplier = 1.0#
            If LumensPerLamp = -1.0# Then
                TotalLumens = CalcLuminaireLumens()
            Else
                TotalLumens = LumensPerLamp * NumberLamps
            End If
            Call gsbPhotometricData(NumberLamps, LumensPerLamp, PhotoType, _
             NumVertAngles, NumHorAngles, VertAngles, HorAngles, _
             Candela, UseMultiplier, TotalLumens, UnitsType, _
             LumLength, LumWidth, LumHeight, _
             BallastFactor, Watts, MaxCD, MaxCdVertAngle, MaxCdHorAngle, _
             Typ46Flag, TypC45kludge)

            If LumensPerLamp = -1.0# Then
                TotalLumens = CalcLuminaireLumens()
            Else
                TotalLumens = LumensPerLamp * NumberLamps
            End If
            Call gsbPhotometricData(NumberLamps, LumensPerLamp, PhotoType, _
             NumVertAngles, NumHorAngles, VertAngles, HorAngles, _
             Candela, UseMultiplier, TotalLumens, UnitsType, _
             LumLength, LumWidth, LumHeight, _
             BallastFactor, Watts, MaxCD, MaxCdVertAngle, MaxCdHorAngle, _
             Typ46Flag, TypC45kludge)

            ' Reached only when no message was collected before the reshaping steps.
            InputPhotoFileTM14 = True
            Exit Function

        Catch excep As Exception
            ' Any runtime error, such as a field that cannot convert to its target type, appends a
            ' message, closes the file and returns False.
            RtnErrMsg = RtnErrMsg & agiPhotoErr23
            FileClose(i)
            InputPhotoFileTM14 = False
            Exit Function
        End Try

    End Function

End Class
