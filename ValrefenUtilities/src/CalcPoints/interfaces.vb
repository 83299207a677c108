' Declares the contracts for calculation points: an entity that owns point sets and their
' calculation state, points and point sets that a Transform3 can move, optional value and
' direction capabilities for points, and the parameters of a grid laid out in a U/V plane.
' ICalcPointSet is generic over its point type, which is constrained to ICalcPoint, so code
' holding a set can call Transform on each of its points. Meter aiming is described with two
' different enums: the entity uses CalcGridMeterAiming and the set uses CalcPointMeterAiming.
Imports C5

Namespace CalcPoints
	Public Interface ICalcPointsEntity
		Property Enabled As Boolean
		Property Name() As String
		Property Id As String
		Property Metric As CalcPointsMetric	' this is here because it may be needed without the actual points

		''' <summary>
		''' Status, calculation time and point set each come in a plain, a Default and an Emergency
		''' form, alongside Mode, whose type CalcPointsMode has only the values Default and
		''' Emergency.
		''' </summary>
		Property Mode As CalcPointsMode
		Property Status As CalcPointsStatus
		Property DefaultStatus As CalcPointsStatus
		Property EmergencyStatus As CalcPointsStatus

		Property CalculatedUtc As Nullable(Of DateTime)
		Property DefaultCalculatedUtc As Nullable(Of Date)
		Property EmergencyCalculatedUtc As Nullable(Of Date)
		''' <summary>
		''' Unlike the three UTC times above it, this local time is read-only and cannot be
		''' assigned.
		''' </summary>
		ReadOnly Property CalculatedLocal As Nullable(Of DateTime)

		Property CalcPoints As CalcPointSet
		Property DefaultCalcPoints As CalcPointSet
		Property EmergencyCalcPoints As CalcPointSet

        ''' <summary>
        ''' Returns summary statistics of this object.
        ''' </summary>
        Function Statistics() As CalcPointsStatistics

        '' Region: Calculation Grid Parameters
        Property MeterAiming As CalcGridMeterAiming

        Property MeterOrient As Double
        Property MeterTilt As Double

        Property MeterDirectionEnabled As Boolean
        Property MeterDirectionReadOnly As Boolean

        Property MeterAimingPointX As Double
        Property MeterAimingPointY As Double
        Property MeterAimingPointZ As Double

        Property MeterAimingPointEnabled As Boolean

        ReadOnly Property TextSize As Double
        ReadOnly Property TextOrientation As OrientTiltRollSpin
    End Interface

    Public Interface ICalcPoint
		Property Position() As Vector3
		Sub Transform(ByVal transformation As Transform3)
	End Interface

	Public Interface ICalcPointSet(Of TPoint As ICalcPoint)
		Property Name() As String
		Property Id() As String
		Property Points() As List(Of TPoint)
		Property Metric() As CalcPointsMetric
		Property MeterAiming() As CalcPointMeterAiming
		Property MeterDirection() As Vector3
		Property MeterAimingPoint() As Vector3

		Sub Transform(ByVal transformation As Transform3)
	End Interface

	''' <summary>
	''' ISingleValue, IMultiValue and IDirectional are separate interfaces, so a point type can
	''' implement only the capabilities it carries.
	''' </summary>
	Public Interface ISingleValue
		Property Value() As Double
	End Interface

	Public Interface IMultiValue
		Property Values() As ValuesList
	End Interface

	Public Interface IDirectional
		Property Direction() As Vector3
	End Interface

	Public Interface ICalcPointsUV
		Property Origin() As Vector3
		Property DirectionU() As Vector3
		Property DirectionV() As Vector3
		ReadOnly Property Normal() As Vector3

		Property SpacingU() As Double
		Property SpacingV() As Double
		Property SpacingLocked() As Boolean

		Property OffsetU() As Double
		Property OffsetV() As Double
		Property GridOffset() As Double
		Property BoundaryOffset() As Double
		Property Rotation() As Double

		Property Center() As Boolean
		Property IncludePointsInHoles() As Boolean
		Property IncludePointsOnBoundaries() As Boolean
	End Interface
End Namespace
