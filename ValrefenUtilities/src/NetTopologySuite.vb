' Bridges Valrefen regions and NetTopologySuite geometry. Each public operation takes the NTS form
' of a Region3 (its MultiPolygon or MultiLineString) and runs an NTS predicate, distance, buffer,
' union, overlay or noding step. Operations that build geometry turn the result back into a
' Region3 through CreateValrefenRegionFromNtsGeometry. The Create converters at the bottom do the
' two-way mapping: surfaces become polygons with their openings as holes, node order is reversed
' on the way out and reversed again on the way back, only X and Y cross into NTS, and Z comes back
' as 0.
Imports GeoAPI.Geometries
Imports GeoAPI.Operations.Buffer
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.Geometries.Utilities
Imports NetTopologySuite.Operation.Buffer
Imports NetTopologySuite.Operation.Overlay
Imports NetTopologySuite.Operation.Union
Imports NetTopologySuite.Operation.Polygonize
Imports NetTopologySuite.Noding.Snapround
Imports Valrefen

Public NotInheritable Class NetTopologySuite

    ''' <summary>
    ''' Private, so the class, which has only Shared members, cannot be instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Computes the DE-9IM intersection matrix of the two multipolygons in one pass and passes it,
    ''' with both input regions, to ToGeometrySpatialRelationship.
    ''' </summary>
    Public Shared Function RelateRegions(ByVal a As Region3, ByVal b As Region3) As GeometrySpatialRelationship(Of Region3, Region3)
        Dim relationship As IntersectionMatrix = a.MultiPolygon.Relate(b.MultiPolygon)
        Dim spatialRelationship = relationship.ToGeometrySpatialRelationship(a, b)
        Return spatialRelationship
    End Function

    ''' <summary>
    ''' True when the areas share any point, boundaries included, so regions that only touch along
    ''' an edge still intersect.
    ''' </summary>
    Public Shared Function RegionsIntersect(ByVal a As Region3, ByVal b As Region3) As Boolean
        Dim intersect As Boolean = a.MultiPolygon.Intersects(b.MultiPolygon)
        Return intersect
    End Function

    Public Shared Function RegionContainsRegion(ByVal a As Region3, ByVal b As Region3) As Boolean
        Dim contains As Boolean = a.MultiPolygon.Contains(b.MultiPolygon)
        Return contains
    End Function

    ''' <summary>
    ''' Shortest distance between the two areas; 0 when they touch or overlap.
    ''' </summary>
    Public Shared Function RegionRegionDistance(ByVal a As Region3, ByVal b As Region3) As Double
        Dim distance As Double = a.MultiPolygon.Distance(b.MultiPolygon)
        Return distance
    End Function

    ''' <summary>
    ''' Measured against the area, so a point inside the region gives 0: the centre of a 10 by 10
    ''' square gives 0 here but 5 from RegionBoundaryPointDistance.
    ''' </summary>
    Public Shared Function RegionAreaPointDistance(ByVal a As Region3, ByVal b As Vector3) As Double
        Dim point As IPoint = CreateNtsPointFromValrefenVector(b)
        Dim distance As Double = a.MultiPolygon.Distance(point)
        Return distance
    End Function

    ''' <summary>
    ''' Measured against the line form of the region rather than its area, so a point inside still
    ''' gets its distance to the nearest line.
    ''' </summary>
    Public Shared Function RegionBoundaryPointDistance(ByVal a As Region3, ByVal b As Vector3) As Double
        Dim point As IPoint = CreateNtsPointFromValrefenVector(b)
        Dim distance As Double = a.MultiLineString.Distance(point)
        Return distance
    End Function

    ''' <summary>
    ''' Shared by the three public overloads, which differ only in the join style they set. A
    ''' positive distance grows the region and a negative one shrinks it; a buffer that shrinks to
    ''' nothing comes back as Nothing.
    ''' </summary>
    Private Shared Function BufferRegion(ByVal region As Region3, ByVal distance As Double, ByVal parameters As IBufferParameters) As Region3
        Dim buffer As IGeometry = region.MultiPolygon.Buffer(distance, parameters)
        Return CreateValrefenRegionFromNtsGeometry(buffer)
    End Function

    ''' <summary>
    ''' Bevel joins cut each convex corner off with one straight segment.
    ''' </summary>
    Public Shared Function BufferRegion(ByVal region As Region3, ByVal distance As Double) As Region3
        Dim parameters = New BufferParameters() With {.JoinStyle = JoinStyle.Bevel}
        Return BufferRegion(region, distance, parameters)
    End Function

    ''' <summary>
    ''' VB overload resolution picks by the third argument's type: BufferRegion(r, 2.0, 8) rounds
    ''' corners with 8 segments per quarter circle, while BufferRegion(r, 2.0, 8.0) goes to the
    ''' mitre overload.
    ''' </summary>
    Public Shared Function BufferRegion(ByVal region As Region3, ByVal distance As Double, ByVal segmentsPerQuadrant As Integer) As Region3
        Dim parameters = New BufferParameters() With {.JoinStyle = JoinStyle.Round, .QuadrantSegments = segmentsPerQuadrant}
        Return BufferRegion(region, distance, parameters)
    End Function

    ''' <summary>
    ''' Mitre joins extend edges to a sharp point, with mitreLimit bounding how far a spike may
    ''' reach before it is cut off.
    ''' </summary>
    Public Shared Function BufferRegion(ByVal region As Region3, ByVal distance As Double, ByVal mitreLimit As Double) As Region3
        Dim parameters = New BufferParameters() With {.JoinStyle = JoinStyle.Mitre, .MitreLimit = mitreLimit}
        Return BufferRegion(region, distance, parameters)
    End Function

    ''' <summary>
    ''' Unions the region's own polygons, so overlapping or adjacent surfaces of one region dissolve
    ''' together; a single Polygon result is handled by the conversion too.
    ''' </summary>
    Public Shared Function SelfMergeRegion(ByVal region As Region3) As Region3
        Dim result As IGeometry = CascadedPolygonUnion.Union(region.MultiPolygon.Geometries)
        Return CreateValrefenRegionFromNtsGeometry(result)
    End Function

    ''' <summary>
    ''' Any SurfaceBooleanOperation value without a case throws ArgumentOutOfRangeException, so a
    ''' new member needs a case here before MergeRegions can use it.
    ''' </summary>
    Private Shared Function GetNtsBooleanOperation(ByVal operation As SurfaceBooleanOperation) As SpatialFunction
        Select Case operation
            Case SurfaceBooleanOperation.Union
                Return SpatialFunction.Union
            Case SurfaceBooleanOperation.Difference
                Return SpatialFunction.Difference
            Case SurfaceBooleanOperation.Intersection
                Return SpatialFunction.Intersection
            Case SurfaceBooleanOperation.SymmetricDifference
                Return SpatialFunction.SymDifference
            Case Else
                Throw New ArgumentOutOfRangeException()
        End Select
    End Function

    Public Shared Function MergeRegions(ByVal a As Region3, ByVal b As Region3, ByVal operation As SurfaceBooleanOperation) As Region3
        Dim ntsOp As SpatialFunction = GetNtsBooleanOperation(operation)
        ' SnapIfNeededOverlayOp first tries a plain overlay and retries with snapping only if that
        ' fails on robustness; an empty result, such as the intersection of disjoint regions,
        ' becomes Nothing.
        Dim result As IGeometry = Snap.SnapIfNeededOverlayOp.Overlay(a.MultiPolygon, b.MultiPolygon, ntsOp)
        Return CreateValrefenRegionFromNtsGeometry(result)
    End Function

    ''' <summary>
    ''' Rebuilds a region whose boundaries cross: the boundary lines are split at every crossing,
    ''' merged and polygonized, so each enclosed face becomes its own polygon.
    ''' </summary>
    Public Shared Function NodeSelfIntersectingRegion(ByVal region As Region3) As Region3
        ' A default PrecisionModel is floating, so the noder keeps full double precision instead
        ' of rounding to a grid.
        Dim pm As New PrecisionModel()

        ' Get all boundary lines.
        Dim baseLines = LinearComponentExtracter.GetLines(region.MultiPolygon).Cast(Of IGeometry).ToList()

        ' Add noding to results.
        Dim nodedLines = (New GeometryNoder(pm)).Node(baseLines).Cast(Of IGeometry).ToList()

        ' Polygonize lines.
        Dim lines As IGeometry = region.MultiPolygon.Factory.BuildGeometry(nodedLines).Union()
        ' Union of the noded lines merges duplicate segments, giving the polygonizer a planar line
        ' set; lines that close no face yield no polygon.
        Dim polygonizer As New Polygonizer()
        polygonizer.Add(lines)
        Dim polys As IList(Of IGeometry) = polygonizer.GetPolygons()
        ' The faces go into one multipolygon from the input's own factory.
        Dim mp As IMultiPolygon = region.MultiPolygon.Factory.CreateMultiPolygon(GeometryFactory.ToPolygonArray(polys))

        Dim valrefenRegion = CreateValrefenRegionFromNtsGeometry(mp)
        Return valrefenRegion
    End Function

    ' Object3 conversions.

    Public Shared Function CreateNtsMultiPolygonFromValrefenRegion(ByVal region As Region3) As IMultiPolygon

        ' A new floating-precision factory is made per call; a region with zero surfaces gives a
        ' zero-length array and so an empty multipolygon.
        Dim factory As New GeometryFactory(New PrecisionModel())
        Dim polys(region.Surfaces.Count - 1) As IPolygon
        For i As Integer = 0 To region.Surfaces.Count - 1
            polys(i) = CreateNtsPolygonFromValrefenSurface(region.Surfaces(i), factory)
        Next i

        Return factory.CreateMultiPolygon(polys)
    End Function

    ' Useful in certain situations.
    Private Shared Function CreateNtsPolygonFromValrefenSurface(ByVal surface As Surface3, ByVal factory As IGeometryFactory) As IPolygon

        ' Boundary becomes the shell and each entry of Openings a hole, in list order.
        Dim shell As ILinearRing = CreateNtsLinearRingFromValrefenPolygon(surface.Boundary, factory)
        Dim holes(surface.Openings.Count - 1) As ILinearRing
        For i As Integer = 0 To surface.Openings.Count - 1
            holes(i) = CreateNtsLinearRingFromValrefenPolygon(surface.Openings(i), factory)
        Next i

        Return factory.CreatePolygon(shell, holes)
    End Function

    Private Shared Function CreateNtsLinearRingFromValrefenPolygon(ByVal polygon As Polygon3, ByVal factory As IGeometryFactory) As ILinearRing
        ' CreateLinearRing throws unless the coordinates are closed (first equals last) and number
        ' at least four.
        Return factory.CreateLinearRing(CreateNtsCoordinatesFromValrefenPolygon(polygon, factory))
    End Function

    ' Object2 conversions.

    Public Shared Function CreateNtsMultiLineStringFromValrefenRegion(ByVal region As Region3) As IMultiLineString
        Dim factory As New GeometryFactory(New PrecisionModel())
        Dim i As Integer = 0
        ' One line string per polygon of every surface; the array is sized by the total Polygons
        ' count, and i runs on across surfaces so entries pack in surface order.
        Dim lineStrings(region.Surfaces.Sum(Function(x) x.Polygons.Count) - 1) As ILineString
        For Each surface In region.Surfaces
            For Each polygon In surface.Polygons
                lineStrings(i) = CreateNtsLineStringFromValrefenPolygon(polygon, factory)
                i += 1
            Next
        Next

        Return factory.CreateMultiLineString(lineStrings)
    End Function

    ''' <summary>
    ''' Same coordinates as the ring form, but a plain line string, which, unlike a ring, need not
    ''' be closed.
    ''' </summary>
    Private Shared Function CreateNtsLineStringFromValrefenPolygon(ByVal polygon As Polygon3, ByVal factory As IGeometryFactory) As ILineString
        Return factory.CreateLineString(CreateNtsCoordinatesFromValrefenPolygon(polygon, factory))
    End Function

    ' Object2 and Object3.

    Private Shared Function CreateNtsCoordinatesFromValrefenPolygon(ByVal polygon As Polygon3, ByVal factory As IGeometryFactory) As Coordinate()
        ' Count + 1 slots: each node once plus the closing coordinate.
        Dim coordinates(polygon.Nodes.Count) As Coordinate
        ' Slot Count - n gets position n, reversing node order: for four nodes, n = 4, 3, 2, 1, 0
        ' fills slots 0 to 4, and slot 0 is read through CircularItem at position Count, one past
        ' the last index.
        For n As Integer = polygon.Nodes.Count To 0 Step -1
            Dim vector As Vector3 = polygon.Nodes.CircularItem(n)
            ' Only X and Y are kept, so all NTS work happens in the XY plane.
            coordinates(polygon.Nodes.Count - n) = New Coordinate(vector.X, vector.Y)
        Next

        Return coordinates
    End Function

    ' Point3.

    Private Shared Function CreateNtsPointFromValrefenVector(ByVal vector As Vector3) As IPoint
        ' Points get their own floating-precision factory; Z is dropped as for polygons.
        Dim factory As New GeometryFactory(New PrecisionModel())
        Dim coordinate As New Coordinate(vector.X, vector.Y)
        Return factory.CreatePoint(coordinate)
    End Function

    ' The above functions have their analogs below.
    ' Geometry to Object.

    Private Shared Function CreateValrefenRegionFromNtsGeometry(ByVal geometry As IGeometry) As Region3

        ' Empty results, such as a buffer with a large negative distance, give Nothing rather than
        ' a region with no surfaces.
        If geometry.IsEmpty Then Return Nothing
        Dim region As New Region3(Vector3.UnitZ())

        ' Only polygonal parts are kept. A line or point left over from an overlay, for example in
        ' a GeometryCollection, is dropped, and a result with no polygonal part gives Nothing.
        Select Case geometry.GeometryType
            ' Intended for buffering.
            Case "Polygon"
                ' Assigning IGeometry to IPolygon narrows implicitly, which compiles only with
                ' Option Strict Off; the GeometryType string has already picked this case.
                Dim polygon As IPolygon = geometry
                Dim surface As Surface3 = CreateValrefenSurfaceFromNtsPolygon(polygon)
                If surface IsNot Nothing Then region.Surfaces.Add(surface)

            ' Unlike the Else branch, this and the Polygon case return a region with zero
            ' surfaces, not Nothing, when every polygon is rejected as degenerate.
            Case "MultiPolygon"
                Dim polygons As IMultiPolygon = geometry
                For Each polygon As IPolygon In polygons.Geometries
                    Dim surface As Surface3 = CreateValrefenSurfaceFromNtsPolygon(polygon)
                    If surface IsNot Nothing Then region.Surfaces.Add(surface)
                Next

            ' PolygonExtracter finds polygons inside nested collections at any depth.
            Case Else
                For Each polygon As IPolygon In PolygonExtracter.GetPolygons(geometry)
                    Dim surface As Surface3 = CreateValrefenSurfaceFromNtsPolygon(polygon)
                    If surface IsNot Nothing Then region.Surfaces.Add(surface)
                Next
                If region.Surfaces.Count = 0 Then Return Nothing
        End Select

        Return region
    End Function

    ''' <summary>
    ''' Nothing for an empty polygon or a degenerate shell; a degenerate hole is dropped while the
    ''' surface is kept, so that hole's area is filled in.
    ''' </summary>
    Private Shared Function CreateValrefenSurfaceFromNtsPolygon(ByVal polygon As IPolygon) As Surface3
        If polygon.IsEmpty Then Return Nothing
        Dim surface As New Surface3()
        surface.Boundary = CreateValrefenPolygonFromNtsLineString(polygon.ExteriorRing)
        If surface.Boundary Is Nothing Then Return Nothing

        Dim patch As Polygon3
        For Each ring In polygon.InteriorRings
            patch = CreateValrefenPolygonFromNtsLineString(ring)
            If patch IsNot Nothing Then surface.Openings.Add(patch)
        Next

        Return surface
    End Function

    ''' <summary>
    ''' Undoes CreateNtsCoordinatesFromValrefenPolygon: the closing coordinate is skipped, the order
    ''' reversed back, and Z set to 0.
    ''' </summary>
    Private Shared Function CreateValrefenPolygonFromNtsLineString(ByVal ring As ILineString) As Polygon3
        If ring.IsEmpty Then Return Nothing
        ' A closed ring of three or fewer coordinates has at most two distinct points and encloses
        ' nothing.
        If ring.Coordinates.Count <= 3 Then Return Nothing

        Dim polygon As New Polygon3()
        ' Starting at Count - 2 skips the closing duplicate: a closed square of 5 coordinates
        ' yields nodes from indices 3, 2, 1, 0, four nodes in reverse order.
        For i As Integer = ring.Coordinates.Count - 2 To 0 Step -1
            Dim coordinate As Coordinate = ring.Coordinates(i)
            polygon.Nodes.Add(New Vector3(coordinate.X, coordinate.Y, 0))
        Next

        If polygon.Nodes.Count >= 3 Then
            Return polygon
        Else
            Return Nothing
        End If
    End Function

End Class
