Option Explicit On
Imports System.Math
Partial Module Module1

#Region "Type, Degrees, PI and Photometric Constants"
    ''' <summary>
    ''' Multiply degrees by agiRadians to get radians; agiDegrees is its inverse.
    ''' </summary>
    Public Const agiRadians As Double = 0.0174532925
    Public Const agiDegrees As Double = 57.2957795131
    Public Const PiValue As Double = 3.141592654

    'Photometric Data Type Constants
    Public Const agiTypeC As Short = 1
    ''' <summary>
    ''' ginPhotoType takes these values, and gsbConvertPhotoFile sets it after converting.
    ''' </summary>
    Public Const agiTypeB As Short = 2
    ''' <summary>Photometric types as the utilities class names them: flood photometry is Type B.</summary>
    Public Enum ePhotoType As Short
        C_PHOTOFLOOD = agiTypeB
    End Enum

#End Region

#Region "Meter Type Constants"

    'Common Meter Types
    Public Const agiMeterHorizontal As Short = 0
    Public Const agiMeterNormal As Short = 1 'Or north meter Of Y
    Public Const agiMeterFixed As Short = 2
    Public Const agiMeterVariable As Short = 3 'or South Meter of Z

    'C Meter Types
    Public Const agiMeterVerticalAlong As Short = 4 'Measure along perp vertical plane in same direction as lamp
    Public Const agiMeterVerticalOpposite As Short = 5 'Measure along perp vertical plane in opposite direection of lamp
#End Region

#Region "Other Constants"
    Public Const agiSysRes As Short = 1000
    ''' <summary>
    ''' gfnRoundSysResCalcPts rounds to 1/agiSysResCalcPts, which is four decimal places.
    ''' </summary>
    Public Const agiSysResCalcPts As Short = 10000

    Public Const agiOutputDevicePicBox As Short = 0
    Public Const agiOutputDevicePrinter As Short = 1

    'Orientation Type Constants
    Public Const agiCW As Short = 0
    Public Const agiCCW As Short = 1
    Public Const agiVertical As Short = 2

    Public Const agiOrientSet As Short = 0
    Public Const agiOrientAlong As Short = 1
    Public Const agiOrientPerpCW As Short = 2
    Public Const agiOrientPerpCCW As Short = 3
    Public Const agiOrientOpposite As Short = 4
    Public Const agiOrientVariable As Short = 5

    'Mounting Height
    Public Const agiHtStatic As Short = 0
    Public Const agiHtDynamic As Short = 1

    'Array Constants
    Public Const agiArraySetSpc As Short = 0
    Public Const agiArraySetQty As Short = 1
    Public Const agiArrayCenter As Short = 2

    'Candela Conversion Constants
    Public Const agiConvertBC As Short = 0
    Public Const agiConvertCB As Short = 1

#End Region

#Region "Candela Conversion Constants and Template Constants"
    'The following constants are used in the gsbConvertPhotoFile() subroutine
    'identifies how to transform all angle points
    Public Const agiConvertCBFull As String = "-90,90,2.5"
    ''' <summary>
    ''' This and the templates below hold start,end,step triples read by gsbConvertPhotoFile. The
    ''' Full list above gives 73 angles.
    ''' </summary>
    Public Const agiConvertCBStandard As String = "-90,-85,5,-75,-55,10,-47.5,-37.5,5,-33,-29,4,-25.5,-19.5,3,-17,-3,2,-1,1,1,3,17,2,19.5,25.5,3,29,33,4,37.5,47.5,5,55,75,10,85,90,5"

    ''' <summary>
    ''' This gives 9 + 19 + 9 = 37 angles.
    ''' </summary>
    Public Const agiHorConvertCBType1 As String = "-90,-10,10,-9,9,1,10,90,10"
    Public Const agiVertConvertCBType1 As String = "-90,-10,10,-9,9,1,10,90,10"

    Public Const agiHorConvertCBType2 As String = "-90,-20,10,-18,18,2,20,90,10"
    Public Const agiVertConvertCBType2 As String = "-90,-20,10,-18,18,2,20,90,10"

    Public Const agiHorConvertCBType3 As String = "-90,-30,10,-27,27,3,30,90,10"
    Public Const agiVertConvertCBType3 As String = "-90,-30,10,-27,27,3,30,90,10"

    Public Const agiHorConvertCBType4 As String = "-90,-50,10,-45,45,5,50,90,10"
    Public Const agiVertConvertCBType4 As String = "-90,-50,10,-45,45,5,50,90,10"

    Public Const agiHorConvertCBType5 As String = "-90,-80,10,-72,72,8,80,90,10"
    Public Const agiVertConvertCBType5 As String = "-90,-80,10,-72,72,8,80,90,10"

    ''' <summary>
    ''' This gives 19 angles.
    ''' </summary>
    Public Const agiHorConvertCBType6 As String = "-90,90,10"
    Public Const agiVertConvertCBType6 As String = "-90,90,10"

#End Region

#Region "IES Variable Constants"
    Public ginPhotoType As Short
    Public ginNumberofVertAngles As Short
    Public ginNumberofHorAngles As Short
    Public gsnHorAngles() As Single
    ''' <summary>
    ''' This file fills and reads it as (horizontal, vertical), with both indices starting at 1.
    ''' </summary>
    Public gdbCandela(,) As Double
    Public gsnLuminaireFactor As Single
    Public ginNumberLamps As Short
    Public gsnLumensPerLamp As Single
    Public gsnTotalLumens As Single
    Public ginLumUnitsType As Short
    Public LuminaireWidth As Single
    Public gsnLumLength As Single
    Public gsnLumHeight As Single
    Public gdbLumMaxCd As Single
    Public gsnBallastFactor As Single
    Public gsnWatts As Single
    Public gstCIEType As String

    'Max Candela IES variables
    Public gsnMaxCdHorAngle As Single
    Public gsnMaxCdVertAngle As Single

    'tilted variables
    Public gsnTiltAngles() As Single
    Public gsnTiltFactors() As Single
    Public ginNumberTiltFactors As Short
#End Region

#Region "Current Luminaire Location and Orientation Variables"
    'current coordinates of the luminaire
    Public LuminaireX As Double
    Public LuminaireY As Double
    Public LuminaireZ As Double

    'Current Orientation, Tilt, Roll and Spin of the luminaire
    Public gsnCurOrient As Single
    Public gsnCurTilt As Single
    Public gsnCurRoll As Single
    Public gsnCurSpin As Single

    'current luminaire and meter location and orientation matrix
    Public gdbCurXpXc As Double
    Public gdbCurXpYc As Double
    Public gdbCurXpZc As Double
    Public gdbCurYpXc As Double
    Public gdbCurYpYc As Double
    Public gdbCurYpZc As Double
    Public gdbCurZpXc As Double
    Public gdbCurZpYc As Double
    Public gdbCurZpZc As Double

    'Absolute default Luminaire and Meter Location and Orientation Matrix
    'These variables define how the luminaire, the meter orientation, and
    'the current location and orientation matrix variables are reset to
    'when CAD re-orients the coordinate system
    Public XAxisXc As Double
    Public XAxisYc As Double
    Public XAxisZc As Double
    Public YAxisXc As Double
    Public YAxisYc As Double
    Public YAxisZc As Double
    Public ZAxisXc As Double
    Public ZAxisYc As Double
    Public ZAxisZc As Double

    'current tilt factor used if C Tilt
    Public gsnTiltFactor As Single

    'current Meter Orientation and Tilt
    Public gsnCurMtrOrient As Single
    Public gsnCurMtrTilt As Single

    'The current vector from the luminaire to the meter
    Public gdbCurXVect As Double
    Public gdbCurYVect As Double
    Public gdbCurZVect As Double

    'variables which identify if the RatingType is LCS by limiting degrees
    Public gdbLumLimitFactor As Double 'sets to either 1 or 2

    'variable identifies the angle in which to measure the IES Method limiting data
    Public gsnLimitVal As Double

#End Region

#Region "Grid Template Constants"
    Public Const agiTemplateDown As Short = 0
    Public Const agiTemplateUp As Short = 1
    Public Const agiTemplateNorth As Short = 2
    Public Const agiTemplateSouth As Short = 3
    Public Const agiTemplateEast As Short = 4
    Public Const agiTemplateWest As Short = 5
#End Region

#Region "Units and Method Constants"
    'the gsnUnitsFactor is used throughout the entire program to convert display units
    'to Feet. ie. if meters,Then the gsnUnitsFactor = 3.28ft/m
    Public gsnUnitsFactor As Single

    'The following four variables are used to set the display and the
    'numeric units for the Report and Results screens.  If the
    'gsnDisplayUnits type is equal to Feet or Feet/Inches then the gsnNumericUnits
    'may be either Feet or Inches.  If the Display Units are set to
    'Meters or Centimeters, then the Numeric Units must also be
    'Meters or Centimeters.  The gsnNumericUnits variable is updated
    'each time the Display Units are changed.
    Public ginDisplayUnits As Short
    Public ginNumericUnits As Short

    Public Const agiFeet As Short = 0
    Public Const agiFeetInches As Short = 1
    Public Const agiMeters As Short = 2
    Public Const agiCentimeters As Short = 3

    'used to set display level to Fc or Lux
    Public Const agiFc As Short = 0
    Public Const agiLux As Short = 1

    'used to show how to array the levels
    Public Const agiAvgMin As Short = 0 'This 0 level should be displayed first
    Public Const agiMinAvg As Short = 1

    'used to show Special Criteria
    Public Const agiSpcOk As Short = 0
    Public Const agiSpcExceedsSC As Short = 1
    Public Const agiSpcError As Short = 2

    'used tto load or unload frmResTable
    Public Const agiRTableLoad As Short = 0
    Public Const agiRTableValue As Short = 1
    Public Const agiRTableUnLoad As Short = 0

    'Used to set the Method type
    Public Const agiMethodIES As Short = 0
    Public Const agiMethodCIE As Short = 1
    Public Const agiMethodCIEAS As Short = 2

    'the following constants are used by the subroutine gsbRGBToGrayScale to convert RGB Values to
    'the gray scale equivalent
    Public Const agiRedBandWeight As Double = 0.2125
    ''' <summary>
    ''' The three weights sum to 1, so a gray with equal R, G and B keeps its value.
    ''' </summary>
    Public Const agiGreenBandWeight As Double = 0.7154
    Public Const agiBlueBandWeight As Double = 0.0721

#End Region

#Region "Luminaire Data Type"
    Public Const agiLDOther As Short = 0
    Public Const agiLDPoint As Short = 1
    Public Const agiLDRect As Short = 2
    Public Const agiLDRectwSides As Short = 3
    Public Const agiLDCircular As Short = 4
    Public Const agiLDCircularwSides As Short = 5
    Public Const agiLDSphere As Short = 6
    Public Const agiLDVertCircle As Short = 7
    Public Const agiLDHorCylinder As Short = 8
    Public Const agiLDVertRect As Short = 9
    Public Const agiLDHorCylinderW As Short = 10
    Public Const agiLDEllipse As Short = 11
    Public Const agiLDEllipsoidal As Short = 12

#End Region

#Region "CIE Method Type Constants"

    Public Const agiCIETypeDirect As String = "Direct"
    Public Const agiCIETypeSemiDirect As String = "Semi-Direct"
    Public Const agiCIETypeGeneralDiffuse As String = "General Diffuse"
    Public Const agiCIETypeSemiIndirect As String = "Semi-Indirect"
    Public Const agiCIETypeIndirect As String = "Indirect"

#End Region

#Region "Maximum Candela Vertical Angle"
    Public Const agiMaxCdVertAngleDown As Short = 90
#End Region

#Region "Luminaire Classification by Solid Angle"
    Public LCSRating As LCSRatingType
    Public Const agiLCSPlotLumens As Short = 0
    Public Const agiLCSPlotptLum As Short = 1
    Public Const agiLCSPlotptLamp As Short = 2
#End Region

#Region "Routine to  swap two values"
    Public Sub gsbSwapValuesS(ByRef Value1 As Single, ByRef Value2 As Single)
        Dim TempVal As Single

        TempVal = Value1
        Value1 = Value2
        Value2 = TempVal
    End Sub
#End Region

#Region "Routine to sort an array in ascending order"
    ''' <summary>
    ''' Sorts elements 1 to UBound in place. Element 0 is never read or moved, and arrays with
    ''' UBound of 1 or less come back unchanged. Indices are Short, so UBound must not exceed 32767.
    ''' </summary>
    Public Sub gsbSortValuesS(ByRef SortArray() As Single)
        'Sub Sort sorts array SortArray into Ascending order.
        '---------------------------------------------------
        Dim iStack(UBound(SortArray)) As Short
        Dim IStk As Short
        Dim iLow As Short
        Dim iHigh As Short
        Dim I As Short
        Dim J As Short
        Dim LS As Single

        IStk = 1
        iLow = 1

        iHigh = CShort(UBound(SortArray))
        If Not (iHigh > 1) Then Exit Sub

        Do
            ' The pivot value is copied, so swaps do not change it. The scans below stop at values
            ' equal to it, which keeps them inside the range.
            LS = SortArray(CInt((iHigh + iLow) / 2))

            I = iLow
            J = iHigh

            Do
                Do While SortArray(I) < LS
                    I = I + 1
                Loop

                Do While SortArray(J) > LS
                    J = J - 1
                Loop

                If I > J Then Exit Do
                ' When I = J it is the same element, so no swap is needed, but both indices still
                ' move past it.
                If I < J Then gsbSwapValuesS(SortArray(I), SortArray(J))
                I = I + 1
                J = J - 1
            Loop Until I > J

            ' Only the right part is pushed. The loop goes on with the left part iLow..J and pops
            ' a pair once that part has fewer than two elements.
            If I < iHigh Then
                iStack(IStk) = I
                iStack(IStk + 1) = iHigh
                IStk = CShort(IStk + 2)
            End If
            iHigh = J
            If Not (iLow < iHigh) Then
                If IStk = 1 Then Exit Sub
                IStk = CShort(IStk - 2)
                iLow = iStack(IStk)
                iHigh = iStack(IStk + 1)
            End If
        Loop
    End Sub
#End Region

#Region "Routine to Return Grid Coordinates for a Centered Grid"

    ''' <summary>
    ''' Overwrites points 1 to 3 of GridX, GridY and GridZ, so the arrays need indices 1 to 3.
    ''' PtSpcLr and PtSpcTb must be nonzero because they are divisors. Points 1 and 2 come out on
    ''' one row, and points 2 and 3 on one column.
    ''' </summary>
    Public Sub gsbCalcGridCoordsCentered(ByRef GridX() As Double, ByRef GridY() As Double, ByRef GridZ() As Double, ByRef PtSpcLr As Single, ByRef PtSpcTb As Single, ByRef CenterX As Boolean, ByRef CenterY As Boolean, ByRef OffsetLr As Single, ByRef OffsetTb As Single)
        'This subroutine takes the GridX,Y any Z coordinates for Points 1,2, and 3, and the point
        'spacings between the points and returns the new grid x,y and z coordinates centered around
        'point 1.  The coordinates that are returned are either centered around grid point 1 based on
        'the specified grid spacing, or have the same spacing as the specified grid spacing but adjusted
        'to the nearest grid spacing based on a program wide system resolution rounding variable or based
        'on a point spacing and unit rounding factor.
        'All points are measured from Point 1. This subroutine takes into
        'consideration that Point 1, 2 and 3 may not be along a true E/W, N/S, up/down.
        'For example: If the grid point rows and/or columns are not oriented along a true N/S or E/W line
        'this subroutine still returns the correct grid coordinates.

        Dim CurOrient As Single, CurTilt As Single, CurRoll As Single, CurSpin As Single
        Dim Length As Single, Width As Single, LrLength As Single, TbLength As Single
        Dim LrSteps As Single, TbSteps As Single
        Dim Yaw As Single, Pitch As Single, Roll As Single, Tmp As Single
        Dim X1Pt1 As Single, Y1Pt1 As Single, X1Pt2 As Single, Y1Pt2 As Single
        Dim X1Pt3 As Single, Y1Pt3 As Single, GridX1 As Double
        Dim GridY1 As Double, GridZ1 As Double
        Dim SinYaw As Double, CosYaw As Double, CosPitch As Double, SinPitch As Double
        Dim Xx As Double, Xy As Double
        Dim Xz As Double, Yx As Double, Yy As Double, Yz As Double
        Dim Zx As Double, Zy As Double, Zz As Double
        Dim LrOffsetAmount As Single, TbOffsetAmount As Single

        ' Point 1 is overwritten at the end, but all three results are offsets from its original
        ' position.
        GridX1 = GridX(1) 'stores original luminaire grid point position
        GridY1 = GridY(1)
        GridZ1 = GridZ(1)

        'The LrOffsetAmount and the TbOffsetAmount can be negative.  A negative number identifies that the offset
        'is determined by the specific grid amount, not the default amount.
        If OffsetLr < 0 Then
            ' Example: PtSpcLr 10 with a negative OffsetLr gives an inset of 2.5 at each end.
            LrOffsetAmount = PtSpcLr / 4
        Else
            LrOffsetAmount = OffsetLr
        End If
        If OffsetTb < 0 Then
            TbOffsetAmount = PtSpcTb / 4
        Else
            TbOffsetAmount = OffsetTb
        End If

        ' This routine uses CurOrient as the heading of edge 1-2, CurRoll - 90 as its slope and
        ' CurSpin as its length.
        gsbCalcOrientTilt(GridX(1), GridY(1), GridZ(1), GridX(2), GridY(2), GridZ(2), CurOrient, CurTilt, CurRoll, CurSpin, True)

        LrLength = CurSpin
        Length = LrLength - LrOffsetAmount * 2   'calculates the measured length
        'used to determine LeftRight Direction Angle and Tilt
        Yaw = CurOrient

        ' When the two insets use up the whole edge, Length becomes 0 and the inset becomes half
        ' the edge, so one column lands in the middle. Example: an edge of 4 with inset 2.5 gives
        ' Length -1, and the inset is reset to 2.
        If Length <= 0 Then
            Length = 0
            LrOffsetAmount = CurSpin / 2
        End If

        ' If edge 1-2 changes height, Pitch tilts the left-right axis. Otherwise edge 1-2 is
        ' level, and Pitch tilts the top-bottom axis in the second branch.
        If GridZ(1) <> GridZ(2) Then 'if the direction is along the z-axis
            '90 = straight down
            Pitch = CurRoll - 90
            ' This call overwrites the Cur values with those of edge 2-3, so Yaw and Pitch must be
            ' taken from edge 1-2 before it.
            gsbCalcOrientTilt(GridX(2), GridY(2), GridZ(2), GridX(3), GridY(3), GridZ(3), CurOrient, CurTilt, CurRoll, CurSpin, True)
            TbLength = CurSpin
            Width = TbLength - TbOffsetAmount * 2 'calculates the measured width
            'Determines which direction to traverse around for the width
            Roll = CurOrient
            If Width <= 0 Then
                Width = 0
                TbOffsetAmount = CurSpin / 2
            End If
            If Roll < Yaw Then Roll = Roll + 360
            ' Example: edge 25, spacing 5 and default inset 1.25 give Length 22.5 and 4 whole
            ' steps (20). The leftover 2.5 is split, so X1Pt1 = 2.5 and the last column is at
            ' 22.5. X1Pt2 = 25 lies half a spacing beyond that last column.
            If CenterX Then
                'calculates the number of grid spacing units between the left and right grid point
                LrSteps = Length / PtSpcLr
                'calculates X coordinate difference from X luminaire point (transformed)
                X1Pt1 = LrOffsetAmount + (Length - Int(LrSteps) * PtSpcLr) / 2
                'X coordinate point 2 of the left and right extremes
                X1Pt2 = X1Pt1 + (Int(LrSteps) * PtSpcLr) + PtSpcLr / 2
                X1Pt3 = X1Pt2
            Else
                LrSteps = Cos(Pitch * agiRadians)
                If LrSteps <> 0 Then
                    LrSteps = LrLength / Cos(Pitch * agiRadians) / PtSpcLr
                Else
                    LrSteps = 0
                End If

                'calculates X coordinate difference from X luminaire point (transformed)
                X1Pt1 = 0
                'X coordinate point 2 of the left and right extremes
                X1Pt2 = (Int(LrSteps) * PtSpcLr) + PtSpcLr / 2
                X1Pt3 = X1Pt2
            End If

            If CenterY Then
                'calculates the number of grid spacing units between the top and bottom grid point
                TbSteps = Width / PtSpcTb
                Y1Pt1 = TbOffsetAmount + (Width - Int(TbSteps) * PtSpcTb) / 2
                Y1Pt2 = Y1Pt1
                Y1Pt3 = Y1Pt2 + (Int(TbSteps) * PtSpcTb) + PtSpcTb / 2
            Else
                ' Here the far row is set whole steps plus two thirds of a spacing out, where the
                ' centered case uses one half.
                TbSteps = TbLength / PtSpcTb
                'calculates Y coordinate difference from Y luminaire point (transformed)
                Y1Pt1 = 0
                Y1Pt2 = 0
                Y1Pt3 = (Int(TbSteps) * PtSpcTb) + PtSpcTb / 1.5
            End If

            'rotates the transformed coordinates around the X and Y axis
            CosYaw = Cos(Yaw * agiRadians)
            SinYaw = Sin(Yaw * agiRadians)
            CosPitch = Cos(Pitch * agiRadians)
            SinPitch = Sin(Pitch * agiRadians)

            ' X1 runs along edge 1-2 and Y1 along edge 2-3. Each local point is turned by Yaw
            ' about the vertical and tilted by Pitch along X1.
            Xx = (X1Pt1 * (CosYaw * CosPitch)) + (Y1Pt1 * -SinYaw)
            Xy = (X1Pt1 * (SinYaw * CosPitch)) + (Y1Pt1 * CosYaw)
            Xz = (X1Pt1 * SinPitch)

            Yx = (X1Pt2 * (CosYaw * CosPitch)) + (Y1Pt2 * -SinYaw)
            Yy = (X1Pt2 * (SinYaw * CosPitch)) + (Y1Pt2 * CosYaw)
            Yz = (X1Pt2 * SinPitch)

            Zx = (X1Pt3 * (CosYaw * CosPitch)) + (Y1Pt3 * -SinYaw)
            Zy = (X1Pt3 * (SinYaw * CosPitch)) + (Y1Pt3 * CosYaw)
            Zz = (X1Pt3 * SinPitch)

        Else  'if the direction is not along the z-axis

            gsbCalcOrientTilt(GridX(2), GridY(2), GridZ(2), GridX(3), GridY(3), GridZ(3), CurOrient, CurTilt, CurRoll, CurSpin, True)
            TbLength = CurSpin
            'calculates the measured width
            Width = TbLength - TbOffsetAmount * 2
            'Positions the Luminaire at 0 degrees from straight down
            Pitch = CurRoll - 90
            'Determines which direction to traverse around for the width
            Roll = CurOrient
            If Width <= 0 Then
                Width = 0
                TbOffsetAmount = CurSpin / 2
            End If
            ' Adding 360 keeps Roll - Yaw between 0 and 360. Above 180 the second edge turns the
            ' other way from the first, and Pitch is mirrored to 180 - Pitch, so 30 becomes 150.
            If Roll < Yaw Then Roll = Roll + 360
            'calculates the luminaire tilt
            If Roll - Yaw > 180 Then
                'finds the complement between the tilt and 90
                Tmp = 90 - Pitch
                'Sets the tilt to the complement
                Pitch = 90 + Tmp
            End If

            If CenterX Then
                'calculates the number of grid spacing units between the left and right grid point
                LrSteps = Length / PtSpcLr
                'calculates X coordinate difference from X luminaire point (transformed)
                X1Pt1 = LrOffsetAmount + (Length - Int(LrSteps) * PtSpcLr) / 2
                'X coordinate point 2 of the left and right extremes
                X1Pt2 = X1Pt1 + (Int(LrSteps) * PtSpcLr) + PtSpcLr / 2
                X1Pt3 = X1Pt2
            Else
                LrSteps = Cos(Pitch * agiRadians)
                ' Cos of 90 degrees through agiRadians is tiny but not exactly 0, so Pitch = 90 is
                ' tested directly to avoid dividing by it.
                If Pitch = 90 Then
                    LrSteps = LrLength / PtSpcLr
                ElseIf LrSteps <> 0 Then
                    LrSteps = LrLength / Cos(Pitch * agiRadians) / PtSpcLr
                Else
                    LrSteps = 0
                End If
                'calculates X coordinate difference from X luminaire point (transformed)
                X1Pt1 = 0
                'X coordinate point 2 of the left and right extremes
                X1Pt2 = (Int(LrSteps) * PtSpcLr) + PtSpcLr / 2
                X1Pt3 = X1Pt2
            End If

            If CenterY Then
                'calculates the number of grid spacing units between the top and bottom grid point
                TbSteps = Width / PtSpcTb
                Y1Pt1 = TbOffsetAmount + (Width - Int(TbSteps) * PtSpcTb) / 2
                Y1Pt2 = Y1Pt1
                Y1Pt3 = Y1Pt2 + (Int(TbSteps) * PtSpcTb) + PtSpcTb / 2
            Else
                TbSteps = TbLength / PtSpcTb
                'calculates Y coordinate difference from Y luminaire point (transformed)
                Y1Pt1 = 0
                Y1Pt2 = 0
                Y1Pt3 = (Int(TbSteps) * PtSpcTb) + PtSpcTb / 1.5
            End If

            'rotates the transformed coordinates around the X and Y axis
            CosYaw = Cos(Yaw * agiRadians)
            SinYaw = Sin(Yaw * agiRadians)
            CosPitch = Cos(Pitch * agiRadians)
            SinPitch = Sin(Pitch * agiRadians)

            ' Here Pitch tilts the Y1 axis, so only the Y1 part gets a z component.
            Xx = (X1Pt1 * CosYaw) + (Y1Pt1 * (-SinYaw * CosPitch))
            Xy = (X1Pt1 * SinYaw) + (Y1Pt1 * (CosYaw * CosPitch))
            Xz = (Y1Pt1 * SinPitch)

            Yx = (X1Pt2 * CosYaw) + (Y1Pt2 * (-SinYaw * CosPitch))
            Yy = (X1Pt2 * SinYaw) + (Y1Pt2 * (CosYaw * CosPitch))
            Yz = (Y1Pt2 * SinPitch)

            Zx = (X1Pt3 * CosYaw) + (Y1Pt3 * (-SinYaw * CosPitch))
            Zy = (X1Pt3 * SinYaw) + (Y1Pt3 * (CosYaw * CosPitch))
            Zz = (Y1Pt3 * SinPitch)

        End If

        'sets the luminaire origin back
        GridX(1) = GridX1 + gfnRoundSysResOverloadD(Xx)
        GridY(1) = GridY1 + gfnRoundSysResOverloadD(Xy)
        GridZ(1) = GridZ1 + gfnRoundSysResOverloadD(Xz)
        GridX(2) = GridX1 + gfnRoundSysResOverloadD(Yx)
        GridY(2) = GridY1 + gfnRoundSysResOverloadD(Yy)
        GridZ(2) = GridZ1 + gfnRoundSysResOverloadD(Yz)
        GridX(3) = GridX1 + gfnRoundSysResOverloadD(Zx)
        GridY(3) = GridY1 + gfnRoundSysResOverloadD(Zy)
        GridZ(3) = GridZ1 + gfnRoundSysResOverloadD(Zz)

    End Sub
#End Region

#Region "Function returns a string with all specified characters replaced"
    ''' <summary>
    ''' Replaces rather than removes, so the length is unchanged. Matching is case-sensitive, and
    ''' ChkStr itself is not changed. For a longer RemoveChr only the first character of each match
    ''' becomes "_".
    ''' </summary>
    Public Function gfnRemoveChr(ByRef ChkStr As String, ByRef RemoveChr As String, Optional ByRef RemoveChr2 As String = "", Optional ByRef RemoveChr3 As String = "") As String
        'Replaces all of the specified Characters in a string with an underscore.
        '-----------------------------------------------------
        Dim StToChk As String
        Dim ChkPos As Short

        StToChk = ChkStr
        ChkPos = InStr(StToChk, RemoveChr, CompareMethod.Binary)
        Do Until ChkPos = 0 'Loops until no more Instances of RemoveChr are found in ChkStr.
            Mid(StToChk, ChkPos, 1) = "_" 'Replaces the Character with an underscore.
            ChkPos = InStr(StToChk, RemoveChr, CompareMethod.Binary)
        Loop
        If RemoveChr2 <> "" Then
            ChkPos = InStr(StToChk, RemoveChr2, CompareMethod.Binary)
            Do Until ChkPos = 0
                Mid(StToChk, ChkPos, 1) = "_"
                ChkPos = InStr(StToChk, RemoveChr2, CompareMethod.Binary)
            Loop
        End If
        If RemoveChr3 <> "" Then
            ChkPos = InStr(StToChk, RemoveChr3, CompareMethod.Binary)
            Do Until ChkPos = 0
                Mid(StToChk, ChkPos, 1) = "_"
                ChkPos = InStr(StToChk, RemoveChr3, CompareMethod.Binary)
            Loop
        End If
        gfnRemoveChr = StToChk
    End Function
#End Region

#Region "Function to Calculate the XY Location of an Offset Point"
    ''' <summary>
    ''' Orient is ByRef, so the caller's value is reduced by 360, once, when it is above 360. The
    ''' four axis cases avoid the rounding error of Cos and Sin, so those offsets are exact.
    ''' </summary>
    Public Sub gsbCalcOffsetXY(ByRef PtX As Double, ByRef PtY As Double, ByRef Orient As Single, ByRef Offset As Single, ByRef PtXOffset As Double, ByRef PtYOffset As Double)
        'added to allow cw and ccw
        If Orient > 360 Then Orient = Orient - 360
        'Calculates the X and Y location of the offset point.
        Select Case Orient
            Case 0 : PtXOffset = PtX + Offset : PtYOffset = PtY
            Case 90 : PtXOffset = PtX : PtYOffset = PtY + Offset
            Case 180 : PtXOffset = PtX - Offset : PtYOffset = PtY
            Case 270 : PtXOffset = PtX : PtYOffset = PtY - Offset
            Case Else : PtXOffset = PtX + (Offset * Cos(Orient * agiRadians))
                PtYOffset = PtY + (Offset * Sin(Orient * agiRadians))
        End Select
    End Sub
#End Region

#Region "ArcSin Function"
    ''' <summary>
    ''' The result is in radians. For 1 or -1 the ratio becomes infinite and Atan returns plus or
    ''' minus pi/2; beyond that range Sqrt yields NaN.
    ''' </summary>
    Public Function gfnArcSin(ByRef Value As Double) As Double
        'Returns the arc sin of a value.
        '-------------------------------
        gfnArcSin = Atan(Value / Sqrt(-Value * Value + 1))
    End Function
#End Region

#Region "Routine which rounds a value to the nearest agiSysResCalcPts decimal place"
    ''' <summary>
    ''' Rounds to 1/10000, so 1.23456 gives 1.2346. Int floors, so halves round toward positive
    ''' infinity. Zero returns 0.
    ''' </summary>
    Public Function gfnRoundSysResCalcPts(ByRef Value As Double) As Single
        'Rounds a value to the nearest agiSysResCalcPts decimal place.
        '-------------------------------------------------------------
        If Value <> 0 Then
            gfnRoundSysResCalcPts = CSng(Int(Value * agiSysResCalcPts + 0.5) / agiSysResCalcPts)
        Else
            gfnRoundSysResCalcPts = 0
        End If
    End Function
#End Region

#Region "Function to round up to the next integer if the value is not an integer"
    ''' <summary>
    ''' Also a ceiling for negatives: 2.1 gives 3 and -1.5 gives -1.
    ''' </summary>
    Public Function gfnRoundUp(ByRef Value As Single) As Single
        'Sets value up to the next integer if the current value is not an integer.
        '------------------------------------------------------------------------
        If (Int(Value) <> Value) Then
            gfnRoundUp = Int(Value) + 1
        Else
            gfnRoundUp = Value
        End If
    End Function
#End Region

#Region "Routine to convert a delimited string into an array of single values"
    ''' <summary>
    ''' Returns values in BreakArray(1) to BreakArray(BreakValues); index 0 is unused. BreakStr is
    ''' consumed and is empty on return. A blank string sets BreakValues to 0 and leaves BreakArray
    ''' untouched.
    ''' </summary>
    Public Sub gsbBreakup(ByRef BreakStr As String, ByRef BreakArray() As Single, ByRef BreakValues As Short)
        'Breaks up a delimited string into an array of values.
        'BreakStr = a delimited string of values.
        '       numbers may be either positive or negative
        '       number may be in the form of  .01 , etc
        '       an approximate length of the string = 303 characters
        '-----------------------------------------------------
        Dim I As Integer
        Dim Chk As Short
        Dim Length As Integer
        Dim K As Short
        Dim CommPos As Short
        Dim NewStr As String = ""

        BreakStr = Trim(BreakStr)
        If Len(BreakStr) Then
            BreakValues = 1 'counts the number of values in the array.
            Length = Len(BreakStr)
            'Replaces all space or commas with the same delimiter.
            For I = 1 To Length
                ' A run of spaces and commas counts as one delimiter. Trailing delimiters add no
                ' value, because a value is counted only when a character follows them.
                If Mid(BreakStr, I, 1) = " " Or Mid(BreakStr, I, 1) = "," Then
                    Chk = 1
                Else
                    If Chk = 1 Then
                        NewStr = NewStr & ":" 'replaces space and commas with ":"
                        Chk = 0
                        BreakValues = BreakValues + 1
                    End If
                    NewStr = NewStr & Mid(BreakStr, I, 1)
                End If
            Next I
            ' The final ":" ends the last value too, so the loop below can always cut up to the
            ' next ":".
            BreakStr = NewStr & ":"
            ReDim BreakArray(BreakValues)
            K = 0
            Do
                CommPos = InStr(BreakStr, ":", CompareMethod.Binary)
                K = K + 1
                ' Val stops at the ":", so "-2.5:" gives -2.5. Text that is not a number gives 0.
                BreakArray(K) = Val(Mid(BreakStr, 1, CommPos))
                BreakStr = LTrim(Mid(BreakStr, CommPos + 1, Len(BreakStr)))
            Loop Until Len(BreakStr) = 0
        Else
            BreakValues = 0
        End If
    End Sub
#End Region

#Region "Procedure to convert from one photometric format to another which is used for plotting"

    Public Sub gsbConvertPhotoFile(ByRef LatConvert As String, ByRef VertConvert As String, Optional ByRef ConvertType As Short = 0, Optional ByRef LumOrientAdder As Single = 0, Optional ByRef LumTiltAdder As Single = 0, Optional ByRef LumRollAdder As Single = 0, Optional ByRef LumSpinAdder As Single = 0)
        'Sub gsbConvertPhotoFile converts the current luminaire data between the Type B and
        'Type C coordinate systems using the angle ranges in LatConvert and VertConvert and
        'replaces the current vertical angles, horizontal angles and candela values.
        'ConvertType determines the conversion direction, Type C to Type B or vice versa.
        Dim Bins As Integer
        Dim ctr1 As Integer
        Dim ctr2 As Integer
        Dim ctr3 As Integer
        Dim TmpConvert() As Single
        Dim TmpConvert2 As Short
        Dim TmpLatConv1() As Single
        Dim TmpLatConv2() As Single
        Dim TmpLatConv3() As Single
        Dim NumConvertPts As Integer
        Dim TmpHorAngle() As Single
        Dim TmpVertConv1() As Single
        Dim TmpVertConv2() As Single
        Dim TmpVertConv3() As Single
        Dim NumVertPts As Integer
        Dim TmpVertAngle() As Single
        Dim NumVertCalcPts As Integer
        Dim TmpVertCalcP() As Double
        Dim TmpHorCalcP() As Double
        Dim TmpPVect() As Double
        Dim TmpRelAngle() As Double
        Dim NumHorCalcPts As Integer
        Dim TmpHorAngle1 As Single
        Dim TmpVertAngle1 As Single
        Dim HorVect As Double
        Dim VertVect As Double
        Dim PtCntPerpNormal As Double
        Dim TmpRelAngle1 As Single
        Dim TmpTilt As Single
        Dim TmpH0 As Single
        Dim AdjCd As Double

        'This subroutine copies the candela array, vert and hor angle and converts them to the
        'current plot type.
        Dim MaxDecimalLength As Integer = 0
        Dim CalcDecimals As String
        Dim TmpNumDecimalPlaces As Integer
        Dim iPosition As Integer

        'First determine the maximum amount of decimal places in the candela values
        For ctr1 = 1 To ginNumberofHorAngles
            For ctr2 = 1 To ginNumberofVertAngles
                CalcDecimals = gdbCandela(ctr1, ctr2).ToString(System.Globalization.CultureInfo.InvariantCulture)
                iPosition = InStr(CalcDecimals, ".")
                If iPosition > 0 Then
                    TmpNumDecimalPlaces = Len(CalcDecimals) - iPosition
                Else
                    TmpNumDecimalPlaces = 0
                End If
                If TmpNumDecimalPlaces > MaxDecimalLength Then MaxDecimalLength = TmpNumDecimalPlaces
            Next
        Next

        If MaxDecimalLength > 7 Then MaxDecimalLength = 7 'ies restriction if over 7


        Bins = 0
        ' gsbBreakup takes its string ByRef and consumes it, so a variable passed as LatConvert or
        ' VertConvert is empty afterwards; constants are passed as copies. The list must hold
        ' start,end,step triples, so its count must be a multiple of 3.
        Call gsbBreakup(LatConvert, TmpConvert, TmpConvert2)
        ' Example: nine fields give three triples.
        NumConvertPts = CInt(TmpConvert2 / 3)
        ReDim TmpLatConv1(NumConvertPts)
        ReDim TmpLatConv2(NumConvertPts)
        ReDim TmpLatConv3(NumConvertPts)
        ctr3 = 0
        For ctr1 = 1 To TmpConvert2 Step 3
            ctr3 = ctr3 + 1
            TmpLatConv1(ctr3) = TmpConvert(ctr1)
            TmpLatConv2(ctr3) = TmpConvert(ctr1 + 1)
            TmpLatConv3(ctr3) = TmpConvert(ctr1 + 2)
            ' Each triple adds (end - start) / step + 1 angles; "-90,90,2.5" gives 180 / 2.5 + 1 =
            ' 73.
            Bins = Bins + ((TmpLatConv2(ctr3) - TmpLatConv1(ctr3)) / TmpLatConv3(ctr3) + 1)
        Next ctr1

        'redimensions the total number of horizontal angles by adding Bins.
        ReDim TmpHorAngle(Bins)
        ctr3 = 0
        For ctr1 = 1 To NumConvertPts
            ' The array is sized from that formula but filled by stepping until past the end, so
            ' the count is taken from the angles stored. The loop always stores the start value at
            ' least once.
            TmpH0 = gfnRoundSysResOverloadS(TmpLatConv1(ctr1))
            Do
                ctr3 = ctr3 + 1
                TmpHorAngle(ctr3) = TmpH0
                TmpH0 = gfnRoundSysResOverloadS(TmpH0 + TmpLatConv3(ctr1))
            Loop Until TmpH0 > TmpLatConv2(ctr1)
        Next ctr1
        Bins = ctr3

        Call gsbBreakup(VertConvert, TmpConvert, TmpConvert2)
        NumConvertPts = CInt(TmpConvert2 / 3)
        ReDim TmpVertConv1(NumConvertPts)
        ReDim TmpVertConv2(NumConvertPts)
        ReDim TmpVertConv3(NumConvertPts)
        ctr3 = 0
        For ctr1 = 1 To TmpConvert2 Step 3
            ctr3 = ctr3 + 1
            TmpVertConv1(ctr3) = TmpConvert(ctr1)
            TmpVertConv2(ctr3) = TmpConvert(ctr1 + 1)
            TmpVertConv3(ctr3) = TmpConvert(ctr1 + 2)
            NumVertPts = NumVertPts + ((TmpVertConv2(ctr3) - TmpVertConv1(ctr3)) / TmpVertConv3(ctr3) + 1)
        Next ctr1

        'redimensions the total number of vertical angles by adding NumVertPts.
        ReDim TmpVertAngle(NumVertPts)
        ctr3 = 0
        For ctr1 = 1 To NumConvertPts
            TmpH0 = gfnRoundSysResOverloadS(TmpVertConv1(ctr1))
            Do
                ctr3 = ctr3 + 1
                TmpVertAngle(ctr3) = TmpH0
                TmpH0 = gfnRoundSysResOverloadS(TmpH0 + TmpVertConv3(ctr1))
            Loop Until TmpH0 > TmpVertConv2(ctr1)
        Next ctr1
        NumVertPts = ctr3

        NumVertCalcPts = (NumVertPts * Bins)

        'redimensions the number of calc points to calculate based on the photometric data
        ReDim TmpVertCalcP(NumVertCalcPts)
        ReDim TmpHorCalcP(NumVertCalcPts)
        ReDim TmpPVect(NumVertCalcPts)
        ReDim TmpRelAngle(NumVertCalcPts)

        '------------------------------------------------
        NumHorCalcPts = 1
        ' Points are stored horizontal-major, vertical-minor. The copy into gdbCandela at the end
        ' walks them in the same order.
        For ctr1 = 1 To Bins

            For ctr2 = 1 To NumVertPts
                TmpHorAngle1 = TmpHorAngle(ctr1)
                TmpVertAngle1 = TmpVertAngle(ctr2)

                ' Only agiConvertCB takes the C to B path; every other value, including the
                ' default 0, converts B to C.
                If ConvertType = agiConvertCB Then 'converts from type C to type B coordinates

                    ' Tan of 90 degrees and division by Cos of 90 degrees blow up, so the end
                    ' angles are moved just inside the range.
                    If TmpVertAngle1 = 90 Then
                        TmpVertAngle1 = 89.99
                    ElseIf TmpVertAngle1 = -90 Then
                        TmpVertAngle1 = -89.99
                    End If
                    If TmpHorAngle1 = 90 Then
                        TmpHorAngle1 = 89.99
                    ElseIf TmpHorAngle1 = -90 Then
                        TmpHorAngle1 = -89.99
                    End If

                    TmpVertAngle1 = TmpVertAngle1 * agiRadians
                    TmpHorAngle1 = TmpHorAngle1 * agiRadians
                    ' Each direction becomes offsets on a plane at unit distance from the
                    ' luminaire, which is placed at height 1 below.
                    TmpVertCalcP(NumHorCalcPts) = Tan(TmpVertAngle1)
                    TmpHorCalcP(NumHorCalcPts) = -Tan(TmpHorAngle1) / Cos(TmpVertAngle1)
                    TmpPVect(NumHorCalcPts) = 0


                Else 'converts from type B to type C coordinates

                    Select Case TmpVertAngle1

                        ' An exact 90 has no finite tangent, so the direction comes from Cos and
                        ' Sin of the horizontal angle with vector code 1.
                        Case 90 'straight forward
                            TmpHorAngle1 = TmpHorAngle1 * agiRadians
                            TmpVertCalcP(NumHorCalcPts) = Cos(TmpHorAngle1)
                            TmpHorCalcP(NumHorCalcPts) = Sin(TmpHorAngle1)
                            TmpPVect(NumHorCalcPts) = 1

                        ' Above 90 the point lies in the opposite hemisphere. The signs are
                        ' flipped, and code 2 selects the opposite direction below.
                        Case Is > 90
                            'gets and places the relative vertical and hor angles
                            TmpVertAngle1 = TmpVertAngle1 * agiRadians
                            TmpHorAngle1 = TmpHorAngle1 * agiRadians
                            TmpVertCalcP(NumHorCalcPts) = -Cos(TmpHorAngle1) * Tan(TmpVertAngle1)
                            TmpHorCalcP(NumHorCalcPts) = -Sin(TmpHorAngle1) * Tan(TmpVertAngle1)
                            TmpPVect(NumHorCalcPts) = 2

                        Case Else
                            'gets and places the relative vertical and hor angles
                            TmpVertAngle1 = TmpVertAngle1 * agiRadians
                            TmpHorAngle1 = TmpHorAngle1 * agiRadians
                            TmpVertCalcP(NumHorCalcPts) = Cos(TmpHorAngle1) * Tan(TmpVertAngle1)
                            TmpHorCalcP(NumHorCalcPts) = Sin(TmpHorAngle1) * Tan(TmpVertAngle1)
                            TmpPVect(NumHorCalcPts) = 0
                    End Select
                End If
                NumHorCalcPts = NumHorCalcPts + 1
            Next ctr2
        Next ctr1

        ' The factors are forced to 1 so raw candela values come back. They are not restored, so
        ' gsnUnitsFactor is still 1 when this routine returns.
        gsnLuminaireFactor = 1
        gsnTiltFactor = 1
        gsnUnitsFactor = 1

        ' The luminaire sits at x 0, y 0, height 1, matching the unit-distance offsets above.
        Call gsbLuminaireLocation(0, 0, 1, LumOrientAdder, LumTiltAdder, LumRollAdder, LumSpinAdder, 1)

        For NumHorCalcPts = 1 To NumVertCalcPts

            '---------------------------------------------
            HorVect = TmpVertCalcP(NumHorCalcPts)
            VertVect = TmpHorCalcP(NumHorCalcPts)
            PtCntPerpNormal = TmpPVect(NumHorCalcPts)

            If PtCntPerpNormal = 0 Then
                'due to current rotational order Roll is facing down into -z and tilt needs to be 90 degrees from -z measured
                'from top down in negative x direction
                TmpRelAngle1 = 0
                TmpTilt = 0
            ElseIf PtCntPerpNormal = 2 Then 'Opposite Direction
                TmpRelAngle1 = 0
                TmpTilt = 180
            Else
                TmpRelAngle1 = -99
                TmpTilt = -99
            End If

            ' AdjCd is reset before every point so no value carries over from the last one.
            AdjCd = 0

            CalcPointValue(HorVect, VertVect, PtCntPerpNormal, TmpRelAngle1, TmpTilt, AdjCd, False, False)

            ' Despite its name, TmpRelAngle holds the candela value for each point. Its entries
            ' start at 0, so this stores AdjCd.
            TmpRelAngle(NumHorCalcPts) = TmpRelAngle(NumHorCalcPts) + AdjCd

        Next NumHorCalcPts
        'changes the maximum horizontal, vertical angles, the actual angles and the candela values to those of the plot value

        ginNumberofVertAngles = NumVertPts
        ginNumberofHorAngles = Bins

        ' Any other ConvertType leaves ginPhotoType unchanged.
        Select Case ConvertType
            Case agiConvertBC : ginPhotoType = agiTypeC
            Case agiConvertCB : ginPhotoType = agiTypeB
        End Select

        'Sets gsnVertAngles and gsnHorAngles to the converted angles
        ReDim gsnVertAngles(ginNumberofVertAngles)
        ReDim gsnHorAngles(ginNumberofHorAngles)
        ReDim gdbCandela(ginNumberofHorAngles, ginNumberofVertAngles)
        For ctr1 = 1 To ginNumberofVertAngles
            gsnVertAngles(ctr1) = TmpVertAngle(ctr1)
        Next ctr1

        For ctr1 = 1 To ginNumberofHorAngles
            gsnHorAngles(ctr1) = TmpHorAngle(ctr1)
        Next

        ctr3 = 1
        For ctr1 = 1 To ginNumberofHorAngles
            For ctr2 = 1 To ginNumberofVertAngles
                ' Converted values are rounded to the most decimals found in the source candela,
                ' at most 7.
                gdbCandela(ctr1, ctr2) = gfnRoundOverloadD(TmpRelAngle(ctr3), MaxDecimalLength)
                ctr3 = ctr3 + 1
            Next ctr2
        Next ctr1

    End Sub
#End Region

End Module
