Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Drawing.Bitmap
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Partial Public Class utilities

    '
    '*************************************************************************************************
    '*    ROUTINE:  InputPhotoFileEulumdat
    '*
    '*    FUNCTION: Open the Eulumdat photometric file, read the header and photometric data
    '*              and place the data in the appropriate data arrays.
    '*
    '*    PARAMETERS:
    '* Name               Description                                                  In/Out
    '* FileName           full path and file name                                      In
    '* Keywords           header values read from the file                             Out
    '* UnitsType          set to 2                                                     Out
    '* LumWidth           luminaire width in meters                                    Out
    '* LumLength          luminaire length in meters                                   Out
    '* LumHeight          luminaire height in meters                                   Out
    '* BallastFactor      set to 1                                                     Out
    '* Watts              watts of the first lamp set                                  Out
    '* RtnErrMsg          error codes, empty when the file was read                    Out
    '*************************************************************************************************
    '
    Public Function InputPhotoFileEulumdat(ByRef FileName As String, ByRef Keywords() As String, ByRef TiltInclude As Boolean, ByRef LampGeo As Short, ByRef TiltAngles() As Single, ByRef TiltFactors() As Single, ByRef NumberLamps As Short, ByRef LumensPerLamp As Single, ByRef Multiplier As Single, ByRef PhotoType As Short, ByRef UnitsType As Short, ByRef LumWidth As Single, ByRef LumLength As Single, ByRef LumHeight As Single, ByRef BallastFactor As Single, ByRef Watts As Single, ByRef VertAngles() As Single, ByRef HorAngles() As Single, ByRef Candela(,) As Double, ByRef MaxCD As Double, ByRef MaxCdVertAngle As Single, ByRef MaxCdHorAngle As Single, ByRef RtnErrMsg As String) As Boolean

        Dim Candela2(,) As Double
        Dim HoldIESType As Short
        Dim J, I, NumHorAngles, NumVertAngles As Integer
        Dim InputFile As Short
        Dim Value, HoldFlux, Theight, HoldHorAngle As Single
        Dim CandelaValue As Double
        Dim Holdunits, End2Loop, AtMaxCDEquatorOnly, DoneTiltCarrier As Boolean
        Dim MaxCDsaved As Double
        Dim PointStart, NumberOfPoints As Integer
        Dim FluxFactor As Single
        Dim BadData, FoundSomeData As Boolean
        Dim value2 As Double
        Dim HoldVertAngles, Istart, Iend As Integer
        Dim temp As String
        Dim TotalKeywords As Integer
        Dim NewSum, PtsInParallel As Single
        Dim NumRatios, NewNumHorAngles As Integer
        ' Error codes are appended as "|n" strings, so several can be reported together. An empty
        ' result means success.
        RtnErrMsg = ""

        Try
            Dim Exitforcounters As Boolean
            InputFile = FreeFile() 'Get first free file number
            FileOpen(InputFile, FileName, OpenMode.Input) 'Open the file for Input

            'Set the units type to 2
            UnitsType = 2

            'READ First Lines of the photometric data file
            Dim Holdstor As String
            Holdstor = LineInput(InputFile) 'holds the Manufacturer name
            TotalKeywords = TotalKeywords + 1
            ' Entries start at index 1 and index 0 stays unused. ReDim Preserve resizes the
            ' caller's array, so anything it held past the current count is dropped.
            ReDim Preserve Keywords(TotalKeywords)
            Keywords(TotalKeywords) = "[MANUFAC] " & Holdstor

            Holdstor = LineInput(InputFile) 'nonused ITYP line
            TotalKeywords = TotalKeywords + 1
            ReDim Preserve Keywords(TotalKeywords)
            Keywords(TotalKeywords) = "[_EULUMDAT_ITYP] " & Holdstor

            ' The header is read strictly in file order. LineInput takes whole text lines and
            ' Input takes one number per field, so moving, adding or dropping a read shifts every
            ' value after it.
            Input(InputFile, HoldIESType) 'Holds the symmetry type
            Input(InputFile, NumHorAngles)

            Holdstor = LineInput(InputFile) 'nonused Rdist line
            TotalKeywords = TotalKeywords + 1
            ReDim Preserve Keywords(TotalKeywords)
            Keywords(TotalKeywords) = "[_EULUMDAT_HDIST] " & Holdstor

            Input(InputFile, NumVertAngles)

            Holdstor = LineInput(InputFile) 'nonused Rvertical line
            TotalKeywords = TotalKeywords + 1
            ReDim Preserve Keywords(TotalKeywords)
            Keywords(TotalKeywords) = "[_EULUMD_VDIST] " & Holdstor

            'loading "Type" line untouched because it is not always numeric.
            Holdstor = LineInput(InputFile) 'holds the line of the file that holds the "Type" of photometric data.
            TotalKeywords = TotalKeywords + 1
            ReDim Preserve Keywords(TotalKeywords)
            Keywords(TotalKeywords) = "[TEST] " & Holdstor

            Holdstor = LineInput(InputFile) 'Holds the luminaire name
            TotalKeywords = TotalKeywords + 1
            ReDim Preserve Keywords(TotalKeywords)
            Keywords(TotalKeywords) = "[LUMINAIRE] " & Holdstor

            Holdstor = LineInput(InputFile) 'Holds the luminaire catalog number
            TotalKeywords = TotalKeywords + 1
            ReDim Preserve Keywords(TotalKeywords)
            Keywords(TotalKeywords) = "[LUMCAT] " & Holdstor


            Holdstor = LineInput(InputFile) 'Holds the file name
            TotalKeywords = TotalKeywords + 1
            ReDim Preserve Keywords(TotalKeywords)
            Keywords(TotalKeywords) = "[_EULUM_FILENAME] " & Holdstor


            Holdstor = LineInput(InputFile) 'Holds the Issue Date
            TotalKeywords = TotalKeywords + 1
            ReDim Preserve Keywords(TotalKeywords)
            Keywords(TotalKeywords) = "[ISSUEDATE] " & Holdstor

            'Eulumdat dimensions are in millimeters so the values are changed to meters here.
            'Get Luminaire Width
            Input(InputFile, Value)
            LumLength = Value / 1000 ' this is actually the width... but they label length differently

            'Get Luminaire Length
            Input(InputFile, Value)
            LumWidth = Value / 1000 ' this is actually the length... but they label width differently

            'Get Luminaire Height
            Input(InputFile, Value)
            LumHeight = Value / 1000

            'Get Luminaire effective area length
            Input(InputFile, Value)
            TotalKeywords = TotalKeywords + 1
            ReDim Preserve Keywords(TotalKeywords)
            Keywords(TotalKeywords) = "[_EULUM_AREALENGTH] " & Value
            ' The luminous area length and width replace the dimensions read above, and the height
            ' at 164 replaces LumHeight, so the final sizes come from these fields.
            LumLength = Value / 1000
            'Get Luminaire effective area width.
            Input(InputFile, Value)
            TotalKeywords = TotalKeywords + 1
            ReDim Preserve Keywords(TotalKeywords)
            Keywords(TotalKeywords) = "[_EULUM_AREAWIDTH] " & Value
            LumWidth = Value / 1000

            'No width given: both dimensions get the negated length
            If LumWidth = 0.0 Then
                LumWidth = -LumLength
                LumLength = -LumLength
            End If
            'Get Luminaire effective area height.
            Input(InputFile, Value)
            TotalKeywords = TotalKeywords + 1
            ReDim Preserve Keywords(TotalKeywords)
            Keywords(TotalKeywords) = "[_EULUM_C0_LUM] " & Value
            LumHeight = Value / 1000

            Input(InputFile, Value)
            TotalKeywords = TotalKeywords + 1
            ReDim Preserve Keywords(TotalKeywords)
            Keywords(TotalKeywords) = "[_EULUM_C90_LUM] " & Value

            Input(InputFile, Value)
            TotalKeywords = TotalKeywords + 1
            ReDim Preserve Keywords(TotalKeywords)
            Keywords(TotalKeywords) = "[_EULUM_C180_LUM] " & Value


            Input(InputFile, Value)
            TotalKeywords = TotalKeywords + 1
            ReDim Preserve Keywords(TotalKeywords)
            Keywords(TotalKeywords) = "[_EULUM_C270_LUM] " & Value

            Input(InputFile, Value)
            TotalKeywords = TotalKeywords + 1
            ReDim Preserve Keywords(TotalKeywords)
            Keywords(TotalKeywords) = "[_EULUM_DOWN_FLUX] " & Value

            Input(InputFile, Value)
            TotalKeywords = TotalKeywords + 1
            ReDim Preserve Keywords(TotalKeywords)
            Keywords(TotalKeywords) = "[_EULUM_EFFICIENCY] " & Value

            Input(InputFile, Value)
            TotalKeywords = TotalKeywords + 1
            ReDim Preserve Keywords(TotalKeywords)
            Keywords(TotalKeywords) = "[_EULUM_CONV] " & Value
            'this variable multiplies all candela or intensity values

            Multiplier = Value

            'Get Tilt Angle Treatment
            Input(InputFile, Value)
            TotalKeywords = TotalKeywords + 1
            ReDim Preserve Keywords(TotalKeywords)
            Keywords(TotalKeywords) = "[_EULUM_TILT] " & Value
            Dim HoldNumLamps As Short
            Input(InputFile, HoldNumLamps) 'number of lamp sets
            Dim HoldLen, PeriodLocation As Short
            Dim HoldStr As String
            Dim JMain As Integer
            For JMain = 1 To HoldNumLamps
                ' The For bound was evaluated once when the loop began, so reading each set's lamp
                ' count into HoldNumLamps does not change how many lamp sets are read.
                Input(InputFile, HoldNumLamps)
                TotalKeywords = TotalKeywords + 1
                ReDim Preserve Keywords(TotalKeywords)
                Keywords(TotalKeywords) = "[_EULUM_LAMP_" & JMain & "_NUM] " & HoldNumLamps
                If JMain = 1 Then
                    NumberLamps = HoldNumLamps
                End If


                Holdstor = LineInput(InputFile) 'Holds the Lamp[number] 's type
                TotalKeywords = TotalKeywords + 1
                ReDim Preserve Keywords(TotalKeywords)
                Keywords(TotalKeywords) = "[_EULUM_LAMP_" & JMain & "_TYPE] " & Holdstor

                Input(InputFile, Value)
                TotalKeywords = TotalKeywords + 1
                ReDim Preserve Keywords(TotalKeywords)
                Keywords(TotalKeywords) = "[_EULUM_LAMP_" & JMain & "_FLUX] " & Value
                If JMain = 1 Then
                    ' A negative lamp count keeps the flux value whole. A count of 0 divides a
                    ' Single by zero, giving infinity or NaN rather than an exception.
                    If NumberLamps < 0 Then
                        LumensPerLamp = Value
                    Else
                        LumensPerLamp = Value / NumberLamps
                    End If
                End If

                Holdstor = LineInput(InputFile) 'Holds the lamp color
                TotalKeywords = TotalKeywords + 1
                ReDim Preserve Keywords(TotalKeywords)
                Keywords(TotalKeywords) = "[_EULUM_LAMP_" & JMain & "_COLOR] " & Holdstor

                Holdstor = LineInput(InputFile) 'Holds the lamp color rendering group
                TotalKeywords = TotalKeywords + 1
                ReDim Preserve Keywords(TotalKeywords)
                Keywords(TotalKeywords) = "[_EULUM_LAMP_" & JMain & "_CRG] " & Holdstor

                Input(InputFile, Value)
                TotalKeywords = TotalKeywords + 1
                ReDim Preserve Keywords(TotalKeywords)
                Keywords(TotalKeywords) = "[_EULUM_LAMP_" & JMain & "_WATTS] " & Value
                If JMain = 1 Then
                    Watts = Value
                End If
            Next  'next JMain
            'Not found in Eulumdat file so set these defaults
            BallastFactor = 1.0
            TiltInclude = False
            'the variable PhotoType is used later in the program so needs to be set here.
            PhotoType = agiTypeC

            'Read in Direct Ratios data
            Dim Holdcounter As Integer
            For Holdcounter = 0 To 9
                Input(InputFile, Value)
                TotalKeywords = TotalKeywords + 1
                ReDim Preserve Keywords(TotalKeywords)
                Keywords(TotalKeywords) = "[_EULUM_DR_" & Holdcounter & "] " & Value
            Next
            'Read in the horizontal and vertical angles data.

            'Horizontal Angles
            Dim HoldHorAngles() As Single
            ReDim HoldHorAngles(NumHorAngles)

            For I = 1 To NumHorAngles
                'Check for file errors
                If EOF(InputFile) Then
                    RtnErrMsg = RtnErrMsg & agiPhotoErr14
                    GoTo Exitstatement
                End If

                'Get first row of data - Horizontal Angles
                Input(InputFile, HoldHorAngles(I)) 'the first number is 0 but not necessarily so.
            Next

            'Set up the horizontal angles for the symmetry of the file.

            Select Case HoldIESType
                Case 0
                Case 1
                    NumHorAngles = 1
                    ' The angle line was already consumed above, so discarding it here keeps the
                    ' file position right for the vertical angles that follow.
                    ReDim HoldHorAngles(1)
                    ReDim Preserve HorAngles(1)
                    Dim LocCounter As Integer
                    LocCounter = 1
                    HoldHorAngles(LocCounter) = 0.0
                    HorAngles(LocCounter) = 0.0
                Case 2
                    ' Only the first half of the planes is kept. The / result is rounded to
                    ' Integer on assignment. Example: 24 planes read gives 24 / 2 + 1 = 13, and
                    ' ReDim Preserve keeps the first 13 angles.
                    NumHorAngles = NumHorAngles / 2 + 1  'based upon a symmetrical graph
                    ReDim Preserve HoldHorAngles(NumHorAngles)
                    ReDim Preserve HorAngles(NumHorAngles)
                Case 3
                    Dim Row1, SPlist, EPList As Integer
                    Row1 = NumHorAngles
                    ' Example: 24 planes gives SPlist = 19, EPList = 31 and 13 planes kept. For
                    ' plane counts not divisible by 4, the / results are rounded on assignment.
                    SPlist = 3 * Row1 / 4 + 1
                    EPList = SPlist + Row1 / 2
                    NumHorAngles = EPList - SPlist + 1
                    ReDim Preserve HoldHorAngles(NumHorAngles)
                    ReDim Preserve HorAngles(NumHorAngles)
                Case 4
                    ' Example: 24 planes read gives 24 / 4 + 1 = 7 planes kept.
                    NumHorAngles = NumHorAngles / 4 + 1
                    ReDim Preserve HoldHorAngles(NumHorAngles)
                    ReDim Preserve HorAngles(NumHorAngles)
            End Select

            'Read in Vertical Angles
            ReDim VertAngles(NumVertAngles)

            For I = 1 To NumVertAngles
                'Check for file errors
                If EOF(InputFile) Then
                    RtnErrMsg = RtnErrMsg & agiPhotoErr8
                    GoTo Exitstatement
                End If

                'Get next row of data - Vertical Angles
                Input(InputFile, VertAngles(I))
            Next
            'Check that values are right
            If VertAngles(NumVertAngles) <> 90.0 And VertAngles(NumVertAngles) <> 180.0 Then
                RtnErrMsg = RtnErrMsg & agiPhotoErr11
            End If

            'The vertical angles start at either 90 and go down or start at 0 and go up.  Istart is the
            'vertical angle row where all candela values must be the same.
            If VertAngles(1) = 90 Then
                Istart = NumVertAngles
            Else
                Istart = 1
            End If

            ' Scales a table given per 1000 lm to the lamp flux. Example: 2 lamps of 1500 lm gives
            ' FluxFactor 3.0, so a table value of 120.5 becomes 361.5 before the multiplier.
            If NumberLamps > 0 Then
                FluxFactor = (LumensPerLamp * NumberLamps) / 1000
            Else
                ' With a negative count the flux read already holds the total. LumensPerLamp is
                ' set to -1 as the flag tested after loading.
                NumberLamps = Math.Abs(NumberLamps)
                FluxFactor = LumensPerLamp / 1000
                LumensPerLamp = -1.0
            End If
            ' A zero conversion factor would zero the whole table, so it is treated as 1.
            If Multiplier = 0 Then
                Multiplier = 1.0
            End If
            Dim AtLeastOneNonzeroData As Boolean
            AtLeastOneNonzeroData = False
            ReDim Candela2(NumHorAngles, NumVertAngles)
            ' The table is read with the plane count after the symmetry reduction above, so how
            ' many values are taken from the file depends on the symmetry type. Index 0 of each
            ' dimension is unused.
            For I = 1 To NumHorAngles
                For J = 1 To NumVertAngles
                    'Check for file errors
                    If EOF(InputFile) Then
                        RtnErrMsg = RtnErrMsg & agiPhotoErr20
                        GoTo Exitstatement
                    End If
                    'Get Candela data
                    Input(InputFile, CandelaValue)
                    If CandelaValue < 0 Then
                        'Error - Can not be a negative number
                        RtnErrMsg = RtnErrMsg & agiPhotoErr21
                        GoTo Exitstatement
                    End If
                    If CandelaValue > 0 Then
                        AtLeastOneNonzeroData = True
                    End If
                    'Count the decimal places of the value read
                    temp = CandelaValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
                    PeriodLocation = InStr(temp, ".")
                    If PeriodLocation > 0 Then
                        HoldLen = Len(temp) - PeriodLocation
                    Else
                        HoldLen = 0
                    End If
                    'Round the scaled value to the number of decimal places of the value read
                    Candela2(I, J) = gfnRoundOverloadD(CandelaValue * FluxFactor * Multiplier, HoldLen)
                Next J
            Next I
            'ERROR:  at least one data point needs to be nonzero

            If AtLeastOneNonzeroData = False Then
                RtnErrMsg = RtnErrMsg & agiPhotoErr32
            End If

' Every reading path reaches here, including early exits on missing or negative data, so the file
' is closed before any error return.
Exitstatement:
            'Close input file
            FileClose(InputFile)
            If RtnErrMsg <> "" Then
                InputPhotoFileEulumdat = False
                Exit Function
            End If

            'Set up the horizontal angles and the candela values for the symmetry of the file
            Select Case HoldIESType
                Case 0 'start at HorAngle[1] and add 360 if needed
                    ' When the planes do not reach 360, a 360 plane copying plane 1 is appended so
                    ' the full circle closes. Example: 24 planes 0 to 345 become 25 planes ending
                    ' at 360.
                    If HoldHorAngles(NumHorAngles) <> 360.0 Then
                        NumHorAngles = NumHorAngles + 1
                        ReDim Preserve HorAngles(NumHorAngles)
                        ReDim Candela(NumHorAngles, NumVertAngles)
                        For I = 1 To NumHorAngles
                            If I = NumHorAngles Then
                                HorAngles(I) = 360.0
                            Else
                                HorAngles(I) = HoldHorAngles(I)
                            End If
                            For J = 1 To NumVertAngles
                                If I = NumHorAngles Then
                                    Candela(I, J) = Candela2(1, J)
                                Else
                                    Candela(I, J) = Candela2(I, J)
                                End If
                            Next J
                        Next I
                    Else
                        ReDim HorAngles(NumHorAngles)
                        ReDim Candela(NumHorAngles, NumVertAngles)
                        For I = 1 To NumHorAngles
                            HorAngles(I) = HoldHorAngles(I)
                            For J = 1 To NumVertAngles
                                Candela(I, J) = Candela2(I, J)
                            Next J
                        Next I
                    End If

                Case 3 'Gets the third quadrant
                    ReDim HorAngles(NumHorAngles)
                    ReDim Candela(NumHorAngles, NumVertAngles)
                    For I = 1 To NumHorAngles
                        ' Reverses the kept angles and mirrors them about 270 degrees. Example:
                        ' kept angles 0 to 180 become 90 to 270, with the last angle read placed
                        ' first, and its candela with it.
                        HorAngles(I) = 270.0 - HoldHorAngles(NumHorAngles + 1 - I)
                        For J = 1 To NumVertAngles
                            Candela(I, J) = Candela2(NumHorAngles + 1 - I, J)
                        Next J
                    Next I
                Case Else
                    ReDim HorAngles(NumHorAngles)
                    ReDim Candela(NumHorAngles, NumVertAngles)
                    For I = 1 To NumHorAngles
                        HorAngles(I) = HoldHorAngles(I)
                        For J = 1 To NumVertAngles
                            Candela(I, J) = Candela2(I, J)
                        Next J
                    Next I
            End Select

            'Determine the MaxCD value

            For I = 1 To NumHorAngles
                For J = 1 To NumVertAngles
                    If Candela(I, J) > MaxCD Then
                        MaxCD = Candela(I, J)
                        MaxCdVertAngle = VertAngles(J)
                        MaxCdHorAngle = HorAngles(I)
                    ElseIf Candela(I, J) = MaxCD Then 'Same CD value: keep the one at the larger vertical angle
                        If VertAngles(J) > MaxCdVertAngle Then
                            MaxCD = Candela(I, J)
                            MaxCdVertAngle = VertAngles(J)
                            MaxCdHorAngle = HorAngles(I)
                        End If
                    End If
                    ' Every plane must give the same value on row Istart as plane 1. Any
                    ' difference sets error 22 once the search has finished.
                    If I = 1 And J = Istart Then
                        MaxCDsaved = Candela(I, J) 'The point at the first horizontal angle and the starting vertical angle
                    ElseIf J = Istart Then 'Tests whether all the numbers across the horizontal angles along the
                        'vertical angle row Istart are the same.
                        If Candela(I, J) <> MaxCDsaved Then
                            DoneTiltCarrier = True
                        End If
                    End If
                Next J
            Next I

            ' This return happens after Candela, HorAngles and the maximum values have already
            ' been filled.
            If DoneTiltCarrier Then
                RtnErrMsg = RtnErrMsg & agiPhotoErr22
                InputPhotoFileEulumdat = False
                Exit Function
            End If

            Dim MultFactor As Single
            MultFactor = 1.0
            ' The first call passes HoldFlux as it stands, 0 unless set earlier. The call at 491
            ' repeats it with the flux worked out below.
            gsbPhotometricData(NumberLamps, LumensPerLamp, PhotoType, NumVertAngles, NumHorAngles, VertAngles, HorAngles, Candela, MultFactor, HoldFlux, UnitsType, LumLength, LumWidth, LumHeight, BallastFactor, Watts, MaxCD, MaxCdVertAngle, MaxCdHorAngle, Holdunits, End2Loop)
            ' -1 is the flag set when the file gave a negative lamp count.
            If LumensPerLamp = -1 Then
                HoldFlux = CalcLuminaireLumens()
            Else
                HoldFlux = LumensPerLamp * NumberLamps
            End If
            gsbPhotometricData(NumberLamps, LumensPerLamp, PhotoType, NumVertAngles, NumHorAngles, VertAngles, HorAngles, Candela, MultFactor, HoldFlux, UnitsType, LumLength, LumWidth, LumHeight, BallastFactor, Watts, MaxCD, MaxCdVertAngle, MaxCdHorAngle, Holdunits, End2Loop)
            InputPhotoFileEulumdat = True
        Catch ex As Exception

            ' Reached when a read finds text where a number is expected, or the file ends inside
            ' the header or lamp data, which have no EOF checks.
            InputPhotoFileEulumdat = False

            'error can be caused by not enough data in the file.  No value where a value is called for.

            RtnErrMsg = RtnErrMsg & agiPhotoErr23

            FileClose(InputFile)

        End Try

    End Function

    'Top and bottom borders are included in the plot space

    Public Sub PlotCartesian(ByRef PlotSize As Single, ByRef LineColor As Integer, ByRef InclBorder As Boolean, ByRef PlotX1() As Single, ByRef PlotY1() As Single, ByRef PlotX2() As Single, ByRef PlotY2() As Single, ByRef PlotColor() As Integer, ByRef InclLabels As Boolean, ByRef MaxCD As Double, ByRef LabelColor As Integer, ByRef LabelFontFlag As Integer, ByRef PlotLabel() As String, ByRef PlotLabelX() As Single, ByRef PlotLabelY() As Single, ByRef PlotLabelColor() As Integer, ByRef PlotLabelFontFlag() As Integer)

        Dim MaxDimension As Short
        Dim I As Integer
        Dim MaxValue As Double
        Dim BLeft, BRight, ZeroY, BTop, BScale As Single
        Dim Y1, Y2, X1, X2, TickYSpacing As Single
        Dim YMiddle, VidFact, XScale As Single
        Dim Number As String
        MaxDimension = 4
        'The largest candela value is the top of the Y axis (candela axis) and the X axis holds
        'the angles from -90 to 90 degrees.
        TickYSpacing = MaxCD / (MaxDimension) / 4.0

        BLeft = -PlotSize / 2
        BRight = PlotSize / 2
        ZeroY = 0.0
        BTop = PlotSize
        ' Maps -90 to 90 degrees onto BLeft to BRight. Example: a PlotSize of 180 gives 1 unit per
        ' degree.
        BScale = PlotSize / 180.0
        ' The candela axis spans MaxCD plus one tick, with its zero one tick above ZeroY. Example:
        ' MaxCD 800 and PlotSize 170 give TickYSpacing 50 and VidFact 0.2, so grid lines fall at Y
        ' 10, 50, 90, 130 and 170, the last on BTop. A MaxCD of 0 makes VidFact infinite.
        VidFact = PlotSize / (MaxCD + TickYSpacing)


        'Plot Borders for the Cartesian beginning with the top border
        If InclBorder = True Then
            X1 = BLeft
            Y1 = ZeroY
            X2 = BRight
            Y2 = ZeroY
            'Plot Sub in module 1 is called here
            gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, X1, Y1, X2, Y2)

            ' Each border segment starts where the previous one ended, so the four lines form a
            ' closed rectangle only in this order.
            X1 = BRight
            Y1 = Y2
            X2 = BRight
            Y2 = BTop
            gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, X1, Y1, X2, Y2)

            X1 = BRight
            Y1 = Y2
            X2 = BLeft
            Y2 = BTop
            gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, X1, Y1, X2, Y2)

            X1 = X2
            Y1 = Y2
            X2 = BLeft
            Y2 = ZeroY
            gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, X1, Y1, X2, Y2)
        End If

        'Plot Vertical Major grid lines, 7 lines, just done for 30 degrees spacing at the present time.
        Dim VerticalTick As Single
        VerticalTick = -90.0 'start of plot
        Dim VerticalDegGridSpacing As Single
        VerticalDegGridSpacing = 30.0
        For I = 1 To 7
            X1 = VerticalTick * BScale
            ' Vertical grid lines start at the candela zero, one tick above ZeroY, not at the
            ' border.
            Y1 = (ZeroY + TickYSpacing) * VidFact
            X2 = VerticalTick * BScale
            Y2 = BTop
            gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, X1, Y1, X2, Y2)
            VerticalTick = VerticalTick + VerticalDegGridSpacing
        Next I

        'plot horizontal grid lines, 5 lines with 4 divisions for the Y axis/candela axis
        Dim HorizonalTick As Single
        HorizonalTick = TickYSpacing
        Dim HorizontalCandelaGridSpacing As Single
        HorizontalCandelaGridSpacing = MaxCD / 4
        For I = 1 To 5
            X1 = BLeft
            Y1 = HorizonalTick * VidFact
            X2 = BRight
            Y2 = HorizonalTick * VidFact
            gsbAddPlotLine(LineColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, X1, Y1, X2, Y2)
            HorizonalTick = HorizonalTick + HorizontalCandelaGridSpacing
            'Plot candela label
            If InclLabels Then
                X1 = 0.0
                Y1 = Y2
                'The rounded value should be an integer so 0 decimal places are passed to the function.
                Number = CStr(gfnRoundOverloadD(MaxCD * ((I - 1) / 4.0), 0))
                gsbAddPlotLabel(LabelColor, LabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor, PlotLabelFontFlag, X1, Y1, Number)
            End If
        Next I

        'Angle Labels
        If InclLabels Then
            VerticalTick = -90.0 'start of plot
            VerticalDegGridSpacing = 30.0 'That is the angle between grid lines
            For I = 1 To 7
                ' The 0 degree label is skipped because the candela labels are placed at X = 0.
                If VerticalTick <> 0.0 Then
                    'Positive labels are shifted to the left
                    If VerticalTick > 0.0 Then
                        ' Moved 8.5 degrees to the left of its grid line.
                        X1 = (VerticalTick - 8.5) * BScale
                    Else
                        X1 = VerticalTick * BScale
                    End If

                    Y1 = (ZeroY + TickYSpacing) * VidFact
                    Number = CStr(VerticalTick)
                    gsbAddPlotLabel(LabelColor, LabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor, PlotLabelFontFlag, X1, Y1, Number)
                End If
                VerticalTick = VerticalTick + VerticalDegGridSpacing
            Next I
        End If
    End Sub

    'Type B polar plot along the horizontal angles (Axis 0) or the vertical angles

    Public Sub PlotTypeBPolar(ByRef PlotSize As Single, ByRef Axis As Short, ByRef AxisColor As Integer, ByRef PlotX1() As Single, ByRef PlotY1() As Single, ByRef PlotX2() As Single, ByRef PlotY2() As Single, ByRef PlotColor() As Integer, ByRef InclLabels As Boolean, ByRef LabelColor As Integer, ByRef LabelFontFlag As Integer, ByRef LabelStr As String, ByRef MaxCD As Double, ByRef PlotLabel() As String, ByRef PlotLabelX() As Single, ByRef PlotLabelY() As Single, ByRef PlotLabelColor() As Integer, ByRef PlotLabelFontFlag() As Integer)

        Dim NumAngles, J As Short
        Dim I, K As Integer
        Dim OtherAngle, Theta As Single
        Dim XRadius, YRadius, XDe, X0, Y0 As Single
        Dim CurrentX, CurrentY As Single
        Dim AddLabel As Boolean
        Dim CurrentAngle As Single
        Dim HoldMaxCD As Double

        'Center Point at half way point of X and Y bounds

        XRadius = (PlotSize + 0.0) / 2.0
        YRadius = (PlotSize + 0.0) / 2.0

        'Axis 0 plots along the horizontal angles, otherwise along the vertical angles
        If Axis = 0 Then
            'First start at one end of the horizontal axis
            If gsnHorAngles(1) <> -90.0 Then
                ' A negative start mirrors the angles onto the other side of the axis when the
                ' data do not already start at -90.
                NumAngles = -ginNumberofHorAngles
            Else
                NumAngles = 1
            End If
            OtherAngle = 0
            AddLabel = False
            For I = NumAngles To ginNumberofHorAngles
                'Skip from -1 to 1 so that angle 0 is plotted only once
                If I = -1 Then
                    I = 1
                End If

                J = Abs(I)
                CurrentAngle = gsnHorAngles(J)
                If I < 0 Then
                    CurrentAngle = -CurrentAngle
                End If

                Theta = CurrentAngle
                'returns the candela value for the horizontal and vertical angle combination
                Call gsbGetCDValue(CurrentAngle, OtherAngle, HoldMaxCD)

                ' Degrees to radians. 0 degrees lies on the vertical through the center and
                ' positive angles go to the +X side. Example: 90 degrees puts the point at
                ' (XRadius + distance, YRadius).
                XDe = Theta * agiRadians
                'MaxCD is the radius of the plot, so the candela value is scaled by the ratio of the
                'plot radius to MaxCD to get the distance from the center.
                Dim PhotoCurrentWidth As Single
                ' Example: PlotSize 200, MaxCD 800 and a value of 400 give a distance of 50 from
                ' the center. A MaxCD of 0 makes the distance infinite or NaN.
                PhotoCurrentWidth = (HoldMaxCD) * (XRadius / MaxCD)

                X0 = XRadius + Sin(XDe) * PhotoCurrentWidth
                Y0 = YRadius - Cos(XDe) * PhotoCurrentWidth

                ' The first point only sets the starting position. Each later point adds one line
                ' from the previous point.
                If I > NumAngles Then
                    'Add the line from the last point to this point
                    gsbAddPlotLine(AxisColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, CurrentX, CurrentY, X0, Y0)
                End If
                'New X and Y, could be the first coordinates set
                CurrentX = X0
                CurrentY = Y0

                'Add a label
                If InclLabels = True And AddLabel = False Then
                    ' Only the first point past 20 degrees gets the label. A LabelColor of -1
                    ' means AxisColor is used.
                    If Theta > 20 Then
                        If LabelColor = -1 Then
                            K = AxisColor
                        Else
                            K = LabelColor
                        End If
                        gsbAddPlotLabel(K, LabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor, PlotLabelFontFlag, CurrentX, CurrentY, LabelStr)
                        'Add just one label
                        AddLabel = True
                    End If
                End If
            Next I
        Else
            If gsnVertAngles(1) = -90.0 Then
                NumAngles = 1
            Else
                NumAngles = -ginNumberofVertAngles
            End If
            OtherAngle = 0
            AddLabel = False
            ' Same index scheme as the horizontal branch: -N to -2, then 1 to N.
            For I = NumAngles To ginNumberofVertAngles
                'Skip from -1 to 1 so that angle 0 is plotted only once
                If I = -1 Then
                    I = 1
                End If

                J = Abs(I)
                Theta = gsnVertAngles(J)

                If I < 0 Then
                    Theta = -Theta
                End If
                CurrentAngle = Theta
                ' Along the vertical angles the horizontal angle is held at 0, the reverse of the
                ' branch above.
                Call gsbGetCDValue(OtherAngle, CurrentAngle, HoldMaxCD)

                XDe = Theta * agiRadians

                Dim PhotoCurrentWidth As Single
                PhotoCurrentWidth = (HoldMaxCD) * (XRadius / MaxCD)

                X0 = XRadius + Sin(XDe) * PhotoCurrentWidth
                Y0 = YRadius - Cos(XDe) * PhotoCurrentWidth
                If I > NumAngles Then
                    'Add the line from the last point to this point
                    gsbAddPlotLine(AxisColor, PlotX1, PlotY1, PlotX2, PlotY2, PlotColor, CurrentX, CurrentY, X0, Y0)
                End If
                'New X and Y, could be the first coordinates set
                CurrentX = X0
                CurrentY = Y0

                'Add a label
                If InclLabels = True And AddLabel = False Then
                    ' Only the first point past -30 degrees gets the label. A LabelColor of -1
                    ' means AxisColor is used.
                    If Theta > -30 Then
                        If LabelColor = -1 Then
                            K = AxisColor
                        Else
                            K = LabelColor
                        End If
                        gsbAddPlotLabel(K, LabelFontFlag, PlotLabelX, PlotLabelY, PlotLabel, PlotLabelColor, PlotLabelFontFlag, CurrentX, CurrentY, LabelStr)
                        'Add just one label
                        AddLabel = True
                    End If
                End If
            Next I
        End If
    End Sub


End Class
