Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports GeoAPI.Geometries

''' <summary>
''' A 3D surface region defined by Surfaces.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)>
<DataContract(Namespace:="")>
Partial Public Class Region3

#Region "Private Fields"

	''' <summary>
	''' The field is WithEvents so that adding or removing surfaces raises CollectionChanged, which
	''' clears every cached value below.
	''' </summary>
	<DataMember(Name:="Surfaces")>
	Private WithEvents _Surfaces As C5.ArrayList(Of Surface3)

	''' <summary>
	''' This is kept across Invalidate. Once set or computed it is not recalculated when surfaces
	''' are added or removed. Reverse and Transform update it in place instead.
	''' </summary>
	Private _UnitNormal As Vector3
	Private _Minimum As Vector3
	Private _Maximum As Vector3
	Private _Extents As Vector3
	Private _Area As Double?

	Private _Boundaries As Region3
	Private _Openings As Region3

	Private _MultiPolygon As IMultiPolygon
	Private _MultiLineString As IMultiLineString
#End Region

#Region "Constructors"

	Sub New()
		Me._Surfaces = New C5.ArrayList(Of Surface3)
	End Sub

	''' <summary>
	''' Construct a region from a unit normal. 
	''' </summary>
	Sub New(ByVal unitNormal As Vector3)
		Me._Surfaces = New C5.ArrayList(Of Surface3)
		Me.UnitNormal = unitNormal
	End Sub

	''' <summary>
	''' Construct from surface.
	''' </summary>
	Sub New(ByVal surface As Surface3)
		Me._Surfaces = New C5.ArrayList(Of Surface3)
		Me._Surfaces.Add(surface)
		Me.UnitNormal = surface.Boundary.UnitNormal
	End Sub

	''' <summary>
	''' Construct from surfaces 
	''' </summary>
	Sub New(ByVal surfaces As IEnumerable(Of Surface3))
		Me._Surfaces = New C5.ArrayList(Of Surface3)
		For Each surface In surfaces
			Me._Surfaces.Add(surface)
		Next
	End Sub

	''' <summary>
	''' Construct from surfaces given unit normal. 
	''' </summary>
	Sub New(ByVal surfaces As IEnumerable(Of Surface3), unitNormal As Vector3)
		Me._Surfaces = New C5.ArrayList(Of Surface3)
		For Each surface In surfaces
			Me._Surfaces.Add(surface)
		Next
		Me.UnitNormal = unitNormal
	End Sub

	''' <summary>
	''' Copy constructor.
	''' </summary>
	Sub New(ByVal region As Region3)
		Me._Surfaces = New C5.ArrayList(Of Surface3)
		If region Is Nothing Then Return
		For Each surface In region.Surfaces
			Me._Surfaces.Add(New Surface3(surface))
		Next
		Me.UnitNormal = region.UnitNormal
	End Sub

#End Region

#Region "Properties"

	''' <summary>
	''' The list of surface in this region.
	''' </summary>
	Public Property Surfaces As IList(Of Surface3)
		Get
			' This returns the live collection, so edits made through it raise CollectionChanged.
			' Changing a Surface3 object directly raises nothing, so the caches stay stale until
			' Invalidate runs.
			Return Me._Surfaces
		End Get
		Set(value As IList(Of Surface3))
			Me._Surfaces.Clear()
			For Each surface In value
				Me._Surfaces.Add(surface)
			Next
		End Set
	End Property

	<DataMember()>
	Public Property UnitNormal As Vector3
		Get
			' Nothing means not yet known. For an empty region it stays Nothing, and every read
			' tries again.
			If Me._UnitNormal Is Nothing Then
				Me._UnitNormal = Me.CalculateUnitNormal
			End If
			Return Me._UnitNormal
		End Get
		Set(value As Vector3)
			' The setter keeps its own normalized instance instead of holding the caller's vector.
			Me._UnitNormal = If(value Is Nothing, Nothing, New Vector3(value))
			If Me._UnitNormal IsNot Nothing Then
				Me._UnitNormal.Normalize()
			End If
		End Set
	End Property

	''' <summary>
	''' Calculate unit normal vector from the surfaces.
	''' </summary>
	Public Function CalculateUnitNormal() As Vector3
		If Me.Surfaces.Count = 0 Then Return Nothing
		' The largest surface sets the normal. Because the test is strict, ties keep the earlier
		' one: with areas 5, 8 and 8, the second surface wins.
		Dim result = Me.Surfaces.Aggregate(Function(current, x) If(x.Area > current.Area, x, current))
		Return result.Boundary.UnitNormal
	End Function

	''' <summary>
	''' Returns false when the surfaces' unit normals are not homogeneous. 
	''' </summary>
	Public Function ValidateUnitNormal() As Boolean
		' The first surface whose normal equals the region normal, or its opposite, decides the
		' region normal. The result is True only if every surface has that normal.
		If Me.Surfaces.Count > 0 Then
			For Each surface In Me.Surfaces
				If surface.Boundary.UnitNormal = Me.UnitNormal Then Return Me.Surfaces.All(Function(x) x.Boundary.UnitNormal = Me.UnitNormal)
				If surface.Boundary.UnitNormal = -Me.UnitNormal Then
					' This flips the region normal in place. The surfaces themselves are not
					' reversed.
					Me.UnitNormal.Reverse()
					Return Me.Surfaces.All(Function(x) x.Boundary.UnitNormal = Me.UnitNormal)
				End If
			Next
			' No surface matched, so the normal is reset from the largest surface, but the result
			' still reports a mismatch.
			Me.UnitNormal = Me.CalculateUnitNormal
			Return False
		End If
		Return False
	End Function

	Public ReadOnly Property Minimum As Vector3
		Get
			If Me._Minimum Is Nothing Then
				Me._Minimum = Me.CalculateMinimum()
			End If
			Return Me._Minimum
		End Get
	End Property
	''' <summary>
	''' The minimum is taken per axis, so the point need not be a vertex. Polygon minimums (0,5,1)
	''' and (3,2,4) give (0,2,1). The result is Nothing when there are no polygons.
	''' </summary>
	Private Function CalculateMinimum() As Vector3
		Dim result As Vector3 = Nothing
		If Me.Surfaces IsNot Nothing Then
			For Each surface In Me.Surfaces
				For Each polygon In surface.Polygons
					Dim minimum = polygon.Minimum
					If result Is Nothing Then
						' The first minimum is copied so that the Math.Min updates below never
						' change the polygon's own vector.
						result = New Vector3(minimum)
					Else
						result.X = Math.Min(result.X, minimum.X)
						result.Y = Math.Min(result.Y, minimum.Y)
						result.Z = Math.Min(result.Z, minimum.Z)
					End If
				Next
			Next
		End If
		Return result
	End Function

	Public ReadOnly Property Maximum As Vector3
		Get
			If Me._Maximum Is Nothing Then
				Me._Maximum = Me.CalculateMaximum()
			End If
			Return Me._Maximum
		End Get
	End Property

	Private Function CalculateMaximum() As Vector3
		Dim result As Vector3 = Nothing
		If Me.Surfaces IsNot Nothing Then
			For Each surface In Me.Surfaces
				For Each polygon In surface.Polygons
					Dim maximum = polygon.Maximum
					If result Is Nothing Then
						result = New Vector3(maximum)
					Else
						result.X = Math.Max(result.X, maximum.X)
						result.Y = Math.Max(result.Y, maximum.Y)
						result.Z = Math.Max(result.Z, maximum.Z)
					End If
				Next
			Next
		End If
		Return result
	End Function

	Public ReadOnly Property Extents As Vector3
		Get
			If Me._Extents Is Nothing Then
				Me._Extents = Me.Maximum - Me.Minimum
			End If
			Return Me._Extents
		End Get
	End Property

	''' <summary>
	''' Retrieves the 2D area of this surface.
	''' </summary>
	Public ReadOnly Property Area As Double
		Get
			If Not Me._Area.HasValue Then Me.CalculateArea()
			' This relies on CalculateArea having filled _Area. CDbl on an empty Nullable throws.
			Return CDbl(Me._Area)
		End Get
	End Property

	''' <summary>
	''' Returns the list of boundaries for every surface in this region, excluding openings.
	''' </summary>
	Public ReadOnly Property Boundaries As Region3
		Get
			' Each boundary becomes its own surface with no openings.
			If Me._Boundaries Is Nothing Then
				Me._Boundaries = New Region3()
				For Each surface In Me.Surfaces
					Me._Boundaries.Surfaces.Add(New Surface3(surface.Boundary))
				Next
			End If
			Return Me._Boundaries
		End Get
	End Property

	''' <summary>
	''' Returns the list of openings, in all surfaces.
	''' </summary>
	Public ReadOnly Property Openings As Region3
		Get
			If Me._Openings Is Nothing Then
				Me._Openings = New Region3()
				For Each surface In Me.Surfaces
					For Each polygon In surface.Openings
						' Each opening becomes a separate surface in the result.
						Me._Openings.Surfaces.Add(New Surface3(polygon))
					Next
				Next
			End If
			Return Me._Openings
		End Get
	End Property

	Public ReadOnly Property MultiPolygon As IMultiPolygon
		Get
			If Me._MultiPolygon Is Nothing Then
				' The geometry is built once from the current surfaces and reused until Invalidate
				' runs.
				Me._MultiPolygon = NetTopologySuite.CreateNtsMultiPolygonFromValrefenRegion(Me)
			End If
			Return Me._MultiPolygon
		End Get
	End Property

	Public ReadOnly Property MultiLineString As IMultiLineString
		Get
			If Me._MultiLineString Is Nothing Then
				Me._MultiLineString = NetTopologySuite.CreateNtsMultiLineStringFromValrefenRegion(Me)
			End If
			Return Me._MultiLineString
		End Get
	End Property

#End Region

#Region "Non-Static Functions"

	''' <summary>
	''' If the normal was never computed, it stays Nothing and is later derived from the reversed
	''' surfaces.
	''' </summary>
	Public Sub Reverse()
		For Each surface In Me._Surfaces
			surface.Reverse()
		Next
		If Me._UnitNormal IsNot Nothing Then
			Me._UnitNormal.Reverse()
		End If
		Me.Invalidate()
	End Sub

	''' <summary>
	''' Transform in place.
	''' </summary>
	Public Sub Transform(ByVal transformation As Transform3)
		For Each surface In Me._Surfaces
			surface.Transform(transformation)
		Next
		If Me._UnitNormal IsNot Nothing Then
			Me._UnitNormal.Transform(transformation, True, False)
			' The transform may scale, so the normal is normalized again afterwards.
			Me._UnitNormal.Normalize()
		End If
		Me.Invalidate()
	End Sub

	''' <summary>
	''' The result is true if any one surface holds the point. An empty region always gives false.
	''' </summary>
	Function PointIsInside(ByVal p As Vector3, onEdgeIsInside As Boolean, evaluateOpenings As Boolean) As Boolean
		For Each surface In Me._Surfaces
			Dim result = surface.PointIsInside(p, onEdgeIsInside, evaluateOpenings)
			If result Then Return True
		Next
		Return False
	End Function

	''' <summary>
	''' Check for self intersecting surfaces and remove openings which lie outside of their surfaces' boundary.
	''' Self intersecting surfaces are removed. 
	''' </summary>
	Public Sub Clean()
		' Invalid surfaces are collected first and removed afterwards, because removing them
		' inside the For Each would break the enumeration.
		Dim invalid As New List(Of Surface3)
		For Each surface In Me.Surfaces
			If surface.Boundary.IsValid Then
				surface.RemoveInvalidOpenings()
			Else
				invalid.Add(surface)
			End If
		Next

		For Each surface In invalid
			Me.Surfaces.Remove(surface)
		Next

		' This is still needed after the removals, because RemoveInvalidOpenings changes surfaces
		' in place without raising CollectionChanged.
		Me.Invalidate()
	End Sub

	Public Function IsValid() As Boolean
		Return Me.MultiPolygon.IsValid
	End Function

#End Region

#Region "Static Functions"

	''' <summary>
	''' _UnitNormal is deliberately left out here. See its field.
	''' </summary>
	Private Sub Invalidate()
		Me._Minimum = Nothing
		Me._Maximum = Nothing
		Me._Extents = Nothing
		Me._Area = Nothing
		Me._Boundaries = Nothing
		Me._Openings = Nothing
		Me._MultiPolygon = Nothing
		Me._MultiLineString = Nothing
	End Sub

	Private Sub _Surfaces_CollectionChanged(sender As Object) Handles _Surfaces.CollectionChanged
		Me.Invalidate()
	End Sub

	Public Function Merge(surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries As Boolean) As Region3
		Return Merge(Me, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries)
	End Function

	Public Function Merge(ByVal region As Region3, ByVal operation As SurfaceBooleanOperation) As Region3
		Return Merge(Me, region, operation)
	End Function

	''' <summary>
	''' This merge function allows setting a flag to perform a self merge before the main set operation is called.
	''' </summary>
	Public Function Merge(ByVal region As Region3, ByVal operation As SurfaceBooleanOperation, selfMergeBeforeOperation As Boolean, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries As Boolean) As Region3
		Return Merge(Me, region, operation, selfMergeBeforeOperation, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries)
	End Function

	Public Function Buffer(ByVal distance As Double) As Region3
		Return NetTopologySuite.BufferRegion(Me, distance)
	End Function

	Public Function Buffer(ByVal distance As Double, segmentsPerQuadrant As Integer) As Region3
		Return NetTopologySuite.BufferRegion(Me, distance, segmentsPerQuadrant)
	End Function

	Public Function Buffer(ByVal distance As Double, ByVal mitreLimit As Double) As Region3
		Return NetTopologySuite.BufferRegion(Me, distance, mitreLimit)
	End Function

	''' <summary>
	''' Determine containment between this 3d polygon and another.
	''' </summary>
	Public Function Relate(ByVal region As Region3) As GeometrySpatialRelationship(Of Region3, Region3)
		Return NetTopologySuite.RelateRegions(Me, region)
	End Function

	''' <summary>
	''' Checks for containment (shortcut of The RelationTo method).
	''' </summary>
	Public Function Contains(ByVal region As Region3) As Boolean
		Return NetTopologySuite.RegionContainsRegion(Me, region)
	End Function

	''' <summary>
	''' Returns the minimum distance between surfaces in region A and surfaces in region B.
	''' </summary>
	Public Function Distance(region As Region3) As Double
		Return NetTopologySuite.RegionRegionDistance(Me, region)
	End Function

	''' <summary>
	''' Finds the minimum distance between surfaces and a point in space
	''' </summary>
	Public Function DistanceToArea(vector As Vector3) As Double
		Return NetTopologySuite.RegionAreaPointDistance(Me, vector)
	End Function

	''' <summary>
	''' Finds the minimum distance between a boundary of surfaces and a point in space
	''' </summary>
	Public Function DistanceToBoundary(vector As Vector3) As Double
		Return NetTopologySuite.RegionBoundaryPointDistance(Me, vector)
	End Function

	''' <summary>
	''' Returns a Region3 with the non-removed surfaces in position 
	''' with those of the array of Region3
	''' </summary>
	Public Shared Function Aggregate(regions As IEnumerable(Of Region3)) As Region3
		' The same surface instances are shared with the source regions, not copied. The normal is
		' left unset, so it falls back to the largest surface.
		Dim result As New Region3
		For Each region In regions
			For Each surface In region.Surfaces
				result.Surfaces.Add(surface)
			Next
		Next
		Return result
	End Function

	''' <summary>
	''' Calculates the minimum vector from a list of Region3.
	''' </summary>
	Public Shared Function CalculateMinimum(ByVal regions As IEnumerable(Of Region3)) As Vector3
		Return Vector3.CalculateMinimum(From region In regions Select region.Minimum)
	End Function

	''' <summary>
	''' Calculates the maximum vector from a list of Region3.
	''' </summary>
	Public Shared Function CalculateMaximum(ByVal regions As IEnumerable(Of Region3)) As Vector3
		Return Vector3.CalculateMaximum(From region In regions Select region.Maximum)
	End Function

	''' <summary>
	''' Calculates the extent of the list of regions.
	''' </summary>
	Public Shared Function CalculateExtents(ByVal regions As IEnumerable(Of Region3)) As Vector3
		' The regions are enumerated twice, once for the minimum and once for the maximum.
		Return CalculateMaximum(regions) - CalculateMinimum(regions)
	End Function

	Public Shared Function Merge(ByVal region As Region3, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries As Boolean) As Region3
		Return RegionBoolean.SelfMerge(region, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries)
	End Function

	Public Shared Function Merge(ByVal regions As IEnumerable(Of Region3), surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries As Boolean) As Region3
		' The surfaces are flattened into one region and then self-merged.
		Dim aggregate As Region3 = Region3.Aggregate(regions)
		Return Merge(aggregate, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries)
	End Function

	Public Shared Function Merge(ByVal a As Region3, ByVal b As Region3, ByVal operation As SurfaceBooleanOperation) As Region3
		Return RegionBoolean.Merge(a, b, operation)
	End Function

	Public Shared Function Merge(ByVal a As Region3, ByVal b As Region3, ByVal operation As SurfaceBooleanOperation, selfMergeBeforeOperation As Boolean, SurfaceOpeningsMayLieOutsideTheirSurfaceBoundaries As Boolean) As Region3
		Return RegionBoolean.Merge(a, b, operation, selfMergeBeforeOperation, SurfaceOpeningsMayLieOutsideTheirSurfaceBoundaries)
	End Function

#End Region

#Region "Test Regions"

	Public Shared Function TestRegionA() As Region3
		' The array bound 3 gives four vertices. They form a 110 by 110 square on z = 0, with area
		' 12100.
		Dim vertices = New Vector3(3) {}
		vertices(0) = New Vector3(-10, -10, 0)
		vertices(1) = New Vector3(100, -10, 0)
		vertices(2) = New Vector3(100, 100, 0)
		vertices(3) = New Vector3(-10, 100, 0)

		Dim polygon As New Polygon3(vertices)
		Dim surface As New Surface3(polygon)
		Dim region As New Region3(surface)
		Return region
	End Function

	''' <summary>
	''' A 2D diagram with curvy edges and openings
	''' </summary>
	Public Shared Function TestRegionB() As Region3
		' The outline has seven vertices, and the notch at (15,2) makes it non-convex.
		Dim vertices = New Vector3(6) {}
		vertices(0) = New Vector3(0, 0, 0)
		vertices(1) = New Vector3(20, 0, 0)
		vertices(2) = New Vector3(20, 10, 0)
		vertices(3) = New Vector3(15, 2, 0)
		vertices(4) = New Vector3(10, 12, 0)
		vertices(5) = New Vector3(5, 10, 0)
		vertices(6) = New Vector3(0, 5, 0)

		Dim polygon As New Polygon3(vertices)

		Dim noSliverVertices = New Vector3(4) {}
		noSliverVertices(0) = New Vector3(6, 8, 0)
		noSliverVertices(1) = New Vector3(10, 6, 0)
		noSliverVertices(2) = New Vector3(8, 3, 0)
		noSliverVertices(3) = New Vector3(7, 6, 0)
		noSliverVertices(4) = New Vector3(3, 4, 0)

		Dim noSliverPolygon As New Polygon3(noSliverVertices)
		Dim surface As New Surface3(polygon)
		' The opening is added before the region is built, so the region's caches start out empty.
		surface.Openings.Add(noSliverPolygon)
		Dim region As New Region3(surface)
		Return region
	End Function

#End Region

#Region "Obsolete Methods for COM Interop"

	<Obsolete("This method is for COM interop only.  Use the Surfaces property instead.")>
	Public ReadOnly Property SurfacesArray() As Surface3()
		Get
			' ToArray returns a separate array, so changes to it do not reach the region.
			Return Me.Surfaces.ToArray()
		End Get
	End Property

	<Obsolete("This method is for COM interop only.  Use the Surfaces property instead.")>
	Default Public ReadOnly Property SurfaceItem(ByVal index As Int32) As Surface3
		Get
			Return Me.Surfaces(index)
		End Get
	End Property

	<Obsolete("This method is for COM interop only.  Use the Surfaces property instead.")>
	Public ReadOnly Property SurfaceCount() As Int32
		Get
			Return Me.Surfaces.Count
		End Get
	End Property

	<Obsolete("This method is for COM interop only.  Use the Surfaces property instead.")>
	Public Sub AddSurface(ByVal Surface As Surface3)
		' Adding through the collection raises CollectionChanged, so the caches are cleared.
		Me.Surfaces.Add(Surface)
	End Sub

#End Region

End Class
