Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Partial Public Class utilities
	Implements IDisposable

	'this function calculates the X and Y coordinates of a parallelogram when given three points

	Public Sub PGramCoords(ByRef X1 As Double, ByRef Y1 As Double, ByRef Z1 As Double, ByRef X2 As Double, ByRef Y2 As Double, ByRef z2 As Double, ByRef x3 As Double, ByRef Y3 As Double, ByRef z3 As Double, ByRef actX4 As Double, ByRef actY4 As Double, ByRef actZ4 As Double, ByRef BaselineOrient As Single, Optional ByRef Direction As Short = 0)
		' Only the distance between the incoming actX4/actY4 and x3/Y3 is used, and its sign is
		' dropped. The fourth corner is rebuilt from x3/Y3 along the baseline, so actZ4 always
		' ends equal to z3. X1, Y1 and Z1 are never read, and Direction is reset to 1 whatever the
		' caller passed.
		Dim ldbDelx As Double
		Dim ldbDely As Double

		Dim dirOrient As Single
		Dim dirTilt As Single
		Dim dirAngle As Single
		Dim dirMag As Single

		'default direction
		Direction = 1

		' The exact cases 0, 180, 90 and 270 come before the ranges, so a range case only sees
		' angles in between. A shared boundary such as 45 goes to the first range that lists it.
		' An angle below 0 or above 360 matches nothing, which leaves the outputs as passed in and
		' Direction at 1.
		Select Case BaselineOrient

			Case 0
				ldbDelx = System.Math.Abs(actX4 - x3)
				actX4 = x3 - ldbDelx
				actY4 = Y3
				actZ4 = z3
				'mod 09/08/08 for LMS-719 (changed LE's to LT's)
				If Y3 < Y2 Then
					' On the axis cases Direction becomes 0 when point 3 is lower than point 2 in
					' Y, or level in Y and lower in Z. An exact tie in both keeps 1.
					Direction = 0
				ElseIf Y3 = Y2 And z3 < z2 Then
					Direction = 0
				End If

			Case 180
				ldbDelx = System.Math.Abs(actX4 - x3)
				actX4 = x3 + ldbDelx
				actY4 = Y3
				actZ4 = z3
				'mod 09/08/08 for LMS-719 (changed LE's to LT's)
				If Y3 > Y2 Then
					Direction = 0
				ElseIf Y3 = Y2 And z3 > z2 Then
					Direction = 0
				End If

			Case 90
				ldbDely = System.Math.Abs(actY4 - Y3)
				actX4 = x3
				actY4 = Y3 - ldbDely
				actZ4 = z3
				'mod 09/08/08 for LMS-719 (changed LE's to LT's)
				If x3 > X2 Then
					Direction = 0
				ElseIf x3 = X2 And z3 > z2 Then
					Direction = 0
				End If

			Case 270
				ldbDely = System.Math.Abs(actY4 - Y3)
				actX4 = x3
				actY4 = Y3 + ldbDely
				actZ4 = z3
				'mod 09/08/08 for LMS-719 (changed LE's to LT's)
				If x3 < X2 Then
					Direction = 0
				ElseIf x3 = X2 And z3 < z2 Then
					Direction = 0
				End If

			Case 0 To 45
				ldbDelx = System.Math.Abs(actX4 - x3)
				actX4 = x3 - ldbDelx
				' agiRadians is pi/180 and turns degrees into radians. At 30 degrees with x3 =
				' 10 and an incoming actX4 of 14, ldbDelx is 4. actX4 becomes 6 and actY4 becomes
				' Y3 - tan(30)*4, about Y3 - 2.31.
				actY4 = Y3 - System.Math.Tan(BaselineOrient * agiRadians) * ldbDelx
				actZ4 = z3

				If z3 = z2 Then
					Call gsbCalcOrientTilt(X2, Y2, z2, x3, Y3, z3, dirOrient, dirTilt, dirAngle, dirMag, False)

					' When z3 equals z2, the side gets 1 only if the orientation from point 2 to
					' point 3 lies within the 180 degrees counted from BaselineOrient. Otherwise
					' the height difference decides, and rising gives 1.
					If dirOrient >= BaselineOrient And dirOrient <= (BaselineOrient + 180) Then
						Direction = 1
					Else
						Direction = 0
					End If
				Else
					If z3 > z2 Then
						Direction = 1
					Else
						Direction = 0
					End If
				End If

			Case 45 To 90
				ldbDely = System.Math.Abs(actY4 - Y3)
				' Each 45-degree range switches between tan and 1/tan so the multiplier stays
				' between 0 and 1. This keeps the offset finite as the angle nears 90, 180 or 270.
				actX4 = x3 - (ldbDely / System.Math.Tan(BaselineOrient * agiRadians))
				actY4 = Y3 - ldbDely
				actZ4 = z3
				If z3 = z2 Then
					Call gsbCalcOrientTilt(X2, Y2, z2, x3, Y3, z3, dirOrient, dirTilt, dirAngle, dirMag, False)

					If dirOrient >= BaselineOrient And dirOrient <= (BaselineOrient + 180) Then
						Direction = 1
					Else
						Direction = 0
					End If
				Else
					If z3 > z2 Then
						Direction = 1
					Else
						Direction = 0
					End If
				End If

			Case 90 To 135
				ldbDely = System.Math.Abs(actY4 - Y3)
				actX4 = x3 + ldbDely * System.Math.Tan((BaselineOrient - 90) * agiRadians)
				actY4 = Y3 - ldbDely
				actZ4 = z3
				If z3 = z2 Then
					Call gsbCalcOrientTilt(X2, Y2, z2, x3, Y3, z3, dirOrient, dirTilt, dirAngle, dirMag, False)

					If dirOrient >= BaselineOrient And dirOrient <= (BaselineOrient + 180) Then
						Direction = 1
					Else
						Direction = 0
					End If
				Else
					If z3 > z2 Then
						Direction = 1
					Else
						Direction = 0
					End If
				End If

			Case 135 To 180
				ldbDelx = System.Math.Abs(actX4 - x3)
				actX4 = x3 + ldbDelx
				actY4 = Y3 - (ldbDelx / System.Math.Tan((BaselineOrient - 90) * agiRadians))
				actZ4 = z3
				If z3 = z2 Then
					Call gsbCalcOrientTilt(X2, Y2, z2, x3, Y3, z3, dirOrient, dirTilt, dirAngle, dirMag, False)

					If dirOrient >= BaselineOrient And dirOrient <= (BaselineOrient + 180) Then
						Direction = 1
					Else
						Direction = 0
					End If
				Else
					If z3 > z2 Then
						Direction = 1
					Else
						Direction = 0
					End If
				End If

			Case 180 To 225
				ldbDelx = System.Math.Abs(actX4 - x3)
				actX4 = x3 + ldbDelx
				actY4 = Y3 + ldbDelx * System.Math.Tan((BaselineOrient - 180) * agiRadians)
				actZ4 = z3
				If z3 = z2 Then
					Call gsbCalcOrientTilt(X2, Y2, z2, x3, Y3, z3, dirOrient, dirTilt, dirAngle, dirMag, False)

					If dirOrient >= BaselineOrient And dirOrient <= (BaselineOrient + 180) Then
						Direction = 1
					Else
						Direction = 0
					End If
				Else
					If z3 > z2 Then
						Direction = 1
					Else
						Direction = 0
					End If
				End If

			Case 225 To 270
				ldbDely = System.Math.Abs(actY4 - Y3)
				actX4 = x3 + (ldbDely / System.Math.Tan((BaselineOrient - 180) * agiRadians))
				actY4 = Y3 + ldbDely
				actZ4 = z3
				If z3 = z2 Then
					Call gsbCalcOrientTilt(X2, Y2, z2, x3, Y3, z3, dirOrient, dirTilt, dirAngle, dirMag, False)

					If dirOrient >= BaselineOrient And dirOrient <= (BaselineOrient + 180) Then
						Direction = 1
					Else
						Direction = 0
					End If
				Else
					If z3 > z2 Then
						Direction = 1
					Else
						Direction = 0
					End If
				End If

			Case 270 To 315
				ldbDely = System.Math.Abs(actY4 - Y3)
				actX4 = x3 - ldbDely * System.Math.Tan((BaselineOrient - 270) * agiRadians)
				actY4 = Y3 + ldbDely
				actZ4 = z3
				If z3 = z2 Then
					Call gsbCalcOrientTilt(X2, Y2, z2, x3, Y3, z3, dirOrient, dirTilt, dirAngle, dirMag, False)

					If dirOrient >= BaselineOrient And dirOrient <= (BaselineOrient + 180) Then
						Direction = 1
					Else
						Direction = 0
					End If
				Else
					If z3 > z2 Then
						Direction = 1
					Else
						Direction = 0
					End If
				End If

			Case 315 To 360
				ldbDelx = System.Math.Abs(actX4 - x3)
				actX4 = x3 - ldbDelx
				actY4 = Y3 + (ldbDelx / System.Math.Tan((BaselineOrient - 270) * agiRadians))
				actZ4 = z3
				If z3 = z2 Then
					Call gsbCalcOrientTilt(X2, Y2, z2, x3, Y3, z3, dirOrient, dirTilt, dirAngle, dirMag, False)

					If dirOrient >= BaselineOrient And dirOrient <= (BaselineOrient + 180) Then
						Direction = 1
					Else
						Direction = 0
					End If
				Else
					If z3 > z2 Then
						Direction = 1
					Else
						Direction = 0
					End If
				End If
		End Select

	End Sub

	'this function calculates the grid points for calculations

	Public Sub CalcGridCoordsCentered(ByRef GridX() As Double, ByRef GridY() As Double, ByRef GridZ() As Double, ByRef PtSpcLr As Single, ByRef PtSpcTb As Single, ByRef CenterX As Boolean, ByRef CenterY As Boolean, ByRef OffsetLr As Single, ByRef OffsetTb As Single)

		Call gsbCalcGridCoordsCentered(GridX, GridY, GridZ, PtSpcLr, PtSpcTb, CenterX, CenterY, OffsetLr, OffsetTb)

	End Sub

	'this function calculates the X and Y coordinates of a skewed grid based on given orientation

	Public Sub SkewedGridCoordinates(ByRef X1 As Double, ByRef Y1 As Double, ByRef Z1 As Double, ByRef X2 As Double, ByRef Y2 As Double, ByRef z2 As Double, ByRef x3 As Double, ByRef Y3 As Double, ByRef z3 As Double, ByRef x4 As Double, ByRef y4 As Double, ByRef z4 As Double, ByRef actX3 As Double, ByRef actY3 As Double, ByRef actZ3 As Double, ByRef actX4 As Double, ByRef actY4 As Double, ByRef actZ4 As Double, ByRef BaselineOrient As Single)

		' X1, Y1, X2 and Y2 are ByRef and are moved in place, so the caller's baseline endpoints
		' change as well as the act outputs.
		Dim sngDeltaXA As Single
		Dim sngDeltaYA As Single
		Dim sngActOrientA As Single
		Dim sngActOrientB As Single
		Dim sngActTiltA As Single
		Dim sngActZ_Tilt As Single
		Dim sngAngleA As Single
		Dim sngAngleB As Single
		Dim sngDeltaZA As Single
		Dim sngDeltaZB As Single

		Dim optTPA As Boolean
		Dim optTPB As Boolean

		Dim tmpOrientA As Single
		Dim tmpDeltaA As Single
		Dim dbldeltaA As Double
		Dim tmpRadius As Single
		Dim Deltax As Double

		Dim ptSame As Boolean


		'*****************************************
		'    for compatibility with other orientation routines, I changed these NE statements .... this is CORRECT !!
		'*****************************************

		If x3 = x4 And Y3 = y4 And z3 = z4 Then
			' ptSame is set only when points 3 and 4 match exactly in all three coordinates. Later
			' it stops side B being moved once side A has been moved.
			ptSame = True
		End If


		' The exact axis cases come before the ranges, and 360 falls into the first range group.
		' Angles outside 0..360 match nothing and leave every act output untouched.
		Select Case BaselineOrient
			Case 0
				' mod 06/03/13 for starter 2357
				dbldeltaA = Y3 - Y2

				'mod 11/20/08 (added ref) for starter job 3162 ... note: this fix is only part of the job, as the "input" of X1, X2, Y1, and Y2 values has to be incomplete if BaselineOrient = 0 ... in other words X1 must always be left of X2, etc.
				'mod 10/24/08 (used X3/X4 and Y3/Y4 instead of X2/X1 and Y2/Y1 which only allowed input of X2 and Y2, and X1 and Y1 were calculated
				If x3 > X2 Then
					' At 0 degrees the baseline is widened along X so it spans x3. A larger x3
					' pushes X2 out and a smaller one pulls X1 in. Only x3 is checked; x4 is not
					' read in this case.
					X2 = x3
				ElseIf x3 < X1 Then
					X1 = x3
				End If

				'mod 06/03/13 for starter 2357
				'added sign to X2 and Y2 for "actX3" and Y3 for "ActY3"
				'same thing for X1 and Y1 for "actX4" and "Y2" for "ActY4"
				actX3 = X2
				' Y2 + (Y3 - Y2) puts both far corners at Y3's offset. For example, Y2 = 5 and Y3
				' = 20 give actY3 = actY4 = 20. Both z outputs take z3, not z4.
				actY3 = Y2 + dbldeltaA
				actZ3 = z3
				actX4 = X1
				actY4 = Y2 + dbldeltaA
				actZ4 = z3

			Case 180
				dbldeltaA = Y3 - Y2
				'mod 11/20/08 (added ref) for starter job 3162 ... note: this fix is only part of the job, as the "input" of X1, X2, Y1, and Y2 values has to be incomplete if BaselineOrient = 0 ... in other words X1 must always be left of X2, etc.
				'mod 10/24/08 (used X3/X4 and Y3/Y4 instead of X2/X1 and Y2/Y1 which only allowed input of X2 and Y2, and X1 and Y1 were calculated
				If x3 < X2 Then
					X2 = x3
				ElseIf x3 > X1 Then
					X1 = x3
				End If

				'mod 06/03/13 for starter 2357
				'added sign to X2 and Y2 for "actX3" and Y3 for "ActY3"
				'same thing for X1 and Y1 for "actX4" and "Y2" for "ActY4"
				actX3 = X2
				actY3 = Y2 + dbldeltaA
				actZ3 = z3
				actX4 = X1
				actY4 = Y2 + dbldeltaA
				actZ4 = z3

			Case 90
				dbldeltaA = x3 - X2
				'mod 11/20/08 (added ref) for starter job 3162 ... note: this fix is only part of the job, as the "input" of X1, X2, Y1, and Y2 values has to be incomplete if BaselineOrient = 0 ... in other words X1 must always be left of X2, etc. 
				'mod 10/24/08 (used X3/X4 and Y3/Y4 instead of X2/X1 and Y2/Y1 which only allowed input of X2 and Y2, and X1 and Y1 were calculated
				If Y3 > Y2 Then
					Y2 = Y3
				ElseIf Y3 < Y1 Then
					Y1 = Y3
				End If
				'mod 06/03/13 for Starter 2357 (look above for explanation, this is the same).
				actX3 = X2 + dbldeltaA
				' This is the same scheme as at 0 and 180 with X and Y swapped: Y1/Y2 are widened
				' to span Y3, and the far corners sit at x3's offset.
				actY3 = Y2
				actZ3 = z3
				actX4 = X2 + dbldeltaA
				actY4 = Y1
				actZ4 = z3

			Case 270
				dbldeltaA = x3 - X2
				'mod 11/20/08 (added ref) for starter job 3162 ... note: this fix is only part of the job, as the "input" of X1, X2, Y1, and Y2 values has to be incomplete if BaselineOrient = 0 ... in other words X1 must always be left of X2, etc. 
				'mod 10/24/08 (used X3/X4 and Y3/Y4 instead of X2/X1 and Y2/Y1 which only allowed input of X2 and Y2, and X1 and Y1 were calculated
				If Y3 < Y2 Then
					Y2 = Y3
				ElseIf Y3 > Y1 Then
					Y1 = Y3
				End If

				'mod 06/03/13 for LMS-2357 (look above for explanation, this is the same).
				actX3 = X2 + dbldeltaA
				actY3 = Y2
				actZ3 = z3
				actX4 = X2 + dbldeltaA
				actY4 = Y1
				actZ4 = z3

			Case 0 To 90, 270 To 360

				' sngActZ_Tilt and sngActTiltA are overwritten by both calls. Only the orientation
				' and the last output (sngDeltaZA, sngDeltaZB) are used afterwards.
				Call CalcOrientTilt(X2, Y2, z2, x3, Y3, z3, sngActOrientA, sngActZ_Tilt, sngActTiltA, sngDeltaZA, True)

				Call CalcOrientTilt(X1, Y1, Z1, x4, y4, z4, sngActOrientB, sngActZ_Tilt, sngActTiltA, sngDeltaZB, True)

				'if orientA is > than BaselineOrient .... it is to the right

				sngAngleA = System.Math.Abs(BaselineOrient - sngActOrientA)
				' With BaselineOrient 30 and sngActOrientA 350 the difference is 320. That passes
				' the > 270 test and is folded below to 40.
				sngAngleB = System.Math.Abs(BaselineOrient - sngActOrientB)

				'if angleA < 90 then the point has to be moved right
				If sngAngleA < 90 Or sngAngleA > 270 Then

					'mod 09/13/13 for starter 2357 ... only move the point when optTPA is true
					optTPA = True

					'this caused a problem when orientA = +-1, the side length approached twice the baseline length .... added the following check (new code 07/06/06)
					If sngAngleA > 90 Then sngAngleA = 360 - sngAngleA

					' sin(90 - a) equals cos(a), so sngDeltaZA is scaled by the cosine of the
					' angle off the baseline. With sngDeltaZA 10 and a = 40, tmpRadius is about
					' 7.66. At BaselineOrient 30, X2 then moves by about 6.63 and Y2 by about
					' 3.83.
					tmpRadius = (sngDeltaZA * System.Math.Sin((90 - sngAngleA) * agiRadians))
					' The shift runs along the baseline direction (cos, sin), not across it.
					sngDeltaXA = tmpRadius * System.Math.Cos(BaselineOrient * agiRadians)
					sngDeltaYA = tmpRadius * System.Math.Sin(BaselineOrient * agiRadians)

					'note that X2 holds the side with the shortes height (or just barely greater height)
					X2 = X2 + sngDeltaXA
					Y2 = Y2 + sngDeltaYA

					actX3 = x3
					actY3 = Y3
					actZ3 = z3


				End If

				'mod 09/13/13 for starter 2357 process also when pointA was moved in the "True" condition since the point decreases or increases depending on the LumOrientAdder
				If Not optTPA Or (optTPA And Not ptSame) Then
					'if angleB is between 90 and 270 then the point has to be moved
					If sngAngleB > 90 And sngAngleB < 270 Then

						'mod 09/13/13 for starter 2357 ... only move the point when optTPB is true
						optTPB = True

						'this caused a problem when orientA = +-1, the side length approached twice the baseline length .... added the following check (new code 07/06/06)
						If sngAngleB > 90 Then sngAngleB = 360 - sngAngleB

						' This is reached only when side A was not moved or points 3 and 4 differ.
						' VB evaluates both sides of And/Or, and the test reduces to Not optTPA Or
						' Not ptSame.
						tmpRadius = (sngDeltaZB * System.Math.Sin((90 - sngAngleB) * agiRadians))
						sngDeltaXA = tmpRadius * System.Math.Cos(BaselineOrient * agiRadians)
						sngDeltaYA = tmpRadius * System.Math.Sin(BaselineOrient * agiRadians)

						X1 = X1 + sngDeltaXA
						Y1 = Y1 + sngDeltaYA

						'added 09/13/13 for starter 2357

						Call CalcOrientTilt(X1, Y1, Z1, x3, Y3, Z1, tmpOrientA, sngActZ_Tilt, sngActTiltA, tmpDeltaA, False)

						' Deltax is the offset of x3/Y3 across the baseline from X1/Y1. (-sin,
						' cos) is the baseline direction turned 90 degrees, so both far corners
						' are shifted square to the baseline. At BaselineOrient 0 with tmpDeltaA
						' 10 and tmpOrientA 30, Deltax is 5, giving actY3 = Y2 + 5 and actX3 = X2.
						Deltax = tmpDeltaA * System.Math.Sin((tmpOrientA - BaselineOrient) * agiRadians)

						actX3 = X2 + (-System.Math.Sin(BaselineOrient * agiRadians) * Deltax)
						actY3 = Y2 + (System.Math.Cos(BaselineOrient * agiRadians) * Deltax)
						actZ3 = z3
						actX4 = X1 + (-System.Math.Sin(BaselineOrient * agiRadians) * Deltax)
						actY4 = Y1 + (System.Math.Cos(BaselineOrient * agiRadians) * Deltax)
						actZ4 = z3

					End If
				End If

				'added 12/06/06 (I think this is correct)
				'in the case where tilt is set to 0 and the baselines are drawn in at 90 or 270 deg,
				'a least one of the four sets of baseline coordinates were not assigned
				If (optTPA = False And optTPB = False) Then
					' When neither side was moved, this is the only place the act outputs get set
					' for this range.
					Call CalcOrientTilt(X1, Y1, Z1, x3, Y3, Z1, tmpOrientA, sngActZ_Tilt, sngActTiltA, tmpDeltaA, False)

					Deltax = tmpDeltaA * System.Math.Sin((tmpOrientA - BaselineOrient) * agiRadians)

					actX3 = X2 + (-System.Math.Sin(BaselineOrient * agiRadians) * Deltax)
					actY3 = Y2 + (System.Math.Cos(BaselineOrient * agiRadians) * Deltax)
					actZ3 = z3
					actX4 = X1 + (-System.Math.Sin(BaselineOrient * agiRadians) * Deltax)
					actY4 = Y1 + (System.Math.Cos(BaselineOrient * agiRadians) * Deltax)
					actZ4 = z3
				End If


			' 90, 180 and 270 were taken above, so this group covers the angles strictly between
			' 90 and 270. Here side A moves only when sngAngleA < 90, and side B only when
			' sngAngleB > 90.
			Case 90 To 180, 180 To 270

				Call CalcOrientTilt(X2, Y2, z2, x3, Y3, z3, sngActOrientA, sngActZ_Tilt, sngActTiltA, sngDeltaZA, True)

				Call CalcOrientTilt(X1, Y1, Z1, x4, y4, z4, sngActOrientB, sngActZ_Tilt, sngActTiltA, sngDeltaZB, True)

				'if orientA is > than BaselineOrient .... it is to the right

				sngAngleA = System.Math.Abs(BaselineOrient - sngActOrientA)
				sngAngleB = System.Math.Abs(BaselineOrient - sngActOrientB)

				'if angleA < 90 then the point has to be moved right
				If sngAngleA < 90 Then

					'mod 09/13/13 for starter 2357 ... only move the point when optTPA is true
					optTPA = True

					'this caused a problem when orientA = +-1, the side length approached twice the baseline length .... added the following check (new code 07/06/06)
					If sngAngleA > 90 Then sngAngleA = 360 - sngAngleA



					tmpRadius = (sngDeltaZA * System.Math.Sin((90 - sngAngleA) * agiRadians))
					sngDeltaXA = tmpRadius * System.Math.Cos(BaselineOrient * agiRadians)
					sngDeltaYA = tmpRadius * System.Math.Sin(BaselineOrient * agiRadians)

					'note that X2 holds the side with the shortes height (or just barely greater height)
					X2 = X2 + sngDeltaXA
					Y2 = Y2 + sngDeltaYA

					actX3 = x3
					actY3 = Y3
					actZ3 = z3

				End If


				'mod 09/13/13 for starter 2357 process also when pointA was moved in the "True" condition since the point decreases or increases depending on the LumOrientAdder
				If Not optTPA Or (optTPA And Not ptSame) Then
					'if angleB > 90 then the point has to be moved
					If sngAngleB > 90 Then

						'mod 09/13/13 for starter 2357 ... only move the point when optTPB is true
						optTPB = True

						'this caused a problem when orientA = +-1, the side length approached twice the baseline length .... added the following check (new code 07/06/06)
						If sngAngleB > 90 Then sngAngleB = 360 - sngAngleB

						tmpRadius = (sngDeltaZB * System.Math.Sin((90 - sngAngleB) * agiRadians))
						sngDeltaXA = tmpRadius * System.Math.Cos(BaselineOrient * agiRadians)
						sngDeltaYA = tmpRadius * System.Math.Sin(BaselineOrient * agiRadians)

						X1 = X1 + sngDeltaXA
						Y1 = Y1 + sngDeltaYA

						' added 09/13/13 for starter 2357

						Call CalcOrientTilt(X1, Y1, Z1, x3, Y3, Z1, tmpOrientA, sngActZ_Tilt, sngActTiltA, tmpDeltaA, False)

						Deltax = tmpDeltaA * System.Math.Sin((tmpOrientA - BaselineOrient) * agiRadians)

						actX3 = X2 + (-System.Math.Sin(BaselineOrient * agiRadians) * Deltax)
						actY3 = Y2 + (System.Math.Cos(BaselineOrient * agiRadians) * Deltax)
						actZ3 = z3
						actX4 = X1 + (-System.Math.Sin(BaselineOrient * agiRadians) * Deltax)
						actY4 = Y1 + (System.Math.Cos(BaselineOrient * agiRadians) * Deltax)
						actZ4 = z3

					End If
				End If

				'added 12/06/06 (I think this is correct)
				'in the case where tilt is set to 0 and the baselines are drawn in at 90 or 270 deg,
				'a least one of the four sets of baseline coordinates were not assigned
				If (optTPA = False And optTPB = False) Then
					Call CalcOrientTilt(X1, Y1, Z1, x3, Y3, Z1, tmpOrientA, sngActZ_Tilt, sngActTiltA, tmpDeltaA, False)

					Deltax = tmpDeltaA * System.Math.Sin((tmpOrientA - BaselineOrient) * agiRadians)

					actX3 = X2 + (-System.Math.Sin(BaselineOrient * agiRadians) * Deltax)
					actY3 = Y2 + (System.Math.Cos(BaselineOrient * agiRadians) * Deltax)
					actZ3 = z3
					actX4 = X1 + (-System.Math.Sin(BaselineOrient * agiRadians) * Deltax)
					actY4 = Y1 + (System.Math.Cos(BaselineOrient * agiRadians) * Deltax)
					actZ4 = z3

				End If

		End Select

	End Sub

	Public Function CalcDistance(ByVal ldbX1 As Double, ByVal ldbY1 As Double, ByVal ldbZ1 As Double, ByVal ldbX2 As Double, ByVal ldbY2 As Double, ByVal ldbZ2 As Double) As Double

		Dim ldbdelx As Double
		Dim ldbdely As Double
		Dim ldbdelz As Double
		Dim ldbDistance As Double

		' The z difference is taken the other way round, which does not matter because it is
		' squared. (0,0,0) to (3,4,12) gives 13.
		ldbdelx = ldbX2 - ldbX1
		ldbdely = ldbY2 - ldbY1
		ldbdelz = ldbZ1 - ldbZ2

		ldbDistance = System.Math.Sqrt((ldbdelx * ldbdelx) + (ldbdely * ldbdely) + (ldbdelz * ldbdelz))

		CalcDistance = ldbDistance

	End Function

	Public Function CalcCUShort(ByRef RCR As Single, ByRef CeilingReflect As Single, ByRef WallReflect As Single, ByRef FloorReflect As Single, ByRef DirectRatio As Double, ByRef PercentUp As Single, ByRef PercentDown As Single) As Single
		Return gfnCalcCUShort(RCR, CeilingReflect, WallReflect, FloorReflect, DirectRatio, PercentUp, PercentDown)
	End Function

	'THIS FUNCTION RETRIEVES AND RETURNS THE LUMINAIRE LUMINANCE
	Public Sub LuminaireLuminanceData(ByRef LumUnits As Short, ByRef ActLumWidth As Single, ByRef ActLumLength As Single, ByRef ActLumHeight As Single, ByRef LDType As Short, ByRef LumData(,) As Single)

		' LumData is redimensioned 3 by 5 and filled 1-based, so row 0 and column 0 stay 0. Rows
		' are face angles 0, 45 and 90; columns are tilts 45 to 85 in steps of 10.
		Dim ActWidth As Single
		Dim ActLength As Single
		Dim ActHeight As Single
		Dim ActLum As Single

		Dim LumArea As Single

		Dim VertAngles(3) As Single
		Dim VertRelAngle As Short
		Dim RealVertAngle As Single
		Dim HorAngles(5) As Single
		Dim HorRelAngle As Short

		Dim cosRHR As Double
		Dim sinRHR As Double

		ActWidth = ActLumWidth
		ActLength = ActLumLength
		ActHeight = ActLumHeight
		ReDim LumData(3, 5)

		'determine the luminaire shape ...
		'Note: the LumWidth, LumLength, and LumHeight values are passed in as absolute values
		'if they are set to a negative number, it means that they are a secondary point somewhere along the primary radius
		'ie. a negative width means that the secondary point is somewhere along the primary width
		LDType = 0
		' The tests run in order and the first match wins. Any positive width with positive length
		' becomes 2 or 3, and a negative width with positive length becomes 12 when the height is
		' negative and 11 otherwise. LDType stays 0 when nothing matches.
		If ActWidth = 0 And ActLength = 0 And ActHeight = 0 Then
			'point source
			LDType = 1

		ElseIf ActWidth > 0 And ActLength > 0 Then
			If ActHeight > 0 Then
				'rectangular
				LDType = 3
			Else
				'rectangular with no height
				LDType = 2
			End If
		ElseIf ActWidth > 0 And ActLength = 0 And ActHeight > 0 Then
			'vertical cylinder
			LDType = 9
		ElseIf ActWidth < 0 And (ActLength = 0 Or ActLength = ActWidth) And ActHeight = 0 Then
			'disk source
			LDType = 4
		ElseIf ActWidth < 0 And (ActLength = 0 Or ActLength = ActWidth) And ActHeight < 0 And Not (ActLength = 0 And ActHeight = ActWidth) Then
			'sphere
			LDType = 6
		ElseIf ActWidth < 0 And (ActLength = 0 Or ActLength = ActWidth) And ActHeight > 0 Then
			'cylinder
			LDType = 5
		ElseIf (ActWidth = 0 Or ActWidth = ActHeight) And ActLength > 0 And ActHeight < 0 Then
			'negative cylinder 'the height always equals the radius (dia = height)
			LDType = 8
		ElseIf ActWidth > 0 And (ActLength = 0 Or ActLength = ActHeight) And ActHeight < 0 Then
			'negative vertical cylinder (dish) 
			LDType = 10
		ElseIf ActWidth < 0 And ActLength > 0 And ActHeight >= 0 Then
			'rectangular with cylindrical ends
			LDType = 11
		ElseIf ActWidth > 0 And ActLength < 0 And ActHeight >= 0 Then
			'rectangular with cylindrical ends (same deal but assigned incorrectly)
			LDType = 11
		ElseIf ActWidth < 0 And ActLength > 0 And ActHeight < 0 Then
			'rectangular with cylindrical ends
			LDType = 12
		ElseIf ActWidth > 0 And ActLength < 0 And ActHeight < 0 Then
			'rectangular with cylindrical ends (same deal but assigned incorrectly)
			LDType = 12
		ElseIf ActWidth < 0 And ActLength = 0 And ActHeight = ActWidth Then
			LDType = 7
		End If

		' Signs matter only for the shape test above, so Abs must come after it. Any LumUnits
		' other than 1 is treated as metres. 0.5 m becomes 0.5 * 3.28 * 12 = 19.68 inches.
		If LumUnits = 1 Then
			'convert the feet to inches
			ActLength = System.Math.Abs(ActLength * 12)
			ActWidth = System.Math.Abs(ActWidth * 12)
			ActHeight = System.Math.Abs(ActHeight * 12)
		Else
			'convert meters to inches
			ActLength = CSng(System.Math.Abs(ActLength * 3.28 * 12))
			ActWidth = CSng(System.Math.Abs(ActWidth * 3.28 * 12))
			ActHeight = CSng(System.Math.Abs(ActHeight * 3.28 * 12))
		End If

		'now calulate the LumData array
		'there will three arrays each relating to side(face): side(face) a is vert. , side(face) b is horizontal, side(face) c is angled away from the origin

		'load up the VertAngles() with the right relative angles for the three faces
		VertAngles(1) = 0
		VertAngles(2) = 45
		VertAngles(3) = 90

		'load up the HorAngles() with the right relative angles for the five curves
		HorAngles(1) = 45
		HorAngles(2) = 55
		HorAngles(3) = 65
		HorAngles(4) = 75
		HorAngles(5) = 85


		'this is assigned so that the subroutine knows what kind/shape of luminaire to calculate
		' note that all sizes are in "inches"

		For VertRelAngle = 1 To 3
			RealVertAngle = VertAngles(VertRelAngle)
			cosRHR = Math.Cos(RealVertAngle * agiRadians)
			sinRHR = Math.Sin(RealVertAngle * agiRadians)

			For HorRelAngle = 1 To 5

				Dim RealTiltAngle As Single

				Dim XD As Double
				Dim YD As Double

				RealTiltAngle = HorAngles(HorRelAngle)
				XD = Math.Cos(RealTiltAngle * agiRadians)
				YD = Math.Sin(RealTiltAngle * agiRadians)

				' Types 0 and 1 match no case, so LumArea keeps its starting 0 and the table stays
				' zero. Areas are projected square inches: XD (cos of tilt) scales horizontal
				' faces, YD (sin of tilt) vertical ones, and sinRHR/cosRHR split between the side
				' faces.
				Select Case LDType
					Case 2 'rectangle
						LumArea = ActLength * ActWidth * XD

					Case 3 'rectangular solid

						' Take length 48, width 12, height 6, tilt 45 and face 0. This gives 407.3
						' + 0 + 50.9, about 458.2 square inches.
						LumArea = (ActLength * ActWidth * XD) + (ActLength * ActHeight * YD * sinRHR) + (ActWidth * ActHeight * YD * cosRHR)

					Case 9 'cylinder (z axis)

						LumArea = (ActWidth * ActHeight * YD * sinRHR)

					Case 4 'disk source

						ActLum = ActWidth / 2
						LumArea = (PiValue * (ActLum * ActLum) * XD)

					Case 6
						'sphere

						ActLum = (ActWidth / 2)
						' A sphere shows the same projected area from every direction, so this
						' cell value does not depend on either angle.
						LumArea = (PiValue * (ActLum * ActLum))

					Case 5 'cylinder face (simple solid)

						ActLum = (ActWidth / 2)
						LumArea = (PiValue * (ActLum * ActLum) * XD) + (2 * ActLum * ActHeight * YD)

					Case 7, 8 'cylinder sides ... 7 for a vertical cylinder
						ActLum = (ActHeight / 2)
						LumArea = (2 * ActLum * ActLength * sinRHR) + (PiValue * (ActLum * ActLum) * YD * cosRHR)


					Case 10 'negative cylinder (dish)
						ActLum = ActHeight / 2
						LumArea = (2 * ActLum * ActWidth * cosRHR) + (PiValue * (ActLum * ActLum) * YD * sinRHR)


					Case 11 'elliptical disk ... no world report
						LumArea = (PiValue * ActLength * ActWidth * XD) + (ActLength * ActHeight * YD)

					Case 12 'elliptical cylinder (diameter is LumGlobe)
						LumArea = PiValue * ActLength * ActWidth

				End Select

				'mod for compatibility ... no area divide when the area is zero
				If LumArea > 0 Then
					' Skipping zero area avoids a division by zero and leaves that cell at 0.
					' gfnCandelaValue is passed the tilt first and the face angle second.
					LumData(VertRelAngle, HorRelAngle) = CSng(gfnCandelaValue(RealTiltAngle, RealVertAngle) * 452 / LumArea)
				End If

			Next

		Next

		'now put in this cs mod  for the conversion from watts to lumen per meter squared brightness

		'PC Lumens = Lum/Wt / (0.0929 * pi)'

		For VertRelAngle = 1 To 3
			For HorRelAngle = 1 To 5
				' This second pass runs over every cell after the 452 factor, so each stored value
				' carries both factors.
				LumData(VertRelAngle, HorRelAngle) = gfnRoundOverloadS(CSng(LumData(VertRelAngle, HorRelAngle) * 3.426), 0)
			Next
		Next


	End Sub

	Public Sub PhotometricDataRetrieve(ByRef PhotoType As Short, ByRef NumberofVertAngles As Short, ByRef NumberofHorAngles As Short, ByRef VertAngles() As Single, ByRef HorAngles() As Single, ByRef Candela(,) As Double)

		Dim VertIndex As Short
		Dim HorIndex As Short

		' This copies the loaded globals into the caller's arrays, sized to the counts and filled
		' from index 1. Candela is indexed horizontal first, then vertical, as gdbCandela is. The
		' globals must hold at least that many entries. With a count of 0 the loops do not run.
		PhotoType = ginPhotoType

		NumberofVertAngles = ginNumberofVertAngles
		NumberofHorAngles = ginNumberofHorAngles

		'load up the 1-based VertAngles array with the GLOBAL VertAngles
		ReDim VertAngles(ginNumberofVertAngles)
		For VertIndex = 1 To ginNumberofVertAngles
			VertAngles(VertIndex) = gsnVertAngles(VertIndex)
		Next

		'load up the 1-based HorAngles array with the GLOBAL HorAngles
		ReDim HorAngles(ginNumberofHorAngles)
		' VertIndex is reused here as the counter over the horizontal angles.
		For VertIndex = 1 To ginNumberofHorAngles
			HorAngles(VertIndex) = gsnHorAngles(VertIndex)
		Next

		'load up the 1-based Candela array with the GLOBAL Candela
		ReDim Candela(ginNumberofHorAngles, ginNumberofVertAngles)
		For HorIndex = 1 To ginNumberofHorAngles
			For VertIndex = 1 To ginNumberofVertAngles
				Candela(HorIndex, VertIndex) = gdbCandela(HorIndex, VertIndex)
			Next
		Next


	End Sub

	Public Sub CalcZonalLumensRoad(ByRef CUHS() As Single, ByRef CUSS() As Single, ByRef CUIncr() As Single, ByRef TotalLumensSSDown As Single, ByRef TotalLumensSSUp As Single, ByRef TotalLumensHSDown As Single, ByRef TotalLumensHSUp As Single)
		Call gsbCalcZonalLumensRoad(CUHS, CUSS, CUIncr, TotalLumensSSDown, TotalLumensSSUp, TotalLumensHSDown, TotalLumensHSUp)
	End Sub

	Public Sub CalcZonalLumensFlood(ByRef BeamLumens As Single, ByRef FieldLumens As Single, ByRef TotalLumens As Single, ByRef TotalLumensArray(,) As Single, ByRef TotalLumensArrayField(,) As Boolean, ByRef AxialHorAngleNo As Short, ByRef AxialVertAngleNo As Short)
		Call gsbCalcZonalLumensFlood(BeamLumens, FieldLumens, TotalLumens, TotalLumensArray, TotalLumensArrayField, AxialHorAngleNo, AxialVertAngleNo)
	End Sub

	Public Sub IsoContourTypeB(ByRef IllVal(,) As Single)
		Call gsbIsoContourTypeB(IllVal)
	End Sub

	Public Sub ConvertPhotoData(ByRef ConvertType As Short, ByRef HorConvert As String, ByRef VertConvert As String, Optional ByRef LumOrientAdder As Single = 0, Optional ByRef LumTiltAdder As Single = 0, Optional ByRef LumRollAdder As Single = 0, Optional ByRef LumSpinAdder As Single = 0)
		' The arguments are passed on in a different order: HorConvert and VertConvert come before
		' ConvertType.
		Call gsbConvertPhotoFile(HorConvert, VertConvert, ConvertType, LumOrientAdder, LumTiltAdder, LumRollAdder, LumSpinAdder)
	End Sub

	Public Function CalcAngleBetween(ByRef ObsX As Double, ByRef ObsY As Double, ByRef ObsZ As Double, ByRef PtX As Double, ByRef PtY As Double, ByRef PtZ As Double, ByRef LumX As Double, ByRef LumY As Double, ByRef LumZ As Double) As Double
		CalcAngleBetween = gfnAngleBetween(ObsX, ObsY, ObsZ, PtX, PtY, PtZ, LumX, LumY, LumZ)
	End Function

	Public Function LoadRTable(ByRef RTableFolder As String, ByRef RTable As String, ByRef ActQVal As Single) As Boolean
		Dim LoadFile As String
		Dim Deleteflag As Short

		Dim TmpRVal As Single
		Dim TmpURCVal As Single
		Dim TmpQVal As Double

		Dim intLoopCtr As Integer

		'********************
		' chop the name at the first space, append the rtb extension
		'********************
		LoadFile = RTable

		' Every character, including the last, is checked, and the name is cut at the first space.
		' "R3 dry" becomes "R3" and then RTableFolder & "R3.rtb". No separator is added, so
		' RTableFolder must already end with one.
		intLoopCtr = 0
		Do
			intLoopCtr = intLoopCtr + 1
			If Mid(LoadFile, intLoopCtr, 1) = " " Then
				LoadFile = Left(LoadFile, intLoopCtr - 1)
				Exit Do
			End If
		Loop Until intLoopCtr >= Len(LoadFile)
		LoadFile = RTableFolder & LoadFile & ".rtb"

		'********************
		'load the R table using the byref variables
		'********************
		Deleteflag = 0
		' Deleteflag is the only result read back; a nonzero value makes the function return
		' False. The temporary R, URC and Q values are discarded.
		Call gsbRValue(Deleteflag, TmpRVal, TmpURCVal, TmpQVal, LoadFile, ActQVal)

		'******************************************************
		' apparently all is well ... return (I think) ****
		'******************************************************
		If Deleteflag <> 0 Then
			LoadRTable = False
			Exit Function
		End If

		LoadRTable = True

	End Function

	Public Function CalcZoneIntensity(ByRef Exitance As Double, ByRef ZoneSize As Double, ByRef ZoneX As Double, ByRef ZoneY As Double, ByRef ZoneZ As Double, ByRef PtX As Double, ByRef PtY As Double, ByRef PtZ As Double, ByRef ZoneNx As Double, ByRef ZoneNy As Double, ByRef ZoneNz As Double) As Double

		Dim MeasuredAngle As Double

		MeasuredAngle = gfnAngleBetween(ZoneX, ZoneY, ZoneZ, PtX, PtY, PtZ, ZoneNx, ZoneNy, ZoneNz)

		' This is intensity = Exitance / pi * ZoneSize^2 * cos(angle), with the angle in degrees.
		' Exitance 100, ZoneSize 2 and an angle of 60 give about 63.66. Beyond 90 degrees the
		' cosine goes negative, and so does the result.
		CalcZoneIntensity = (Exitance / PiValue) * (ZoneSize * ZoneSize) * System.Math.Cos(MeasuredAngle * agiRadians)

	End Function

	Public Function CalcPtxPtNoCosCorrection(ByRef PtX As Double, ByRef PtY As Double, ByRef PtZ As Double, ByRef MtrOrient As Single, ByRef MtrTilt As Single, Optional ByRef CandelaValue As Double = 0, Optional ByRef CdValSet As Boolean = False, Optional ByRef NoRounding As Boolean = False) As Single
		Return gfnCalcPtxPtNoCosCorrection(PtX, PtY, PtZ, MtrOrient, MtrTilt, CandelaValue, CdValSet, NoRounding)
	End Function

	Public Function CalcPtxPtHemiIllum(ByRef PtX As Double, ByRef PtY As Double, ByRef PtZ As Double, ByRef MtrOrient As Single, ByRef MtrTilt As Single, Optional ByRef CandelaValue As Double = 0, Optional ByRef CdValSet As Boolean = False, Optional ByRef NoRounding As Boolean = False) As Single
		Return gfnCalcPtxPtHemiIllum(PtX, PtY, PtZ, MtrOrient, MtrTilt, CandelaValue, CdValSet, NoRounding)
	End Function

End Class
