Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Drawing.Imaging

<ClassInterface(ClassInterfaceType.AutoDual)> Partial Public Class utilities
    Implements IDisposable


    'Photometric error codes
    Private Const agiPhotoErr1 As String = "|1"
    ''' <summary>
    ''' Each error code is a pipe character followed by its number; the numbers run from 1 to 40,
    ''' but there is no code for 24.
    ''' </summary>
    Private Const agiPhotoErr2 As String = "|2"
    Private Const agiPhotoErr3 As String = "|3"
    Private Const agiPhotoErr4 As String = "|4"
    Private Const agiPhotoErr5 As String = "|5"
    Private Const agiPhotoErr6 As String = "|6"
    Private Const agiPhotoErr7 As String = "|7"
    Private Const agiPhotoErr8 As String = "|8"
    Private Const agiPhotoErr9 As String = "|9"
    Private Const agiPhotoErr10 As String = "|10"
    Private Const agiPhotoErr11 As String = "|11"
    Private Const agiPhotoErr12 As String = "|12"
    Private Const agiPhotoErr13 As String = "|13"
    Private Const agiPhotoErr14 As String = "|14"
    Private Const agiPhotoErr15 As String = "|15"
    Private Const agiPhotoErr16 As String = "|16"
    Private Const agiPhotoErr17 As String = "|17"
    Private Const agiPhotoErr18 As String = "|18"
    Private Const agiPhotoErr19 As String = "|19"
    Private Const agiPhotoErr20 As String = "|20"
    Private Const agiPhotoErr21 As String = "|21"
    Private Const agiPhotoErr22 As String = "|22"
    Private Const agiPhotoErr23 As String = "|23"
    Private Const agiPhotoErr25 As String = "|25"
    Private Const agiPhotoErr26 As String = "|26"
    Private Const agiPhotoErr27 As String = "|27"
    Private Const agiPhotoErr28 As String = "|28"
    Private Const agiPhotoErr29 As String = "|29"
    Private Const agiPhotoErr30 As String = "|30"
    Private Const agiPhotoErr31 As String = "|31"
    Private Const agiPhotoErr32 As String = "|32"
    Private Const agiPhotoErr33 As String = "|33"
    Private Const agiPhotoErr34 As String = "|34"
    Private Const agiPhotoErr35 As String = "|35"
    Private Const agiPhotoErr36 As String = "|36"
    Private Const agiPhotoErr37 As String = "|37"
    Private Const agiPhotoErr38 As String = "|38"
    Private Const agiPhotoErr39 As String = "|39"
    Private Const agiPhotoErr40 As String = "|40"

    Private disposedValue As Boolean  ' To detect redundant calls

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Returns efficacy as sngLER times total lumens times BallastFactor divided by Watts, passed
    ''' through gfnRoundOverloadS with 0 places. It also writes sngLER to RtnLumEfficiency, the
    ''' rounded total zonal flux to LumLumens, and the peak candela (scaled when the lamp changed)
    ''' to NewMaxCd. It reads the loaded photometry globals, so a file must be open first.
    ''' </summary>
    Public Function CalcLER(ByRef OrigLampLumens As Single, ByRef CurLampLumens As Single, ByRef NumberLamps As Short, ByRef Multiplier As Single, ByRef Watts As Single, ByRef BallastFactor As Single, ByRef RtnLumEfficiency As Single, ByRef LumLumens As Single, ByRef NewMaxCd As Double) As Single
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        'assumes file has been opened.

        Dim sngLER As Single
        Dim sngTotalLumens As Single
        Dim sngPercentUp As Single
        Dim sngPercentDown As Single
        Dim sngTotalPercentDown As Single
        Dim dblDirFrac As Double
        Dim sngZonalArray() As Single
        Dim sngTotalZonalFlux As Single
        Dim PhotometricType As String
        Dim sngUpWardZonalFlux As Single
        Dim sngDownWardZonalFlux As Single
        Dim rCandela(,) As Single
        Dim rWithin2482(,) As Boolean
        Dim rLastCp As Short
        Dim rLastFlood As Short
        Dim bolDistribChanged As Boolean
        Dim sngNewLampLumens As Single
        Dim sngFirstMultiplier As Single
        Dim sngNewWatts As Single
        Dim sngOldLampLumens As Single
        Dim sngNewLumenAdj As Single
        Dim intHorLoop As Integer
        Dim intVertLoop As Integer
        Dim dblTempCandela(,) As Double
        Dim sngIESRating As Single

        'set new max candela to existing max candela
        NewMaxCd = gdbLumMaxCd

        ' When the current lamp differs from a nonzero original, the shared candela table and total
        ' lumens are scaled only for this calculation and restored at the end.
        If CurLampLumens <> OrigLampLumens And OrigLampLumens <> 0 Then

            ' Marks that gdbCandela and gsnTotalLumens were altered, so the block at the end of
            ' the method puts them back.
            bolDistribChanged = True

            'scale up data based on replaced lamp/original lamp

            sngNewLampLumens = OrigLampLumens
            sngFirstMultiplier = Multiplier
            sngNewWatts = Watts

            ' Ratio of current to original lamp lumens; for example, 2400 current over 3000
            ' original gives 0.8.
            sngOldLampLumens = CurLampLumens / OrigLampLumens

            ' The multiplier is applied and then divided out again, so the adjustment equals the
            ' lamp ratio (0.8 in the example), whatever the Multiplier is, as long as it is not
            ' zero.
            sngNewLumenAdj = sngFirstMultiplier * sngOldLampLumens / sngFirstMultiplier

            ' Total lumens are replaced only for a positive original. A negative original still
            ' scales the candela table but leaves the total unchanged.
            If OrigLampLumens > 0 Then gsnTotalLumens = CurLampLumens * NumberLamps

            ' Keeps a copy of the unscaled table so it can be restored after the zonal routines
            ' have read the scaled values; index 0 in each dimension is neither copied nor scaled.
            ReDim dblTempCandela(ginNumberofHorAngles, ginNumberofVertAngles)

            For intHorLoop = 1 To ginNumberofHorAngles
                For intVertLoop = 1 To ginNumberofVertAngles
                    dblTempCandela(intHorLoop, intVertLoop) = gdbCandela(intHorLoop, intVertLoop)
                    gdbCandela(intHorLoop, intVertLoop) = gdbCandela(intHorLoop, intVertLoop) * sngNewLumenAdj
                Next
            Next

            ' The peak candela reported to the caller follows the same ratio, so 1000 cd becomes
            ' 800 cd in the 0.8 example; gdbLumMaxCd itself is not changed.
            NewMaxCd = gdbLumMaxCd * sngNewLumenAdj

        End If

        ' Read after any scaling, so the total reflects the current lamps: 2400 lumens times
        ' NumberLamps in the example.
        sngTotalLumens = gsnTotalLumens

        ' Flood photometry and other types use different zonal routines, and the efficiency comes
        ' from different outputs of each.
        If ginPhotoType = CShort(ePhotoType.C_PHOTOFLOOD) Then
            Call gsbCalcZonalLumensFlood(sngUpWardZonalFlux, sngDownWardZonalFlux, sngTotalZonalFlux, rCandela, rWithin2482, rLastCp, rLastFlood)
            ' For flood data the efficiency is total zonal flux divided by total lamp lumens, so
            ' 4000 lumens of flux from 5000 lamp lumens gives 0.8.
            sngLER = sngTotalZonalFlux / sngTotalLumens
            RtnLumEfficiency = sngLER
        Else
            ' A fixed rating of 1 is passed in the position that CalcZonalLumens uses for RCR.
            sngIESRating = 1
            Call gsbCalcZonalLumens2(sngIESRating, sngPercentUp, sngPercentDown, sngTotalPercentDown, dblDirFrac, sngZonalArray, PhotometricType, sngTotalZonalFlux)
            ' For non-flood data the efficiency is the sum of the percent-up and percent-down
            ' outputs.
            sngLER = sngPercentUp + sngPercentDown
            RtnLumEfficiency = sngLER
        End If

        ' LumLumens gets the zonal flux from whichever branch ran, rounded to 0 places.
        LumLumens = gfnRoundOverloadS(sngTotalZonalFlux, 0)

        ' Efficacy is only computed when watts, ballast factor and total lumens are all positive.
        ' For example, an efficiency of 0.8 with 5000 lumens, a ballast factor of 0.9 and 60 W
        ' gives 0.8*5000*0.9/60 = 60.
        If (Watts > 0 And BallastFactor > 0 And sngTotalLumens > 0) Then
            CalcLER = sngLER * sngTotalLumens * BallastFactor / Watts
        End If
        ' When the guard above fails, the function value keeps its default of 0, and rounding
        ' leaves it at 0.
        CalcLER = gfnRoundOverloadS(CalcLER, 0)

        ' Restores the shared state after the result is known, so later calculations see the
        ' photometry as loaded.
        If bolDistribChanged = True Then
            ' The total is reset to original lumens times NumberLamps, not to the value
            ' gsnTotalLumens held on entry.
            gsnTotalLumens = OrigLampLumens * NumberLamps

            For intHorLoop = 1 To ginNumberofHorAngles
                For intVertLoop = 1 To ginNumberofVertAngles
                    gdbCandela(intHorLoop, intVertLoop) = dblTempCandela(intHorLoop, intVertLoop)
                Next
            Next


        End If


    End Function

    ''' <summary>
    ''' Returns the luminaire's total zonal flux, rounded to 0 places, from the loaded photometry;
    ''' it uses the flood routine or the general routine depending on ginPhotoType.
    ''' </summary>
    Public Function CalcLuminaireLumens() As Single
        'assumes photometry already opened
        Dim sngUpWardZonalFlux As Single
        Dim sngDownWardZonalFlux As Single
        Dim sngTotalZonalFlux As Single
        Dim rCandela(,) As Single
        Dim rWithin2482 As Boolean(,)
        Dim rLastCp As Short
        Dim rLastFlood As Short
        Dim rSphereEffic As Single
        Dim rCandelaValue As Single
        Dim rLumMaxCd As Single
        Dim rMaxCdHorAngle As Single
        Dim rMaxCdVertAngle As Double
        Dim rZonalArray() As Single
        Dim rCIETypeRet As String

        If ginPhotoType = CShort(ePhotoType.C_PHOTOFLOOD) Then

            Call gsbCalcZonalLumensFlood(sngUpWardZonalFlux, sngDownWardZonalFlux, sngTotalZonalFlux, rCandela, rWithin2482, rLastCp, rLastFlood)

        Else

            ' Zero is passed in the first position (where CalcLER passes 1), and of all the
            ' outputs only the final total flux is used.
            Call gsbCalcZonalLumens2(rSphereEffic, rCandelaValue, rLumMaxCd, rMaxCdHorAngle, rMaxCdVertAngle, rZonalArray, rCIETypeRet, sngTotalZonalFlux)

        End If

        CalcLuminaireLumens = gfnRoundOverloadS(sngTotalZonalFlux, 0)

    End Function

    ''' <summary>
    ''' Forwards the point, observer, target size, reflectance and candela to gfnCalcTargetLum and
    ''' returns its result unchanged.
    ''' </summary>
    Public Function CalcTargetLum(ByRef PtX As Double, ByRef PtY As Double, ByRef PtZ As Double, ByRef ObsX As Double, ByRef ObsY As Double, ByRef ObsZ As Double, ByRef TargetSize As Single, ByRef TargetReflect As Single, ByRef CandelaValue As Double) As Single

        'provides target luminance value for a point target based on input geometry and candela of that point

        CalcTargetLum = gfnCalcTargetLum(PtX, PtY, PtZ, ObsX, ObsY, ObsZ, TargetSize, TargetReflect, CandelaValue)

    End Function

    ''' <summary>
    ''' Returns small-target visibility as a log-average of the veiling-luminance grid: each cell
    ''' becomes 10^(-0.1*|VL|), the terms are averaged, and the result is -10*log10 of that average.
    ''' </summary>
    Public Function CalcSTV(ByRef VL(,) As Single) As Single
        'VL - Veiling lum array, Array returned from luminance map calc.

        Dim X As Double
        Dim numRows As Short
        Dim numCols As Short
        Dim n As Short
        Dim m As Short
        Dim VLSum As Double
        Dim numCells As Integer

        ' The upper bounds are used as the row and column counts, so cells are read from index 1
        ' and row 0 and column 0 are ignored.
        numRows = CShort(UBound(VL, 1))
        numCols = CShort(UBound(VL, 2))

        numCells = CInt(numRows) * numCols

        ' A grid with an upper bound of 0 in either dimension gives zero cells and returns 0
        ' without dividing.
        If numCells > 0 Then

            For m = 1 To numRows

                For n = 1 To numCols
                    ' The absolute value is used, so negative visibility levels count the same as
                    ' positive ones of equal size.
                    VLSum = VLSum + 10 ^ (-0.1 * Math.Abs(VL(m, n)))
                Next

            Next

            ' For a uniform grid of 3s, each term is 10^-0.3 ≈ 0.501, the average is 0.501 and the
            ' result is -10*log10(0.501) = 3; a uniform grid returns its own magnitude.
            X = VLSum / numCells

            ' The logarithm is only taken for a nonzero average; otherwise the function returns
            ' its default of 0.
            If X <> 0 Then CalcSTV = CSng(-10 * (Math.Log(X) / Math.Log(10)))

        Else
            CalcSTV = 0
        End If


    End Function

    ''' <summary>
    ''' Returns a visibility level: the luminance difference between target and background divided
    ''' by a threshold contrast. The threshold is built from adaptation luminance, target angular
    ''' size, fixation time and observer age. A negative result means the target is darker than its
    ''' background.
    ''' </summary>
    Public Function CalcVL(ByRef TargetSize As Single, ByRef DistToTarget As Double, ByRef BGLum1 As Single, ByRef BGLum2 As Single, ByRef VLum As Single, ByRef TargetLum As Single, ByRef ObsAge As Single, ByRef FixTime As Single) As Single

        'BG Lum may be the average lum of both sides of target

        Dim AvgBGLum As Double

        Dim Le As Double 'equivalent veiling luminance Kim & Boyce 2007
        Dim I As Double 'variable sv DeBoer meth.
        Dim Ithr As Double 'threshold sv DeBoer meth.
        Dim Lt_Le As Double
        Dim Sv As Double 'variable, same for all three methods
        Dim Lts As Double
        Dim Lds As Double
        Dim Lrs As Double
        Dim Ltr As Double
        Dim sL As Double 'BB-CIE meth.
        Dim CCT As Double 'contrast change threshold
        Dim CCTFix As Double
        Dim CCTAge As Double
        Dim CCTFinal As Double
        Dim Sd As Double
        Dim sI As Double
        Dim fcct As Double
        Dim fcctExp As Double
        Dim Fcp As Double
        Dim AgeMult As Double

        ' Background luminance is the mean of the two sides; for example, 1.0 and 0.6 give 0.8.
        AvgBGLum = (BGLum1 + BGLum2) / 2

        ' Adaptation luminance is the background plus the veiling luminance; every later band
        ' choice uses this sum.
        Le = AvgBGLum + VLum

        ' Zero adaptation luminance returns 0 before the logarithm, which would otherwise be
        ' undefined.
        If Le = 0 Then
            CalcVL = 0
            Exit Function
        End If

        ' Base-10 logarithm of the adaptation luminance, computed from natural logs.
        Lt_Le = Math.Log(Le) / Math.Log(10) 'log of veiling lum. for BB-CIE equ & fcct

        ' A zero distance would divide by zero in the angular size, so it returns 0 instead.
        If DistToTarget = 0 Then
            CalcVL = 0
            Exit Function
        End If

        ' Angular size of the target in minutes of arc. For example, 0.18 at a distance of 83
        ' gives atan(0.00217) = 0.124 degrees, which is about 7.46 minutes.
        Sv = Math.Atan(TargetSize / DistToTarget) * 180 / 3.14159 * 60 'minutes of arc


        Select Case Le
            Case Is >= 0.6
                Sd = 4.2841 * (Le ^ 0.1556)
                sI = Math.Log(Sd) / Math.Log(10) + 0.1684 * Le ^ 0.5867
                I = sI * sI
                Sd = 0.05946 * Le ^ 0.466
                Ithr = Sd * Sd
            Case Is <= 0.00418
                I = 10 ^ (0.346 * Lt_Le + 0.056)
                Ithr = 10 ^ ((0.0454 * (Lt_Le * Lt_Le)) + (1.055 * Lt_Le) - 1.782)
            Case Else
                I = 10 ^ (2 * ((0.0866 * (Lt_Le * Lt_Le)) + (0.3372 * Lt_Le) - 0.072))
                Ithr = 10 ^ (2 * (0.319 * Lt_Le - 1.256))
        End Select

        '   CCT calculations

        Lts = Math.Log(Sv) / Math.Log(10) + 0.523 'log d value
        ' Shifts the log luminance by 6 before it enters the rational fit for Ltr.
        Lds = Lt_Le + 6 'log Le
        Lrs = 0.36 - ((0.0972 * (Lts * Lts)) / ((Lts * Lts) - (2.513 * Lts) + 2.789))
        Ltr = 0.355 - (0.1217 * ((Lds * Lds) / ((Lds * Lds) - (10.4 * Lds) + 52.28)))
        ' sL combines the two fitted terms as a root-sum-square scaled by 1/2.1; it is reused in
        ' the contrast-polarity factor and the fixation-time factor.
        sL = (Math.Sqrt((Lrs * Lrs) + (Ltr * Ltr))) / 2.1
        ' The threshold term adds sqrt(I)/Sv to sqrt(Ithr), so larger targets (larger Sv) lower
        ' the threshold.
        Sd = (Math.Sqrt(I) / Sv) + (Math.Sqrt(Ithr))
        ' The base threshold contrast is 2.6 times the square of that sum.
        CCT = 2.6 * (Sd * Sd) 'SdsqrCCT

        ' Chooses the contrast-polarity factor by log luminance: at -1 or above (Le of 0.1 or
        ' more) the exponent coefficient is 0.125, at -2.4 or below the factor is fixed at 0.5,
        ' and in between the coefficient is 0.075.
        If Lt_Le >= -1 Then
            Sd = Lt_Le + 1
            fcct = 10 ^ -(10 ^ -((0.125 * (Sd * Sd)) + 0.0245))
            fcctExp = -0.6 * Le ^ -0.1488
            Fcp = 1 - (fcct * Sv ^ fcctExp) / (2.4 * CCT * (sL + 2) / 2)
        ElseIf Lt_Le <= -2.4 Then
            Fcp = 0.5
        Else
            Sd = Lt_Le + 1
            fcct = 10 ^ -(10 ^ -((0.075 * (Sd * Sd)) + 0.0245))
            fcctExp = -0.6 * Le ^ -0.1488
            Fcp = 1 - (fcct * Sv ^ fcctExp) / (2.4 * CCT * (sL + 2) / 2)
        End If

        ' Scales the threshold by (sL + FixTime)/FixTime, so shorter fixation times raise it;
        ' FixTime must be nonzero.
        CCTFix = CCT * ((sL + FixTime) / FixTime)

        'multiplier for lower than young adult values
        If ObsAge <= 64 Then
            ' The age multiplier is a parabola centred at 19 up to age 64 and a steeper one
            ' centred at 56.5 above that. Age 19 gives 0.99, age 64 gives 45²/2160+0.99 ≈ 1.93,
            ' and age 65 gives 8.5²/116.3+1.43 ≈ 2.05.
            Sd = ObsAge - 19
            AgeMult = (Sd * Sd) / 2160 + 0.99
        Else
            Sd = ObsAge - 56.5
            AgeMult = (Sd * Sd) / 116.3 + 1.43
        End If

        ' The age-adjusted threshold applies to both contrast polarities.
        CCTAge = CCTFix * AgeMult

        ' The polarity factor is applied only when the target is darker than its background.
        If TargetLum < AvgBGLum Then
            CCTFinal = CCTAge * Fcp
        Else
            CCTFinal = CCTAge
        End If


        ' A zero final threshold returns 0 instead of dividing by it.
        If CCTFinal <> 0 Then
            CalcVL = CSng((TargetLum - AvgBGLum) / CCTFinal)
        Else
            CalcVL = 0
        End If
    End Function

    ''' <summary>
    ''' Forwards an existing RCR and all outputs ByRef to gsbCalcZonalLumens2, so the caller
    ''' receives the zonal breakdown, the CIE type and the total lumens it writes.
    ''' </summary>
    Public Sub CalcZonalLumens(ByRef RCR As Single, ByRef PercentUp As Single, ByRef PercentDown As Single, ByRef TotalPercentDown As Single, ByRef DirectRatio As Double, ByRef LumensZone As Single(), ByRef CIEType As String, ByRef TotalLumens As Single)

        'accepts an existing RCR and performs the zonal lumen calculations,
        'must have photometry file open

        'use new zone definitions

        Call gsbCalcZonalLumens2(RCR, PercentUp, PercentDown, TotalPercentDown, DirectRatio, LumensZone, CIEType, TotalLumens)
    End Sub

    ''' <summary>
    ''' Passes the total percent-down value to gsbCalcSpcCriteria and returns the X, Y and diameter
    ''' outputs it writes into the ByRef arguments.
    ''' </summary>
    Public Sub CalcSpcCriteria(ByRef TotalPercentDown As Single, ByRef SpcCriteriaX As Single, ByRef SpcCriteriaY As Single, ByRef SpcCriteriaDia As Single)
        Call gsbCalcSpcCriteria(TotalPercentDown, SpcCriteriaX, SpcCriteriaY, SpcCriteriaDia)
    End Sub

    ''' <summary>
    ''' Returns the result of gfnCalcOffsetLine. The offset line arrays are written through the
    ''' ByRef Rtn arguments, so the caller supplies arrays that the routine can fill.
    ''' </summary>
    Public Function CalcOffsetLine(ByRef LineX() As Double, ByRef LineY() As Double, ByRef LineZ() As Double, ByRef LineX2() As Double, ByRef LineY2() As Double, ByRef LineZ2() As Double, ByRef NoOffset As Short, ByRef Offset As Single, ByRef OffsetDirection As Short, ByRef RtnLineX(,) As Double, ByRef RtnLineY(,) As Double, ByRef RtnLineZ(,) As Double, ByRef RtnLineX2(,) As Double, ByRef RtnLineY2(,) As Double, ByRef RtnLineZ2(,) As Double) As Boolean

        'returns the coordinates to an offset line along an existing line
        'given the orientation and number of offsets
        'this line must have already been processed as an array and only the first point of the array is analyzed
        'by this function

        CalcOffsetLine = gfnCalcOffsetLine(LineX, LineY, LineZ, LineX2, LineY2, LineZ2, NoOffset, Offset, OffsetDirection, RtnLineX, RtnLineY, RtnLineZ, RtnLineX2, RtnLineY2, RtnLineZ2)

    End Function

    ''' <summary>
    ''' Returns the integer result of gfnCalcPtsOnLineArray, and receives the point coordinates,
    ''' orientations and tilts through the ByRef arrays.
    ''' </summary>
    Public Function CalcPtsOnLineArray(ByRef LineX(,) As Double, ByRef LineY(,) As Double, ByRef LineZ(,) As Double, ByRef LineX2(,) As Double, ByRef LineY2(,) As Double, ByRef LineZ2(,) As Double, ByRef LineIndex As Integer, ByRef OrientType As Short, ByRef OrientVal1 As Single, ByRef OrientVal2 As Single, ByRef OrientVal3 As Single, ByRef HtType As Short, ByRef HtValue As Single, ByRef ArrayType As Short, ByRef ArrayValue As Single, ByRef FirstPtOffset As Double, ByRef PtX() As Double, ByRef PtY() As Double, ByRef PtZ() As Double, ByRef PtOrient() As Single, ByRef PtTilt() As Single) As Integer

        'returns the X,Y,Z coordinates to a calc points
        'based on line(s) location and array type

        CalcPtsOnLineArray = gfnCalcPtsOnLineArray(LineX, LineY, LineZ, LineX2, LineY2, LineZ2, LineIndex, OrientType, OrientVal1, OrientVal2, OrientVal3, HtType, HtValue, ArrayType, ArrayValue, FirstPtOffset, PtX, PtY, PtZ, PtOrient, PtTilt)

    End Function

    ''' <summary>
    ''' Forwards the lamp, ballast and wattage data to gsbCalcLCSZones; the zone values FL through
    ''' UH come back through the ByRef arguments.
    ''' </summary>
    Public Sub CalcLCSZones(ByRef OrigLampLumens As Single, ByRef CurLampLumens As Single, ByRef NumberLamps As Short, ByRef Multiplier As Single, ByRef Watts As Single, ByRef BallastFactor As Single, ByRef FL As Single, ByRef FM As Single, ByRef FH As Single, ByRef FVH As Single, ByRef BL As Single, ByRef BM As Single, ByRef BH As Single, ByRef BVH As Single, ByRef UL As Single, ByRef UH As Single)

        'this function accepts an existing Zonal Class performs the LCS calculations
        'on the selected area

        'if either original lamp lumens or number of lamps is zero, then
        'no curve scaling is done.

        'assumes file has been opened.

        Call gsbCalcLCSZones(OrigLampLumens, CurLampLumens, NumberLamps, Multiplier, Watts, BallastFactor, FL, FM, FH, FVH, BL, BM, BH, BVH, UL, UH)

    End Sub

    ''' <summary>
    ''' Builds the two remaining corners of a box from base point 1, baseline point 2 and width
    ''' point 3. Corners actX3/actY3 and actX4/actY4 are offset from points 2 and 1 by point 3's
    ''' distance across the baseline, at height z3. Direction starts at 1 and becomes 0 when that
    ''' offset points to the other side of the baseline; any value the caller passes in is
    ''' overwritten.
    ''' </summary>
    Public Sub SkewedBoxCoords(ByRef X1 As Double, ByRef Y1 As Double, ByRef Z1 As Double, ByRef X2 As Double, ByRef Y2 As Double, ByRef z2 As Double, ByRef x3 As Double, ByRef Y3 As Double, ByRef z3 As Double, ByRef actX3 As Double, ByRef actY3 As Double, ByRef actZ3 As Double, ByRef actX4 As Double, ByRef actY4 As Double, ByRef actZ4 As Double, ByRef BaselineOrient As Single, Optional ByRef Direction As Short = 0)
        '2nd pt, base or baseline, third point (pt3) is width dimension, z2 and z3 are based
        'validation
        'orientation cannot equal x1, y1 - lum base point
        'orientation cannot be same as base point (baseline)
        'width dimension point cannot be beyond a distance greater than base point,baseline
        'z2, the second point is usually the top of the lum rect. but in the case of a flattened ellipse
        'could be current ellipse


        'if direction het is one then the box is pointing toward z2 away from x1 in 2D
        'if zero the box is pointing toward x1

        Direction = 1

        Dim tempX As Double
        Dim tempY As Double
        Dim rhypotenuse As Double
        Dim sngOrientInit2 As Single
        Dim sngTiltInit As Single
        Dim sngPercTilt As Single
        Dim rhyp As Single

        ' Baselines at 0, 180, 90 and 270 use plain coordinate differences; any other angle uses
        ' the trigonometric projection below.
        Select Case BaselineOrient
            Case 0, 180

                ' For a 0 or 180 baseline the width is the Y difference from point 2, and both new
                ' corners share Y2 plus that difference.
                tempY = Y3 - Y2
                actX3 = X2
                actY3 = Y2 + tempY
                actZ3 = z3
                actX4 = X1
                actY4 = Y2 + tempY
                actZ4 = z3
                ' The sign that means "toward the far side" flips between 0 and 180: a negative
                ' offset clears Direction at 0, a positive one clears it at 180.
                If BaselineOrient = 0 Then
                    If tempY < 0 Then Direction = 0
                Else
                    If tempY > 0 Then Direction = 0
                End If
            Case 90, 270

                ' For a 90 or 270 baseline the width is the X difference, and the sign rule is
                ' reversed: a positive offset clears Direction at 90, a negative one at 270.
                tempX = x3 - X2
                actX3 = X2 + tempX
                actY3 = Y2
                actZ3 = z3
                actX4 = X2 + tempX
                actY4 = Y1
                actZ4 = z3
                If BaselineOrient = 90 Then
                    If tempX > 0 Then Direction = 0
                Else
                    If tempX < 0 Then Direction = 0
                End If

            Case Else

                'calc projection down from the stand pt
                Call CalcOrientTilt(X1, Y1, Z1, x3, Y3, Z1, sngOrientInit2, sngTiltInit, sngPercTilt, rhyp, False)

                'calc orientation of baseline to point of ref
                rhypotenuse = rhyp * Math.Sin((sngOrientInit2 - BaselineOrient) * agiRadians)
                ' rhypotenuse is point 3's signed distance across the baseline, taken from its
                ' horizontal distance and bearing from point 1 as returned by CalcOrientTilt. Both
                ' corners shift by it along (-sin, cos) of the baseline angle. For example, a
                ' baseline at 45 and point 3 at bearing 135, 10 away, give rhypotenuse 10 and a
                ' shift of about (-7.07, 7.07).
                actX3 = X2 - (Math.Sin(BaselineOrient * agiRadians) * rhypotenuse)
                actY3 = Y2 + (Math.Cos(BaselineOrient * agiRadians) * rhypotenuse)
                actZ3 = z3
                actX4 = X1 - (Math.Sin(BaselineOrient * agiRadians) * rhypotenuse)
                actY4 = Y1 + (Math.Cos(BaselineOrient * agiRadians) * rhypotenuse)
                actZ4 = z3

                ' The sign of the signed distance sets Direction; a zero distance gives 0.
                If rhypotenuse > 0 Then
                    Direction = 1
                Else
                    Direction = 0
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Reflects a luminaire position, orientation and aim point in one or two mirror lines in plan.
    ''' Results go into slots 1 to 3 of the returned arrays, and NoMirVal ends as the count filled:
    ''' 0 with no mirrors, 1 with one, 3 with two.
    ''' </summary>
    Public Sub ParaMirror(ByRef NoParaMirrors As Short, ByRef ParaMirrorX1 As Double(), ByRef ParaMirrorY1 As Double(), ByRef ParaMirrorX2 As Double(), ByRef ParaMirrorY2 As Double(), ByRef LumX1 As Double, ByRef LumY1 As Double, ByRef LumOrient As Single, ByRef AimX1 As Double, ByRef AimY1 As Double, ByRef NoMirVal As Short, ByRef MirLumX1() As Double, ByRef MirLumY1() As Double, ByRef MirOrient() As Single, ByRef MirAimX1() As Double, ByRef MirAimY1() As Double)

        'NoParaMirrors is the number of parallel mirrors, 1 or 2

        Dim LoopCount As Short
        Dim X1 As Double
        Dim Y1 As Double
        Dim x2 As Double
        Dim Y2 As Double
        Dim Orient As Single
        Dim NewLumX As Double
        Dim NewLumY As Double
        Dim TempAimX As Double
        Dim TempAimY As Double
        Dim NewOrient As Single
        Dim Ma As Double
        Dim Mb As Double
        Dim NewMaX As Double
        Dim NewMaY As Double
        Dim deltaX As Double
        Dim deltaY As Double

        ' Arrays are reallocated with bounds 0 to 3; slot 0 is never written, and any earlier
        ' contents are discarded.
        ReDim MirLumX1(3) 'one for original and 2nd parallel too
        ReDim MirLumY1(3) 'one for original and 2nd parallel too
        ReDim MirAimX1(3) 'one for original and 2nd parallel too
        ReDim MirAimY1(3) 'one for original and 2nd parallel too
        ReDim MirOrient(3)

        ' With NoParaMirrors at 0 or below the loop does not run, and the caller gets empty arrays
        ' with a count of 0.
        NoMirVal = 0

        ' The mirror arrays are read from index 1, so they must hold at least NoParaMirrors
        ' entries above index 0.
        For LoopCount = 1 To NoParaMirrors

            X1 = ParaMirrorX1(LoopCount)
            Y1 = ParaMirrorY1(LoopCount)
            x2 = ParaMirrorX2(LoopCount)
            Y2 = ParaMirrorY2(LoopCount)

            'determine MIRROR ORIENTATION
            If X1 = x2 Then
                ' Vertical mirrors are set to 90 directly, which avoids dividing by zero in the
                ' slope.
                Orient = 90
            ElseIf Y1 = Y2 Then
                Orient = 0
            Else
                Orient = CSng(Math.Atan((Y2 - Y1) / (x2 - X1)) * agiDegrees)
            End If

            ' Folds the line angle into 0 to 180 so that a line and its reverse give the same
            ' orientation.
            If Orient < 0 Then Orient = Orient + 180

            ' Encodes the mirror as 360 plus twice its angle, because a reflected direction is
            ' twice the mirror angle minus the original. Horizontal becomes 360 and vertical 540;
            ' for a 45-degree mirror (450) and orientation 30, 450-30 = 420, which wraps to 60.
            Orient = 360 + Orient * 2

            Select Case LoopCount
                Case 1
                    NoMirVal = 1

                    NewLumX = LumX1
                    NewLumY = LumY1
                    TempAimX = AimX1
                    TempAimY = AimY1

                    NewOrient = LumOrient
                    NewOrient = Orient - NewOrient
                    If NewOrient >= 360 Then NewOrient = NewOrient - 360
                    MirOrient(NoMirVal) = NewOrient

                    ' Horizontal and vertical mirrors reflect by flipping one coordinate about the
                    ' mirror line, with no slope arithmetic.
                    If Orient = 360 Then
                        MirLumX1(NoMirVal) = NewLumX
                        MirAimX1(NoMirVal) = TempAimX
                        MirLumY1(NoMirVal) = Y1 - (NewLumY - Y1)
                        MirAimY1(NoMirVal) = Y1 - (TempAimY - Y1)
                    ElseIf Orient = 540 Then
                        MirLumX1(NoMirVal) = X1 - (NewLumX - X1)
                        MirAimX1(NoMirVal) = X1 - (TempAimX - X1)
                        MirLumY1(NoMirVal) = NewLumY
                        MirAimY1(NoMirVal) = TempAimY
                    Else

                        'Perform Mirror reflection
                        Ma = (Y2 - Y1) / (x2 - X1)
                        ' Ma is the mirror slope and Mb the perpendicular slope. The two lines
                        ' intersect at the foot of the perpendicular from the point, and the image
                        ' lies the same distance beyond that foot.
                        Mb = -1 / Ma

                        ' For example, a mirror through (0,0) and (1,1) with a point at (2,0)
                        ' gives a foot of (1,1) and deltas of (-1,1), so the image is (0,2).
                        NewMaX = (-Mb * NewLumX + Ma * X1 - Y1 + NewLumY) / (Ma - Mb)
                        NewMaY = Ma * NewMaX - Ma * X1 + Y1

                        deltaX = NewMaX - NewLumX
                        deltaY = NewMaY - NewLumY   'find the deltas

                        MirLumX1(NoMirVal) = NewMaX + deltaX
                        MirLumY1(NoMirVal) = NewMaY + deltaY


                        'Perform Mirror reflection on target
                        NewMaX = (-Mb * TempAimX + Ma * X1 - Y1 + TempAimY) / (Ma - Mb)
                        NewMaY = Ma * NewMaX - Ma * X1 + Y1

                        deltaX = NewMaX - TempAimX
                        deltaY = NewMaY - TempAimY   'find the deltas

                        MirAimX1(NoMirVal) = NewMaX + deltaX
                        MirAimY1(NoMirVal) = NewMaY + deltaY
                    End If

                    'round values to system resolutions
                    MirLumX1(NoMirVal) = gfnRoundSysResOverloadD(MirLumX1(NoMirVal))
                    ' Image coordinates and orientations are snapped with the system-resolution
                    ' rounding helpers before they are stored or reused.
                    MirLumY1(NoMirVal) = gfnRoundSysResOverloadD(MirLumY1(NoMirVal))
                    MirAimX1(NoMirVal) = gfnRoundSysResOverloadD(MirAimX1(NoMirVal))
                    MirAimY1(NoMirVal) = gfnRoundSysResOverloadD(MirAimY1(NoMirVal))
                    MirOrient(NoMirVal) = gfnRoundSysResOverloadS(MirOrient(NoMirVal))

                ' The second mirror fills slot 2 with the original reflected once, then slot 3
                ' with the slot-1 image reflected again; this only works because slot 1 was filled
                ' on the previous pass.
                Case 2
                    NoMirVal = 2

                    NewLumX = LumX1
                    NewLumY = LumY1
                    TempAimX = AimX1
                    TempAimY = AimY1

                    NewOrient = LumOrient
                    NewOrient = Orient - NewOrient
                    If NewOrient >= 360 Then NewOrient = NewOrient - 360
                    MirOrient(NoMirVal) = NewOrient

                    If Orient = 360 Then
                        MirLumX1(NoMirVal) = NewLumX
                        MirAimX1(NoMirVal) = TempAimX
                        MirLumY1(NoMirVal) = Y1 - (NewLumY - Y1)
                        MirAimY1(NoMirVal) = Y1 - (TempAimY - Y1)
                    ElseIf Orient = 540 Then
                        MirLumX1(NoMirVal) = X1 - (NewLumX - X1)
                        MirAimX1(NoMirVal) = X1 - (TempAimX - X1)
                        MirLumY1(NoMirVal) = NewLumY
                        MirAimY1(NoMirVal) = TempAimY
                    Else
                        'Perform Mirror reflection
                        Ma = (Y2 - Y1) / (x2 - X1)
                        Mb = -1 / Ma

                        NewMaX = (-Mb * NewLumX + Ma * X1 - Y1 + NewLumY) / (Ma - Mb)
                        NewMaY = Ma * NewMaX - Ma * X1 + Y1

                        deltaX = NewMaX - NewLumX
                        deltaY = NewMaY - NewLumY   'find the deltas

                        MirLumX1(NoMirVal) = NewMaX + deltaX
                        MirLumY1(NoMirVal) = NewMaY + deltaY

                        'Perform Mirror reflection on target
                        NewMaX = (-Mb * TempAimX + Ma * X1 - Y1 + TempAimY) / (Ma - Mb)
                        NewMaY = Ma * NewMaX - Ma * X1 + Y1

                        deltaX = NewMaX - TempAimX
                        deltaY = NewMaY - TempAimY   'find the deltas

                        MirAimX1(NoMirVal) = NewMaX + deltaX
                        MirAimY1(NoMirVal) = NewMaY + deltaY
                    End If

                    'round values to system resolutions
                    MirLumX1(NoMirVal) = gfnRoundSysResOverloadD(MirLumX1(NoMirVal))
                    MirLumY1(NoMirVal) = gfnRoundSysResOverloadD(MirLumY1(NoMirVal))
                    MirAimX1(NoMirVal) = gfnRoundSysResOverloadD(MirAimX1(NoMirVal))
                    MirAimY1(NoMirVal) = gfnRoundSysResOverloadD(MirAimY1(NoMirVal))
                    MirOrient(NoMirVal) = gfnRoundSysResOverloadS(MirOrient(NoMirVal))

                    'perform relection on the first point again
                    'always the even value first then the odd value

                    NoMirVal = 3

                    ' The rounded first-mirror image, aim point and orientation are the input to
                    ' the second reflection.
                    NewLumX = MirLumX1(1)
                    NewLumY = MirLumY1(1)
                    TempAimX = MirAimX1(1)
                    TempAimY = MirAimY1(1)

                    ' The second mirror's encoded angle is applied to the slot-1 orientation, with
                    ' the same single wrap past 360.
                    NewOrient = MirOrient(1)
                    NewOrient = Orient - NewOrient
                    If NewOrient >= 360 Then NewOrient = NewOrient - 360
                    MirOrient(NoMirVal) = NewOrient

                    If Orient = 360 Then
                        MirLumX1(NoMirVal) = NewLumX
                        MirAimX1(NoMirVal) = TempAimX
                        MirLumY1(NoMirVal) = Y1 - (NewLumY - Y1)
                        MirAimY1(NoMirVal) = Y1 - (TempAimY - Y1)
                    ElseIf Orient = 540 Then
                        MirLumX1(NoMirVal) = X1 - (NewLumX - X1)
                        MirAimX1(NoMirVal) = X1 - (TempAimX - X1)
                        MirLumY1(NoMirVal) = NewLumY
                        MirAimY1(NoMirVal) = TempAimY
                    Else

                        'Perform Mirror reflection
                        Ma = (Y2 - Y1) / (x2 - X1)
                        Mb = -1 / Ma

                        NewMaX = (-Mb * NewLumX + Ma * X1 - Y1 + NewLumY) / (Ma - Mb)
                        NewMaY = Ma * NewMaX - Ma * X1 + Y1

                        deltaX = NewMaX - NewLumX
                        deltaY = NewMaY - NewLumY   'find the deltas

                        MirLumX1(NoMirVal) = NewMaX + deltaX
                        MirLumY1(NoMirVal) = NewMaY + deltaY

                        'Perform Mirror reflection on target
                        NewMaX = (-Mb * TempAimX + Ma * X1 - Y1 + TempAimY) / (Ma - Mb)
                        NewMaY = Ma * NewMaX - Ma * X1 + Y1

                        deltaX = NewMaX - TempAimX
                        deltaY = NewMaY - TempAimY   'find the deltas

                        MirAimX1(NoMirVal) = NewMaX + deltaX
                        MirAimY1(NoMirVal) = NewMaY + deltaY
                    End If


                    'round values to system resolutions
                    MirLumX1(NoMirVal) = gfnRoundSysResOverloadD(MirLumX1(NoMirVal))
                    MirLumY1(NoMirVal) = gfnRoundSysResOverloadD(MirLumY1(NoMirVal))
                    MirAimX1(NoMirVal) = gfnRoundSysResOverloadD(MirAimX1(NoMirVal))
                    MirAimY1(NoMirVal) = gfnRoundSysResOverloadD(MirAimY1(NoMirVal))
                    MirOrient(NoMirVal) = gfnRoundSysResOverloadS(MirOrient(NoMirVal))

            End Select

        Next
    End Sub

    ''' <summary>
    ''' Reflects one luminaire position, orientation and aim point in a single mirror line, using
    ''' the same encoding and foot-of-perpendicular method as ParaMirror. The results are not passed
    ''' through the system-resolution rounding.
    ''' </summary>
    Public Sub MirrorValues(ByRef MirX1 As Double, ByRef MirY1 As Double, ByRef MirX2 As Double, ByRef MirY2 As Double, ByRef LumX1 As Double, ByRef LumY1 As Double, ByRef LumOrient As Single, ByRef AimX1 As Double, ByRef AimY1 As Double, ByRef MirLumX1 As Double, ByRef MirLumY1 As Double, ByRef MirOrient As Single, ByRef MirAimX1 As Double, ByRef MirAimY1 As Double)

        'just return the values

        Dim Orient As Single
        Dim NewLumX As Double
        Dim NewLumY As Double
        Dim TempAimX As Double
        Dim TempAimY As Double
        Dim NewOrient As Single
        Dim Ma As Double
        Dim Mb As Double
        Dim NewMaX As Double
        Dim NewMaY As Double
        Dim deltaX As Double
        Dim deltaY As Double

        'determine MIRROR ORIENTATION

        If MirX1 = MirX2 Then
            ' Vertical mirrors get angle 90 so that the slope division below is skipped.
            Orient = 90
        ElseIf MirY1 = MirY2 Then
            Orient = 0
        Else
            Orient = CSng(Math.Atan((MirY2 - MirY1) / (MirX2 - MirX1)) * agiDegrees)
        End If

        If Orient < 0 Then Orient = Orient + 180

        ' Horizontal mirrors encode as 360 and vertical ones as 540, which select the direct flips
        ' below.
        Orient = 360 + Orient * 2


        NewLumX = LumX1
        NewLumY = LumY1
        TempAimX = AimX1
        TempAimY = AimY1

        NewOrient = LumOrient
        NewOrient = Orient - NewOrient
        If NewOrient >= 360 Then NewOrient = NewOrient - 360
        MirOrient = NewOrient

        ' A horizontal mirror keeps X and mirrors Y about MirY1; a luminaire 2 above the line
        ' lands 2 below it.
        If Orient = 360 Then

            MirLumX1 = NewLumX
            MirAimX1 = TempAimX
            MirLumY1 = MirY1 - (NewLumY - MirY1)
            MirAimY1 = MirY1 - (TempAimY - MirY1)

        ElseIf Orient = 540 Then

            MirLumX1 = MirX1 - (NewLumX - MirX1)
            MirAimX1 = MirX1 - (TempAimX - MirX1)
            MirLumY1 = NewLumY
            MirAimY1 = TempAimY

        Else

            'Perform Mirror reflection
            Ma = (MirY2 - MirY1) / (MirX2 - MirX1)
            ' Perpendicular slope used to find the foot of the perpendicular; the axis-aligned
            ' cases above handle the zero and undefined slopes.
            Mb = -1 / Ma

            NewMaX = (-Mb * NewLumX + Ma * MirX1 - MirY1 + NewLumY) / (Ma - Mb)
            NewMaY = Ma * NewMaX - Ma * MirX1 + MirY1

            deltaX = NewMaX - NewLumX
            deltaY = NewMaY - NewLumY   'find the deltas

            ' Image equals foot plus the foot-minus-point delta, which places it as far beyond the
            ' mirror as the source is in front of it.
            MirLumX1 = NewMaX + deltaX
            MirLumY1 = NewMaY + deltaY


            'Perform Mirror reflection on target
            NewMaX = (-Mb * TempAimX + Ma * MirX1 - MirY1 + TempAimY) / (Ma - Mb)
            NewMaY = Ma * NewMaX - Ma * MirX1 + MirY1

            deltaX = NewMaX - TempAimX
            deltaY = NewMaY - TempAimY   'find the deltas

            MirAimX1 = NewMaX + deltaX
            MirAimY1 = NewMaY + deltaY

        End If

    End Sub

    ''' <summary>
    ''' Converts signed width, length and height into a luminous-shape code and an origin-centred
    ''' box: X spans the length, Y the width and Z the height. A negative width marks a diameter and
    ''' a negative height a round cross-section. Branches are tested in order and the first match
    ''' wins.
    ''' </summary>
    Public Sub LuminousBox(ByRef ActLumWidth As Single, ByRef ActLumLength As Single, ByRef ActLumHeight As Single, ByRef LumBoxX1 As Single, ByRef LumBoxY1 As Single, ByRef LumBoxZ1 As Single, ByRef LumBoxX2 As Single, ByRef LumBoxY2 As Single, ByRef LumBoxZ2 As Single, ByRef LDType As Short)

        'takes the actual dimensions and returns a Luminous box that always is a square or circle at the base with the correct height
        'LD Types
        '0 - don't draw
        '1 - point source
        '2 - rectangle source - base
        '3 - rectangle source - z dim.
        '4 - disc - base
        '5 - Cylinder, circle base  - height
        '6 - Sphere
        '7 - cone
        '8 - Rectangle source - width dim.
        '9 - rectangle source - length dim.

        Dim bwidth As Single
        Dim blength As Single
        Dim bheight As Single

        bwidth = ActLumWidth
        blength = ActLumLength
        bheight = ActLumHeight

        ' Branches that match but assign no type (the ellipsoid branch and the four mixed-sign
        ' branches after it) leave LDType at 0.
        LDType = 0

        ' All-zero dimensions give a point source drawn as a 0.2 cube around the origin.
        If bwidth = 0 And blength = 0 And bheight = 0 Then
            'point source

            LDType = 1

            LumBoxX1 = -0.1
            LumBoxY1 = -0.1
            LumBoxZ1 = -0.1

            LumBoxX2 = 0.1
            LumBoxY2 = 0.1
            LumBoxZ2 = 0.1

        ElseIf bwidth > 0 And blength > 0 Then

            'base exists (length only ignore length)

            If bheight > 0 Then

                'Actual box object luminous box --- width and length assumed

                LDType = 3

            Else

                ' Positive width and length make a rectangle: type 3 with a positive height,
                ' otherwise type 2. A negative height still produces a type 2 base, and it is kept
                ' as the Z extent.
                LDType = 2

            End If

            LumBoxX1 = -blength / 2
            LumBoxY1 = -bwidth / 2
            LumBoxZ1 = -bheight / 2

            LumBoxX2 = blength / 2
            LumBoxY2 = bwidth / 2
            LumBoxZ2 = bheight / 2

        ElseIf bwidth > 0 And blength = 0 And bheight > 0 Then
            'Cylinder
            'circle base (length is zero, ignore length)
            LDType = 9

            ' Positive width, zero length and positive height give type 9 with a zero X extent.
            LumBoxX1 = -blength / 2
            LumBoxY1 = -bwidth / 2
            LumBoxZ1 = -bheight / 2

            LumBoxX2 = blength / 2
            LumBoxY2 = bwidth / 2
            LumBoxZ2 = bheight / 2

        ElseIf bwidth < 0 And (blength = 0 Or blength = bwidth) And bheight = 0 Then
            'Disc
            LDType = 4

            ' Disc: a width of -2 with zero length and height gives type 4 and a flat 2-by-2
            ' square at Z = 0.
            bwidth = Math.Abs(bwidth)

            LumBoxX1 = -bwidth / 2
            LumBoxY1 = -bwidth / 2
            LumBoxZ1 = 0

            LumBoxX2 = bwidth / 2
            LumBoxY2 = bwidth / 2
            LumBoxZ2 = 0

        ElseIf bwidth < 0 And (blength = 0 Or blength = bwidth) And bheight < 0 And Not (blength = 0 And bheight = bwidth) Then
            'Sphere
            LDType = 6 'Sphere with diameter

            ' Sphere: a width of -2, a length of 0 or -2, and a negative height other than the
            ' cone pattern give type 6 and a cube of ±1. The exclusion lets width -2, length 0 and
            ' height -2 reach the cone branch.
            bwidth = Math.Abs(bwidth)

            LumBoxX1 = -bwidth / 2
            LumBoxY1 = -bwidth / 2
            LumBoxZ1 = -bwidth / 2

            LumBoxX2 = bwidth / 2
            LumBoxY2 = bwidth / 2
            LumBoxZ2 = bwidth / 2

        ElseIf bwidth < 0 And (blength = 0 Or blength = bwidth) And bheight > 0 Then
            'Cylinder
            LDType = 5 'Cylinder with diameter and height

            ' Cylinder: a width of -2 with a height of 3 gives type 5, a base of ±1 and Z of ±1.5.
            bwidth = Math.Abs(bwidth)

            LumBoxX1 = -bwidth / 2
            LumBoxY1 = -bwidth / 2
            LumBoxZ1 = -bheight / 2

            LumBoxX2 = bwidth / 2
            LumBoxY2 = bwidth / 2
            LumBoxZ2 = bheight / 2

        ElseIf (bwidth = 0 Or bwidth = bheight) And blength > 0 And bheight < 0 Then
            'Actual oblong object luminous box --- width assumed

            LDType = 8

            ' Oblong: the absolute height becomes both the Y and Z extents, so a length of 4 with
            ' a height of -1 gives X ±2, Y ±0.5 and Z ±0.5.
            bheight = Math.Abs(bheight)

            LumBoxX1 = -blength / 2
            LumBoxY1 = -bheight / 2
            LumBoxZ1 = -bheight / 2

            LumBoxX2 = blength / 2
            LumBoxY2 = bheight / 2
            LumBoxZ2 = bheight / 2

        ElseIf bwidth > 0 And (blength = 0 Or blength = bheight) And bheight < 0 Then
            'Ellipsoid
            bheight = Math.Abs(bheight)

            ' Ellipsoid: the absolute height sets the X and Z extents, while the width sets Y.
            LumBoxX1 = -bheight / 2
            LumBoxY1 = -bwidth / 2
            LumBoxZ1 = -bheight / 2

            LumBoxX2 = bheight / 2
            LumBoxY2 = bwidth / 2
            LumBoxZ2 = bheight / 2

        ElseIf bwidth < 0 And blength > 0 Then

            ' Mixed signs with a diameter width: absolute values are used, and the axes stay
            ' length on X and width on Y.
            bwidth = Math.Abs(bwidth)
            bheight = Math.Abs(bheight)

            LumBoxX1 = -blength / 2
            LumBoxY1 = -bwidth / 2
            LumBoxZ1 = -bheight / 2

            LumBoxX2 = blength / 2
            LumBoxY2 = bwidth / 2
            LumBoxZ2 = bheight / 2

        ElseIf bwidth > 0 And blength < 0 Then

            ' A negative length swaps the axes: width goes on X and the absolute length on Y.
            blength = Math.Abs(blength)
            bheight = Math.Abs(bheight)

            LumBoxX1 = -bwidth / 2
            LumBoxY1 = -blength / 2
            LumBoxZ1 = -bheight / 2

            LumBoxX2 = bwidth / 2
            LumBoxY2 = blength / 2
            LumBoxZ2 = bheight / 2

        ElseIf bwidth < 0 And blength > 0 And bheight < 0 Then

            bwidth = Math.Abs(bwidth)
            bheight = Math.Abs(bheight)

            LumBoxX1 = -blength / 2
            LumBoxY1 = -bwidth / 2
            LumBoxZ1 = -bheight / 2

            LumBoxX2 = blength / 2
            LumBoxY2 = bwidth / 2
            LumBoxZ2 = bheight / 2

        ElseIf bwidth > 0 And blength < 0 And bheight < 0 Then

            blength = Math.Abs(blength)
            bheight = Math.Abs(bheight)

            LumBoxX1 = -bwidth / 2
            LumBoxY1 = -blength / 2
            LumBoxZ1 = -bheight / 2

            LumBoxX2 = bwidth / 2
            LumBoxY2 = blength / 2
            LumBoxZ2 = bheight / 2

        ElseIf bwidth < 0 And blength = 0 And bheight = bwidth Then
            'cone
            LDType = 7

            ' Cone: width and height both -2 with zero length give type 7, a zero X extent, and ±1
            ' in Y and Z.
            bwidth = Math.Abs(bwidth)
            bheight = Math.Abs(bheight)

            LumBoxX1 = -blength / 2
            LumBoxY1 = -bwidth / 2
            LumBoxZ1 = -bheight / 2

            LumBoxX2 = blength / 2
            LumBoxY2 = bwidth / 2
            LumBoxZ2 = bheight / 2

        End If

    End Sub

End Class
