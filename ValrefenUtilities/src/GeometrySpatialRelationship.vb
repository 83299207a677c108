''' <summary>
''' Stores a collection of spatial comparison results between two spatial objects.
''' </summary>
''' <typeparam name="Ta">Type of the first object.</typeparam>
''' <typeparam name="Tb">Type of the second object.</typeparam>
Public Class GeometrySpatialRelationship(Of Ta, Tb)
	''' <summary>
	''' Only the constructor assigns these fields and no member writes them afterwards, so a
	''' relationship is fixed once created.
	''' </summary>
	Private _GeometryA As Ta
	Private _GeometryB As Tb

	Private _Equivalent As Boolean
	Private _Disjoint As Boolean
	Private _Intersects As Boolean
	Private _Touches As Boolean
	Private _Crosses As Boolean
	Private _Within As Boolean
	Private _Contains As Boolean
	Private _Overlaps As Boolean
	Private _Covers As Boolean
	Private _CoveredBy As Boolean

	''' <summary>
	''' Flags are stored exactly as passed. Nothing here derives one from another or checks that
	''' pairs such as Disjoint and Intersects agree, so callers must supply a consistent set.
	''' </summary>
	Public Sub New(geometryA As Ta, geometryB As Tb, equivalent As Boolean,
				   disjoint As Boolean, intersects As Boolean, touches As Boolean,
				   crosses As Boolean, within As Boolean, contains As Boolean,
				   overlaps As Boolean, covers As Boolean, coveredBy As Boolean)
		Me._GeometryA = geometryA
		Me._GeometryB = geometryB

		' All ten flags are Boolean, so arguments passed in the wrong order still compile and
		' silently report the wrong relationship. Keep the parameter order and these
		' assignments aligned.
		Me._Equivalent = equivalent
		Me._Disjoint = disjoint
		Me._Intersects = intersects
		Me._Touches = touches
		Me._Crosses = crosses
		Me._Within = within
		Me._Contains = contains
		Me._Overlaps = overlaps
		Me._Covers = covers
		Me._CoveredBy = coveredBy
	End Sub

	Public ReadOnly Property GeometryA As Ta
		Get
			Return _GeometryA
		End Get
	End Property

	Public ReadOnly Property GeometryB As Tb
		Get
			Return _GeometryB
		End Get
	End Property

	''' <summary>
	''' Tests whether two geometries are topologically equivalent.
	''' </summary>
	Public ReadOnly Property Equivalent As Boolean
		Get
			Return _Equivalent
		End Get
	End Property

	''' <summary>
	''' Tests whether a geometry has no points in common with an other.
	''' </summary>
	Public ReadOnly Property Disjoint As Boolean
		Get
			Return _Disjoint
		End Get
	End Property

	''' <summary>
	''' Tests whether a geometry intersects another.
	''' </summary>
	Public ReadOnly Property Intersects As Boolean
		Get
			Return _Intersects
		End Get
	End Property

	''' <summary>
	''' Tests whether a geometry touches another, i.e. only the boundary, not the interior of the geometries occupies the same space.
	''' </summary>
	Public ReadOnly Property Touches As Boolean
		Get
			Return _Touches
		End Get
	End Property

	''' <summary>
	''' Tests whether a geometry crosses another.
	''' </summary>
	Public ReadOnly Property Crosses As Boolean
		Get
			Return _Crosses
		End Get
	End Property

	''' <summary>
	''' Tests whether a geometry is within another.
	''' </summary>
	Public ReadOnly Property Within As Boolean
		Get
			Return _Within
		End Get
	End Property

	''' <summary>
	''' Tests whether a geometry contains another.
	''' </summary>
	Public ReadOnly Property Contains As Boolean
		Get
			Return _Contains
		End Get
	End Property

	''' <summary>
	''' Test whether two geometries overlap.
	''' i.e. Geometries have some but not all points in common.
	''' </summary>
	Public ReadOnly Property Overlaps As Boolean
		Get
			Return _Overlaps
		End Get
	End Property

	''' <summary>
	''' Tests whether a geometry covers another.
	''' </summary>
	Public ReadOnly Property Covers As Boolean
		Get
			Return _Covers
		End Get
	End Property

	''' <summary>
	''' Tests whether a geometry is covered by another.
	''' </summary>
	Public ReadOnly Property CoveredBy As Boolean
		Get
			Return _CoveredBy
		End Get
	End Property

End Class
