' Gathers calculation entry points for lighting layouts. A few are computed here: tilt correction
' by table interpolation, hit testing of a segment for selection, colour splitting and luminance
' scaling, aim points from orient and tilt, and polygon area and perimeter. The rest forward their
' arguments unchanged to g-prefixed routines or to CalcPointValue. Most parameters are ByRef, so
' callers pass variables and read results back out of them, and several local routines also
' overwrite their inputs. Many computed values pass through gfnRoundSysResOverloadS or
' gfnRoundSysResOverloadD before being handed back.
Partial Public Class utilities

#Region "Functions used in Avg Maint Ill - DCR 657"
	''' <summary>
	''' Maps a tilt onto a 1-based table of tilt angles and returns the interpolated, rounded
	''' factor. The bracketing search needs TiltAngles in ascending order. Roll and Spin are
	''' accepted but not read.
	''' </summary>
	Public Function TiltCorrectionFactor(ByRef NumberTiltFactors As Short, ByRef TiltAngles() As Single, ByRef TiltFactors() As Single, ByRef Tilt As Single, ByRef Roll As Single, ByRef Spin As Single) As Single
		Dim lsnTiltAngle As Single
		
		lsnTiltAngle = Tilt
		'Set Tilt angle equal to value between 0 and 180
		If lsnTiltAngle < 0.0F Then
			lsnTiltAngle = lsnTiltAngle + 360.0F
		End If
		' Together with the step above, this folds tilt into 0..180: a negative angle gets 360
		' added once, then anything above 180 is mirrored about 180. Example: -30 becomes 330,
		' then 360 - 330 = 30.
		If lsnTiltAngle > 180.0F Then
			lsnTiltAngle = 180.0F - (lsnTiltAngle - 180.0F)
		End If
		'Adjust for Tilt Entries of 90
		If TiltAngles(NumberTiltFactors) = 90.0F And lsnTiltAngle > 90.0F Then
			' A table that stops at 90 is treated as symmetric about 90, so a folded tilt of 120
			' is read as 60.
			lsnTiltAngle = 90.0F - (lsnTiltAngle - 90.0F)
		End If
		'Loop through TiltAngles until find Interpolation values
		Dim i, LowerPt, UpperPt As Short
		Dim Value As Single
		' Both ends start at the last entry, so a tilt above every table angle passes the last
		' entry as both ends of the interpolation.
		LowerPt = NumberTiltFactors
		UpperPt = LowerPt
		For i = 1 To NumberTiltFactors
			' An exact match collapses the bracket to one entry; otherwise the first larger angle
			' sets UpperPt and its predecessor sets LowerPt. Example: angles 0, 30, 60 with tilt
			' 45 give LowerPt 2 and UpperPt 3.
			If TiltAngles(i) = lsnTiltAngle Then
				LowerPt = i
				UpperPt = i
				Exit For
			End If
			If TiltAngles(i) > lsnTiltAngle Then
				LowerPt = i - 1
				UpperPt = i
				Exit For
			End If
		Next 
		' Passes the two (factor, angle) pairs and the folded tilt; the interpolated factor comes
		' back through Value and is then rounded.
		Call gsbInterpolateOverloadSS(TiltFactors(LowerPt), TiltAngles(LowerPt), TiltFactors(UpperPt), TiltAngles(UpperPt), Value, lsnTiltAngle)
		TiltCorrectionFactor = gfnRoundSysResOverloadS(Value)
	End Function
	
	''' <summary>
	''' Decides whether the segment from (CheckX1, CheckY1) to (CheckX2, CheckY2) is selected. It is
	''' selected when an endpoint lies inside the select rectangle, or when the pick point, widened
	''' by the buffers, touches the segment. The rectangle tests assume SelectX1 &lt;= SelectX2 and
	''' SelectY1 &lt;= SelectY2.
	''' </summary>
	Public Function InBox(ByRef CheckX1 As Double, ByRef CheckY1 As Double, ByRef CheckX2 As Double, ByRef CheckY2 As Double, ByRef SelectX1 As Double, ByRef SelectY1 As Double, ByRef SelectX2 As Double, ByRef SelectY2 As Double, ByRef XpickPt As Double, ByRef YpickPt As Double, ByRef Xbuffer As Double, ByRef Ybuffer As Double) As Boolean
		Dim lblnInBox As Boolean
		Dim MinX, MaxX, MinY, MaxY As Double
		Dim SlopeValue As Single, Formula, PointValue As Double
		
		lblnInBox = False
		If (CheckX1 >= SelectX1 And CheckX1 <= SelectX2 And CheckY1 >= SelectY1 And CheckY1 <= SelectY2) Then
			lblnInBox = True 'CheckX1-CheckY1 point is inside the SelectBox
		ElseIf (CheckX2 >= SelectX1 And CheckX2 <= SelectX2 And CheckY2 >= SelectY1 And CheckY2 <= SelectY2) Then 
			lblnInBox = True 'CheckX2-CheckY2 point is inside the SelectBox
		Else
			' Reached only when neither endpoint is in the rectangle; from here on the rectangle
			' plays no part and only the pick point is tested.
			If (CheckX1 > CheckX2) Then
				MinX = CheckX2 : MaxX = CheckX1
			Else
				MinX = CheckX1 : MaxX = CheckX2
			End If
			If (CheckY1 > CheckY2) Then
				MinY = CheckY2 : MaxY = CheckY1
			Else
				MinY = CheckY1 : MaxY = CheckY2
			End If
			' Rejects early when the buffered pick box does not overlap the segment's bounding
			' box.
			If XpickPt + Xbuffer >= MinX And XpickPt - Xbuffer <= MaxX And YpickPt + Ybuffer >= MinY And YpickPt - Ybuffer <= MaxY Then
				' A segment whose height or width is within its buffer is treated as horizontal or
				' vertical. With non-negative buffers this also keeps the slope and its reciprocal
				' below clear of division by zero.
				If Math.Abs(CheckY1 - CheckY2) <= Ybuffer Then
					If Math.Abs(YpickPt - CheckY1) <= Ybuffer Then
						lblnInBox = True 'Check-points are a horizontal line
					End If
				ElseIf Math.Abs(CheckX1 - CheckX2) <= Xbuffer Then 
					If Math.Abs(XpickPt - CheckX1) <= Xbuffer Then
						lblnInBox = True 'Check-points are a vertical line
					End If
				Else
					' In the general case, Formula is the pick point's Y offset from the first
					' endpoint, and PointValue is the line's Y offset at the pick X shifted right,
					' then left, by Xbuffer. A match within Ybuffer selects. Example: segment
					' (0,0)-(10,10), pick (5,5.5) and buffers 1 give PointValue 6, and |5.5 - 6| =
					' 0.5 < 1, so the segment is selected.
					SlopeValue = CSng((CheckY2 - CheckY1) / (CheckX2 - CheckX1))
					Formula = YpickPt - CheckY1
					PointValue = SlopeValue * (XpickPt + Xbuffer - CheckX1) 'pick XR side
					If Math.Abs(Formula - PointValue) < Ybuffer Then
						lblnInBox = True
					Else
						PointValue = SlopeValue * (XpickPt - Xbuffer - CheckX1) 'pick XL side
						If Math.Abs(Formula - PointValue) < Ybuffer Then
							lblnInBox = True
						Else
							' Repeats the test along X, using the inverse slope at the pick Y
							' shifted up and down by Ybuffer. The X tests accept equality (<=),
							' while the Y tests above need strict less-than.
							Formula = XpickPt - CheckX1
							PointValue = (1.0F / SlopeValue) * (YpickPt + Ybuffer - CheckY1) 'pick YR
							If Math.Abs(Formula - PointValue) <= Xbuffer Then
								lblnInBox = True
							Else
								PointValue = (1.0F / SlopeValue) * (YpickPt - Ybuffer - CheckY1) 'pick YL
								If Math.Abs(Formula - PointValue) <= Xbuffer Then
									lblnInBox = True
								End If
							End If
						End If
					End If
				End If
			End If
		End If
		InBox = lblnInBox
	End Function

	''' <summary>
	''' Rescales a colour in place so that its luminance, using the 0.2125/0.7154/0.0721 weights,
	''' equals Transmittance. Example: white (1, 1, 1) has luminance 1, so Transmittance 0.5 yields
	''' (0.5, 0.5, 0.5). Results are not clamped, so pure blue (0, 0, 1) at 0.5 becomes about 6.93
	''' in Blue.
	''' </summary>
	Public Sub RGBTransComponents(ByRef Transmittance As Single, ByRef Red As Single, ByRef Green As Single, ByRef Blue As Single)
		Dim Lum, Factor As Single
		
		Lum = CSng(0.2125 * Red + 0.7154 * Green + 0.0721 * Blue)
		If Lum > 0.0F Then
			Factor = Transmittance / Lum
		Else
			' Black has zero luminance, so the factor is set to zero instead of dividing, and all
			' channels stay 0.
			Factor = 0.0F
		End If
		Red = gfnRoundSysResOverloadS(Red * Factor)
		Green = gfnRoundSysResOverloadS(Green * Factor)
		Blue = gfnRoundSysResOverloadS(Blue * Factor)
	End Sub

   Public Sub RGBComponents(ByRef CurColor As Integer, ByRef Red As Single, ByRef Green As Single, ByRef Blue As Single)
      'Given a long color, split into its three components (red, green, blue).
      Dim BLUbig, GRNbig As Integer
      Dim BLUsmall, REDsmall As Integer

      'Find the three color components (0 - 255)...
      BLUbig = Int(CurColor / 256 / 256) 'blue, integral part
      BLUsmall = CurColor - BLUbig * 256 * 256 'blue, remainder

      GRNbig = Int(BLUsmall / 256) 'green, integral part
      REDsmall = Int(BLUsmall - GRNbig * 256) 'red, remainder

      'Change ranges to (0 - 1)...
      Red = gfnRoundSysResOverloadS(CSng(REDsmall / 255.0))
      Green = gfnRoundSysResOverloadS(CSng(GRNbig / 255.0))
      Blue = gfnRoundSysResOverloadS(CSng(BLUbig / 255.0))

   End Sub

   ''' <summary>
   ''' Computes the point a luminaire at (ldbLumX, ldbLumY, ldbLumZ) aims at and writes it into the
   ''' Aim arguments. The incoming ldbAimZ sets the target height and may be overwritten. The tilt,
   ''' in degrees, picks the branch.
   ''' </summary>
   Public Sub CalcAimPt(ByRef ldbLumX As Double, ByRef ldbLumY As Double, ByRef ldbLumZ As Double, ByRef lsnOrient As Single, ByRef lsnTilt As Single, ByRef ldbAimX As Double, ByRef ldbAimY As Double, ByRef ldbAimZ As Double, Optional ByRef VectorLength As Single = 0.0F)

      Dim lsnOrientRad As Single
      Dim lsnTiltRad As Single

      If lsnTilt < 90 And lsnTilt > -90 Then
         'Make sure aim point is lower than luminaire
         If ldbAimZ >= ldbLumZ Then
            ' A target at or above the luminaire is moved to Z 0.
            ldbAimZ = 0.0#
         End If

         ' lsnTiltRad holds a horizontal distance, not an angle: height drop times tan(tilt), with
         ' agiRadians converting degrees to radians. Example: luminaire at Z 10, aim Z 0, tilt
         ' 45 and orient 0 give AimX = LumX + 10.
         lsnTiltRad = CSng((ldbLumZ - ldbAimZ) * Math.Tan(lsnTilt * agiRadians))
         ' A negative tilt makes the distance negative, which places the aim point on the side
         ' opposite the orient direction.
         lsnOrientRad = CSng(lsnOrient * agiRadians)

         ldbAimX = gfnRoundSysResOverloadD(ldbLumX + Math.Cos(lsnOrientRad) * lsnTiltRad)
         ldbAimY = gfnRoundSysResOverloadD(ldbLumY + Math.Sin(lsnOrientRad) * lsnTiltRad)

      ElseIf lsnTilt > 90 And lsnTilt < 270 Or lsnTilt < -90 And lsnTilt > -270 Then
         'Make sure aim point is higher than luminaire
         If ldbAimZ <= ldbLumZ Then
            ' Upward tilts need a target above the luminaire, so a target at or below it is moved
            ' to twice the luminaire height.
            ldbAimZ = ldbLumZ * 2.0#
         End If

         ' Same formula as the downward case: the negative height difference and the tangent of an
         ' upward tilt combine into the horizontal distance. Example: Z 10, aim Z 20, tilt 135
         ' (tan -1) and orient 0 give (-10)(-1) = 10, so AimX = LumX + 10.
         lsnTiltRad = CSng((ldbLumZ - ldbAimZ) * Math.Tan(lsnTilt * agiRadians))
         lsnOrientRad = CSng(lsnOrient * agiRadians)

         ldbAimX = gfnRoundSysResOverloadD(ldbLumX + Math.Cos(lsnOrientRad) * lsnTiltRad)
         ldbAimY = gfnRoundSysResOverloadD(ldbLumY + Math.Sin(lsnOrientRad) * lsnTiltRad)

      Else
         'Tilt = 90,-90,270,-270,
         lsnOrientRad = CSng(lsnOrient * agiRadians)
         ' Reached for a tilt of exactly 90 or -90 and for any tilt of magnitude 270 or more. The
         ' aim point stays at luminaire height, VectorLength away along orient, so the default
         ' length of 0 puts it on the luminaire itself.
         ldbAimZ = ldbLumZ
         ldbAimX = gfnRoundSysResOverloadD(ldbLumX + Math.Cos(lsnOrientRad) * VectorLength)
         ldbAimY = gfnRoundSysResOverloadD(ldbLumY + Math.Sin(lsnOrientRad) * VectorLength)

      End If

   End Sub

   ''' <summary>
   ''' The six coordinates are taken ByVal, so the callee cannot change the caller's points; only
   ''' the orient, tilt and length outputs and NoRounding are passed back by reference.
   ''' </summary>
   Public Sub CalcOrientTilt(ByVal ldbX1 As Double, ByVal ldbY1 As Double, ByVal ldbZ1 As Double, ByVal ldbX2 As Double, ByVal ldbY2 As Double, ByVal ldbZ2 As Double, ByRef lsnVectorOrientDeg As Single, ByRef lsnVectorOrientRad As Single, ByRef lsnVectorTilt As Single, ByRef lsnVectorLength As Single, Optional ByRef NoRounding As Boolean = False)
      gsbCalcOrientTilt(ldbX1, ldbY1, ldbZ1, ldbX2, ldbY2, ldbZ2, lsnVectorOrientDeg, lsnVectorOrientRad, lsnVectorTilt, lsnVectorLength, NoRounding)
   End Sub

   Public Sub Reflectance(ByRef CurColor As Integer, ByRef Reflectance As Single)
      'Given a color with a transmittance of 1.0 (fully saturated), the resulting color
      ' will cast 0% - 100% Reflectance.
      ' Black (0, 0, 0) casts 0% Reflectance.
      ' Red (255, 0, 0) casts ~21% Reflectance.
      ' White (255, 255, 255) casts 100% Reflectance.
      Dim Red, Green, Blue As Integer
      Dim CurLum, MaxRefl, CurRefl As Single

      Call gsbRGBValues(CurColor, Red, Green, Blue)
      MaxRefl = mfnMaxReflectance(Red, Green, Blue)

      CurLum = CSng(0.2125 * Red + 0.7154 * Green + 0.0721 * Blue)
      ' Rounds luminance, on the 0-255 scale, to the nearest hundredth. If that overshoots the
      ' limit from mfnMaxReflectance, the value is truncated instead. Example: pure red has
      ' luminance 54.19, which is 21.25 percent, and 21.25 + 0.5 floors to 21, giving 0.21.
      CurRefl = CSng(Int(CurLum / 255.0F * 100.0F + 0.5) / 100)
      If CurRefl > MaxRefl Then
         CurRefl = Int(CurLum / 255.0F * 100.0F) / 100
      End If
      Reflectance = CurRefl

   End Sub

   Public Sub CalcGlareMark(ByRef FlashArea As Single, ByRef ColorConst As Single, ByRef LumAvg As Single, ByRef NoPerKm As Short, ByRef SpecificLumIndex As Single, ByRef GlareMark As Single)
      gsbCalcGlareMark(FlashArea, ColorConst, LumAvg, NoPerKm, SpecificLumIndex, GlareMark)
   End Sub

   Public Function CalcRoadLuminance(ByRef PtX As Double, ByRef PtY As Double, ByRef PtZ As Double, ByRef ObsX As Double, ByRef ObsY As Double, ByRef ObsZ As Double, ByRef CandelaValue As Double) As Single
      CalcRoadLuminance = gfnCalcRoadLuminance(PtX, PtY, PtZ, ObsX, ObsY, ObsZ, CandelaValue)
   End Function

   Public Function CalcLuminanceEnviro(ByRef AvgIll As Single, ByRef Reflect As Single) As Double
      CalcLuminanceEnviro = gfnCalcLuminanceEnviro(AvgIll, Reflect)
   End Function

   Public Function CalcRoadVeilLum(ByRef PtX As Double, ByRef PtY As Double, ByRef PtZ As Double, ByRef ObsX As Double, ByRef ObsY As Double, ByRef ObsZ As Double, ByRef Ev As Single, ByRef GridOrient As Single, ByRef KFactor As Single, ByRef CutoffAngle As Single, ByRef CIE30 As Boolean, ByRef ExcludeSmall As Boolean, ByRef ExcludeLarge As Boolean, ByRef AltKFactor As Single) As Single
      CalcRoadVeilLum = gfnCalcRoadVeilLum(PtX, PtY, PtZ, ObsX, ObsY, ObsZ, Ev, GridOrient, KFactor, CutoffAngle, CIE30, ExcludeSmall, ExcludeLarge, AltKFactor)
   End Function

#End Region

#Region "Functions used in Report Totals - DCR 667"

	Public Sub PhotometricData(ByRef NumberLamps As Short, ByRef LumensPerLamp As Single, ByRef PhotoType As Short, ByRef NumberofVertAngles As Short, ByRef NumberofHorAngles As Short, ByRef VertAngles() As Single, ByRef HorAngles() As Single, ByRef Candela(,) As Double, ByRef LuminaireFactor As Single, ByRef TotalLumens As Single, ByRef LumUnitsType As Short, ByRef LumLength As Single, ByRef LumWidth As Single, ByRef LumHeight As Single, ByRef BallastFactor As Single, ByRef Watts As Single, ByRef LumMaxCd As Double, ByRef LumMaxCdVertAngle As Single, ByRef LumMaxCdhorAngle As Single, Optional ByRef ConvertBC As Boolean = False, Optional ByRef ConvertCB As Boolean = False)
      Call gsbPhotometricData(NumberLamps, LumensPerLamp, PhotoType, NumberofVertAngles, NumberofHorAngles, VertAngles, HorAngles, Candela, LuminaireFactor, TotalLumens, LumUnitsType, LumLength, LumWidth, LumHeight, BallastFactor, Watts, LumMaxCd, LumMaxCdVertAngle, LumMaxCdhorAngle, ConvertBC, ConvertCB)
   End Sub

   Public Sub LuminaireLocation(ByRef LumX As Double, ByRef LumY As Double, ByRef LumZ As Double, ByRef Orient As Single, ByRef Tilt As Single, ByRef Roll As Single, ByRef Spin As Single, ByRef TiltFactor As Single)
      Call gsbLuminaireLocation(LumX, LumY, LumZ, Orient, Tilt, Roll, Spin, TiltFactor)
   End Sub

   Public Function CalcPtxPt(ByRef PtX As Double, ByRef PtY As Double, ByRef PtZ As Double, ByRef MtrOrient As Single, ByRef MtrTilt As Single, Optional ByRef CandelaValue As Double = 0.0, Optional ByRef CdValSet As Boolean = False, Optional ByRef NoRounding As Boolean = False) As Single
      CalcPtxPt = CalcPointValue(PtX, PtY, PtZ, MtrOrient, MtrTilt, CandelaValue, CdValSet, NoRounding)
   End Function

	Public Sub InitPTxPT(ByRef DisplayUnits As Short, ByRef NumericUnits As Short, ByRef LimitVal As Single)
		Call gsbInitPTxPt(DisplayUnits, NumericUnits, LimitVal)
	End Sub

   Public Sub CalcGrid(ByRef PtSpcLr As Single, ByRef PtSpcTb As Single, ByRef MtrType As Short, ByRef MtrVal1 As Double, ByRef MtrVal2 As Double, ByRef MtrVal3 As Double, ByRef GridX1 As Double, ByRef GridY1 As Double, ByRef GridZ1 As Double, ByRef GridX2 As Double, ByRef GridY2 As Double, ByRef GridZ2 As Double, ByRef GridX3 As Double, ByRef GridY3 As Double, ByRef GridZ3 As Double, ByRef NoPtsTb As Integer, ByRef NoPtsLr As Integer, ByRef PtX(,) As Double, ByRef PtY(,) As Double, ByRef PtZ(,) As Double, ByRef MtrOrient(,) As Single, ByRef MtrTilt(,) As Single, ByRef GridOrient As Single, ByRef GridTilt As Single)
      Call gsbCalcGrid(PtSpcLr, PtSpcTb, MtrType, MtrVal1, MtrVal2, MtrVal3, GridX1, GridY1, GridZ1, GridX2, GridY2, GridZ2, GridX3, GridY3, GridZ3, NoPtsTb, NoPtsLr, PtX, PtY, PtZ, MtrOrient, MtrTilt, GridOrient, GridTilt)
   End Sub

   ''' <summary>
   ''' GridOffsetY is the only ByVal argument here, so any change the callee makes to it does not
   ''' reach the caller.
   ''' </summary>
   Public Sub TemplateGrid(ByRef Direction As Short, ByRef Distance As Single, ByRef Extents As Short, ByRef NoPtsTb As Integer, ByRef NoPtsLr As Integer, ByRef PtX(,) As Double, ByRef PtY(,) As Double, ByRef PtZ(,) As Double, ByRef MtrOrient(,) As Single, ByRef MtrTilt(,) As Single, ByRef GridOrient As Single, ByRef GridTilt As Single, ByRef GridSpcLr As Single, ByRef GridSpcTb As Single, ByRef StaticGrid As Boolean, ByRef GridWidth As Double, ByRef GridHeight As Double, ByRef GridZ As Double, ByRef GridOffsetX As Double, ByVal GridOffsetY As Double)
      Call gsbTemplateGrid(Direction, Distance, Extents, NoPtsTb, NoPtsLr, PtX, PtY, PtZ, MtrOrient, MtrTilt, GridOrient, GridTilt, GridSpcLr, GridSpcTb, StaticGrid, GridWidth, GridHeight, GridZ, GridOffsetX, GridOffsetY)
   End Sub

   Public Sub CalcPtsOnLine(ByRef LineX() As Double, ByRef LineY() As Double, ByRef LineZ() As Double, ByRef PtSpc As Single, ByRef MtrType As Short, ByRef MtrVal1 As Double, ByRef MtrVal2 As Double, ByRef MtrVal3 As Double, ByRef NoPts As Integer, ByRef PtX() As Double, ByRef PtY() As Double, ByRef PtZ() As Double, ByRef MtrOrient() As Single, ByRef MtrTilt() As Single)
      Call gsbCalcPtsOnLine(LineX, LineY, LineZ, PtSpc, MtrType, MtrVal1, MtrVal2, MtrVal3, NoPts, PtX, PtY, PtZ, MtrOrient, MtrTilt)
   End Sub

#End Region

	Public Sub CalcTVAngles(ByRef CamX As Double, ByRef CamY As Double, ByRef CamZ As Double, ByRef PtX As Double, ByRef PtY As Double, ByRef PtZ As Double, ByRef MtrOrient As Single, ByRef MtrTilt As Single)
		Call gsbTVangles(CamX, CamY, CamZ, PtX, PtY, PtZ, MtrOrient, MtrTilt)
	End Sub
	
	Public Function CalcGlareRating(ByRef LuminanceLum As Single, ByRef LuminanceEnviro As Single) As Single
		CalcGlareRating = gfnCalcGlareRating(LuminanceLum, LuminanceEnviro)
	End Function
	
	Public Function CalcLuminanceLum(ByRef ObsX As Double, ByRef ObsY As Double, ByRef ObsZ As Double, ByRef PtX As Double, ByRef PtY As Double, ByRef PtZ As Double) As Double
		CalcLuminanceLum = gfnCalcLuminanceLum(ObsX, ObsY, ObsZ, PtX, PtY, PtZ)
	End Function
	
	Public Sub CalcRCR(ByRef RoomX As Single, ByRef RoomY As Single, ByRef CavityHt As Single, ByRef CeilingCavity As Single, ByRef FloorCavity As Single, ByRef CeilingReflect As Single, ByRef WallReflect As Single, ByRef FloorReflect As Single, ByRef RCR As Single, ByRef area As Single)
		Call gsbCalcRCR(RoomX, RoomY, CavityHt, CeilingCavity, FloorCavity, CeilingReflect, WallReflect, FloorReflect, RCR, area)
	End Sub
	
	Public Sub CalcCU(ByRef CeilingReflect As Single, ByRef WallReflect As Single, ByRef FloorReflect As Single, ByRef RCR As Single, ByRef CU As Single, ByRef SpcCriteriaX As Single, ByRef SpcCriteriaY As Single, Optional ByRef PercentDn As Single = 0.0F, Optional ByRef PercentUp As Single = 0.0F, Optional ByRef LumensZone1 As Single = 0.0F, Optional ByRef LumensZone2 As Single = 0.0F, Optional ByRef LumensZone3 As Single = 0.0F, Optional ByRef LumensZone4 As Single = 0.0F, Optional ByRef LumensZone5 As Single = 0.0F, Optional ByRef LumensZone6 As Single = 0.0F, Optional ByRef LumensZone7 As Single = 0.0F, Optional ByRef LumensZone8 As Single = 0.0F, Optional ByRef LumensZone9 As Single = 0.0F)
		Call gsbCalcCU(CeilingReflect, WallReflect, FloorReflect, RCR, CU, SpcCriteriaX, SpcCriteriaY, PercentDn, PercentUp, LumensZone1, LumensZone2, LumensZone3, LumensZone4, LumensZone5, LumensZone6, LumensZone7, LumensZone8, LumensZone9)
	End Sub
	
	Public Sub RValue(ByRef status As Short, ByRef BetaAngle As Single, ByRef TanGammaAngle As Single, ByRef RValue As Double, Optional ByRef RTypeFilename As String = "", Optional ByRef QValAct As Single = 0.0F)
		Call gsbRValue(status, BetaAngle, TanGammaAngle, RValue, RTypeFilename, QValAct)
	End Sub
	
	Public Sub ReportDataIndoor(ByRef CIEType As String)
		Call gsbReportDataIndoor(CIEType)
	End Sub
	
	Public Sub ReportDataRoad(ByRef IESClass As String, ByRef LongClass As String, ByRef Cutoff As String, Optional ByRef MaxCD As Double = 0.0, Optional ByRef MaxCD80 As Double = 0.0, Optional ByRef MaxCD90 As Double = 0.0)
		Call gsbReportDataRoad(IESClass, LongClass, Cutoff, MaxCD, MaxCD80, MaxCD90)
	End Sub
	
	Public Sub ReportDataFlood(ByRef NemaTypeH As String, ByRef NemaTypeV As String, Optional ByRef HorBeamAngle As Single = 0.0F, Optional ByRef VertBeamAngle As Single = 0.0F, Optional ByRef HorFieldAngle As Single = 0.0F, Optional ByRef VertFieldAngle As Single = 0.0F)
		Call gsbReportDataFlood(NemaTypeH, NemaTypeV, HorBeamAngle, VertBeamAngle, HorFieldAngle, VertFieldAngle)
	End Sub
	
	''' <summary>
	''' The strongest of the 0..1 channels is taken as Saturation, and the colour is rescaled so
	''' that channel becomes 255. Its luminance is then multiplied by 1 - Saturation and floored to
	''' hundredths. For channels in 0..1 the result stays between 0 and 1.
	''' </summary>
	Public Function MaxTrans(ByRef Red As Single, ByRef Green As Single, ByRef Blue As Single) As Single
		Dim Saturation, Chroma As Single
		Dim RedTrans, GrnTrans, BluTrans As Integer
		Dim NewLum As Single
		
		Saturation = Red
		If Green > Saturation Then
			Saturation = Green
		End If
		If Blue > Saturation Then
			Saturation = Blue
		End If
		
		Chroma = 1.0F - Saturation
		If Saturation > 0.0F Then
			' CInt rounds to the nearest integer, with ties going to even. Example: (0.5, 0, 0)
			' gives Saturation 0.5, Chroma 0.5 and RedTrans 255. NewLum is then about 27.09, which
			' is 10.625 percent and floors to 0.10.
			RedTrans = CInt(Red * 255.0F / Saturation)
			GrnTrans = CInt(Green * 255.0F / Saturation)
			BluTrans = CInt(Blue * 255.0F / Saturation)
			NewLum = CSng(0.2125 * RedTrans * Chroma + 0.7154 * GrnTrans * Chroma + 0.0721 * BluTrans * Chroma)
			'now return value 0 - 100%
			MaxTrans = Int(NewLum / 255.0F * 100.0F) / 100
		Else
			' When no channel is positive, the function returns 0 instead of dividing by zero.
			MaxTrans = 0.0F
		End If
		
	End Function
	
	Public Sub RGBValues(ByRef CurColor As Integer, ByRef Red As Integer, ByRef Green As Integer, ByRef Blue As Integer)
		Call gsbRGBValues(CurColor, Red, Green, Blue)
	End Sub
	
	''' <summary>
	''' Computes the perimeter and shoelace area of a closed polygon whose vertices sit at indexes 1
	''' through UBound of the arrays. Index 0 is ignored, and ldbY must be at least as long as ldbX.
	''' </summary>
	Public Sub CalcArea(ByRef ldbX() As Double, ByRef ldbY() As Double, ByRef lsnArea As Single, ByRef lsnPerimeter As Single)
		
		Dim K, P As Short
		Dim X1, Y1 As Double
		Dim X2, Y2 As Double
		Dim dx, dy As Double
		Dim dxdxdydy As Double
		Dim I As Short
		Dim TX() As Double
		Dim TY() As Double
		Dim SumX, SumY As Double
		Dim TD As Short

		lsnPerimeter = 0
		K = UBound(ldbX)
		For I = 1 To K
			X1 = ldbX(I)
			Y1 = ldbY(I)
			' The last vertex pairs with the first, closing the polygon for both perimeter and
			' area.
			If (I + 1 > K) Then
				X2 = ldbX(1)
				Y2 = ldbY(1)
			Else
				X2 = ldbX(I + 1)
				Y2 = ldbY(I + 1)
			End If
			dx = (X1 - X2) * (X1 - X2)
			dy = (Y1 - Y2) * (Y1 - Y2)
			lsnPerimeter = lsnPerimeter + System.Math.Sqrt(dx + dy)
			dxdxdydy = dx + dy
			' Zero-length edges, which come from repeated consecutive points, are left out of the
			' area list. If every edge has zero length, lsnArea is never assigned and keeps the
			' caller's value.
			If dxdxdydy > 0.0# Then
				'add one entry to array
				TD = TD + 2
				' Each kept edge appends both its endpoints, so shared vertices appear twice in a
				' row. Such pairs contribute x*y - y*x = 0 to the shoelace sums, so the total
				' matches the plain polygon formula.
				ReDim Preserve TX(TD)
				ReDim Preserve TY(TD)
				TX(TD - 1) = X1 : TX(TD) = X2
				TY(TD - 1) = Y1 : TY(TD) = Y2
				' The whole shoelace sum is rebuilt over all collected points for each kept edge,
				' and lsnArea is overwritten each time, so only the value from the last kept edge
				' remains. Example: the square (0,0), (1,0), (1,1), (0,1) ends with SumX 3 and
				' SumY 1, giving area 1 and perimeter 4.
				SumX = 0.0#
				For P = 1 To TD
					If (P + 1 > TD) Then
						SumX = SumX + TX(P) * TY(1)
					Else
						SumX = SumX + TX(P) * TY(P + 1)
					End If
				Next 
				SumY = 0.0#
				For P = 1 To TD
					If (P + 1 > TD) Then
						SumY = SumY + TY(P) * TX(1)
					Else
						SumY = SumY + TY(P) * TX(P + 1)
					End If
				Next 
				lsnArea = CSng(Math.Abs((SumX - SumY) / 2))
			End If
		Next 
	End Sub
End Class
