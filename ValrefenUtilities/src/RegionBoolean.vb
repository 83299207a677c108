Imports Valrefen.Model.Mathematical.Region
Imports RegionType = Valrefen.Model.Mathematical.Region.Region3
Imports BooleanAdapter = Valrefen.Utilities.NetTopologySuite
Imports Valrefen.Utilities.PolyBoolean
Imports Valrefen.Math.Mathematical

''' <summary>
''' Boolean operations on planar regions. Every operation first rotates the inputs onto the xy
''' plane, runs the engine chosen by Mode, and then rotates the result back.
''' </summary>
Public NotInheritable Class RegionBoolean
#Region "fields & properties"
    ''' <summary>
    ''' The default mode is PolyBoolean. This is because NetTopologySuite fails on slightly non-coplanar geometries.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Property Mode As RegionBooleanMode = RegionBooleanMode.PolyBoolean
#End Region

    ''' <summary>
    ''' Only shared members exist, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Mode is shared, so changing it switches the engine for every caller in the process.
    ''' </summary>
    Public Enum RegionBooleanMode
        PolyBoolean
        NetTopologySuite
    End Enum

#Region "Operations"
    ''' <summary>
    ''' Merge the two surfaces according to the given operation. The surfaces are compared only in the (x, y) plane and their z
    ''' coordinates are ignored. Thereafter, the normal of the returned surface will equal the normal of surfaceA. If 
    ''' surfaceA and surfaceB do not lie in parallel planes, Nothing is returned.
    ''' It is recommended that the two surfaces are first self-merged to ensure that the openings are wholly within the surface boundaries.
    ''' </summary>
    ''' <param name="a"></param>
    ''' <param name="b"></param>
    ''' <param name="operation"></param>
    ''' <returns>The resulting surface. Can return Nothing if the two surfaces do not lie in parallel planes.</returns>
    ''' <remarks></remarks>
    Friend Shared Function Merge(ByVal a As RegionType, ByVal b As RegionType, ByVal operation As SurfaceBooleanOperation) As RegionType
        ' Copies of a and b are moved onto the xy plane here, since the engines use only x and y,
        ' so the caller's regions stay as they are. The result is built in that plane and is
        ' mapped back by the inverse into a's plane.
        a = New RegionType(a) : b = New RegionType(b)
        Dim transform = TransformToXYPlane(a, b) : If transform Is Nothing Then Return Nothing
        Dim result As RegionType
        Select Case Mode
            Case RegionBooleanMode.PolyBoolean
                result = MergeSurfacesPolyBoolean(a, b, operation)
            Case RegionBooleanMode.NetTopologySuite
                result = MergeSurfacesNetTopologySuite(a, b, operation)
            Case Else
                ' Mode is an enum variable and can hold any integer, so values outside the two
                ' members are rejected here.
                Throw New ArgumentOutOfRangeException
        End Select
        If result IsNot Nothing Then result.Transform(transform.Inverse)
        Return result
    End Function

    ''' <summary>
    ''' Merge the two surfaces according to the given operation. The surfaces are compared only in the (x, y) plane and their z
    ''' coordinates are ignored. Thereafter, the normal of the returned surface will equal the normal of surfaceA. The normal of surfaceB 
    ''' is ignored. If surfaceA and surfaceB do not lie in parallel planes, Nothing is returned.
    ''' </summary>
    ''' <param name="a"></param>
    ''' <param name="b"></param>
    ''' <param name="operation"></param>
    ''' <returns>The resulting region. Can return Nothing if the two surfaces do not lie in parallel planes.</returns>
    ''' <remarks></remarks>
    Friend Shared Function Merge(ByVal a As RegionType, ByVal b As RegionType, ByVal operation As SurfaceBooleanOperation, _
            ByVal selfMergeBeforeOperation As Boolean, ByVal surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries As Boolean) As RegionType
        a = New RegionType(a) : b = New RegionType(b)
        Dim transform = TransformToXYPlane(a, b) : If transform Is Nothing Then Return Nothing
        Dim result As RegionType
        Select Case Mode
            Case RegionBooleanMode.PolyBoolean
                result = MergeSurfacesPolyBoolean(a, b, operation, selfMergeBeforeOperation, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries)
            Case RegionBooleanMode.NetTopologySuite
                result = MergeSurfacesNetTopologySuite(a, b, operation, selfMergeBeforeOperation, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries)
            Case Else
                Throw New ArgumentOutOfRangeException
        End Select
        If result IsNot Nothing Then result.Transform(transform.Inverse)
        Return result
    End Function

    ''' <summary>
    ''' Self merge the surfaces of a region so as to form a single region. The normals of the surfaces should be coplanar (or 
    ''' antiparallel), otherwise Nothing is returned.
    ''' </summary>
    ''' <param name="region"></param>
    ''' <returns>The merged region. If the surface normals of the region are not coplanar (or antiparallel), Nothing is returned.</returns>
    ''' <remarks></remarks>
    Friend Shared Function SelfMerge(ByVal region As RegionType, ByVal surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries As Boolean) As RegionType
        ' An empty region returns Nothing before TransformToXYPlane, which reads the normal of the
        ' first region.
        If region.Surfaces.Count = 0 Then Return Nothing
        region = New RegionType(region)
        Dim transform = TransformToXYPlane(New RegionType() {region}) : If transform Is Nothing Then Return Nothing
        Dim result As RegionType
        Select Case Mode
            Case RegionBooleanMode.PolyBoolean
                ' The PolyBoolean path yields a PolyBooleanRegion and must be wrapped, while the
                ' NetTopologySuite path already returns a region.
                result = CreateRegion(SelfMergeInternalPolyBoolean(region, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries))
            Case RegionBooleanMode.NetTopologySuite
                result = SelfMergeInternalNetTopologySuite(region, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries)
            Case Else
                Throw New ArgumentOutOfRangeException
        End Select
        If result IsNot Nothing Then result.Transform(transform.Inverse)
        Return result
    End Function
#End Region

#Region "PolyBoolean"

#Region "Create Region"
    Private Shared Function MergeSurfacesPolyBoolean(ByVal a As RegionType, ByVal b As RegionType, ByVal operation As SurfaceBooleanOperation) As RegionType
        ' Create PolyBooleanRegion objects from the surfaces
        Dim pbA As PolyBooleanRegion = CreatePolyBooleanRegion(a, True, True, False)
        Dim pbB As PolyBooleanRegion = CreatePolyBooleanRegion(b, True, True, False)

        ' Carry out operation
        Dim pbResult As PolyBooleanRegion = DoBooleanOperation(pbA, pbB, operation)

        ' Create the surface from the results
        Return CreateRegion(pbResult)
    End Function

    ' Selfmerge then boolean merge
    Private Shared Function MergeSurfacesPolyBoolean(ByVal a As RegionType, ByVal b As RegionType, ByVal operation As SurfaceBooleanOperation, _
            ByVal selfMergeBeforeOperation As Boolean, ByVal surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries As Boolean) As RegionType
        ' Self merge the two surfaces and create PolyBooleanRegion objects from them
        Dim pbA As PolyBooleanRegion = If(selfMergeBeforeOperation, SelfMergeInternalPolyBoolean(a, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries), CreatePolyBooleanRegion(a, True, True, False))
        Dim pbB As PolyBooleanRegion = If(selfMergeBeforeOperation, SelfMergeInternalPolyBoolean(b, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries), CreatePolyBooleanRegion(b, True, True, False))

        ' Carry out operation
        Dim pbResult As PolyBooleanRegion = DoBooleanOperation(pbA, pbB, operation)

        ' Create the surface from the results
        Return CreateRegion(pbResult)
    End Function

    Private Shared Function SelfMergeInternalPolyBoolean(ByVal region As Region3, ByVal SurfaceOpeningsMayLieOutsideTheirSurfaceBoundaries As Boolean) As PolyBooleanRegion
        If SurfaceOpeningsMayLieOutsideTheirSurfaceBoundaries Then
            Dim pbBoundaries As PolyBooleanRegion = CreatePolyBooleanRegion(region, True, False, False)
            ' The openings on their own are taken in reversed node order. Subtracting them below
            ' removes the holes even where they reach past their surface boundaries.
            Dim pbOpenings As PolyBooleanRegion = CreatePolyBooleanRegion(region, False, True, True)
            ' The rectangle is taken from the boundaries alone, since holes cannot enlarge the
            ' result.
            Dim pbBoundingRegion = CreatePolyBooleanBoundingRegion(pbBoundaries)
            ' CreatePolyBooleanRegion returns Nothing when no contour was added, which here means
            ' the region has no openings.
            If pbOpenings Is Nothing Then
                Return DoBooleanOperation(pbBoundaries, pbBoundingRegion, SurfaceBooleanOperation.And)
            Else
                Dim pbTemp As PolyBooleanRegion = _
                    DoBooleanOperation(pbBoundaries, pbOpenings, SurfaceBooleanOperation.Subtract)
                Return DoBooleanOperation(pbTemp, pbBoundingRegion, SurfaceBooleanOperation.And)
            End If
        Else
            Dim pbRegion As PolyBooleanRegion = CreatePolyBooleanRegion(region, True, True, False)
            Dim pbBoundingRegion = CreatePolyBooleanBoundingRegion(pbRegion)
            ' Intersecting with a rectangle that covers the whole extent clips nothing away. It
            ' only makes the engine resolve overlapping surfaces into one set of non-overlapping
            ' polygons.
            Return DoBooleanOperation(pbRegion, pbBoundingRegion, SurfaceBooleanOperation.And)
        End If
    End Function
#End Region

#End Region

#Region "Net Topology Suite"
    Private Shared Function MergeSurfacesNetTopologySuite(ByVal a As RegionType, ByVal b As RegionType, ByVal operation As SurfaceBooleanOperation) As RegionType
        Dim result As RegionType = BooleanAdapter.MergeRegions(a, b, operation)
        Return result
    End Function

    Private Shared Function MergeSurfacesNetTopologySuite(ByVal a As RegionType, ByVal b As RegionType, ByVal operation As SurfaceBooleanOperation, _
            ByVal selfMergeBeforeOperation As Boolean, ByVal surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries As Boolean) As RegionType
        Dim selfMergedRegionA As RegionType = If(selfMergeBeforeOperation, SelfMergeInternalNetTopologySuite(a, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries), a)
        Dim selfMergedRegionB As RegionType = If(selfMergeBeforeOperation, SelfMergeInternalNetTopologySuite(b, surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries), b)
        Dim result As RegionType = MergeSurfacesNetTopologySuite(selfMergedRegionA, selfMergedRegionB, operation)
        Return result
    End Function

    Private Shared Function SelfMergeInternalNetTopologySuite(ByVal region As Region3, ByVal surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries As Boolean) As RegionType
        If surfaceOpeningsMayLieOutsideTheirSurfaceBoundaries Then
            Dim selfMergedBoundaries As RegionType = BooleanAdapter.SelfMergeRegion(region.Boundaries)
            ' With no openings there is nothing to subtract, so the self-merged boundaries are the
            ' result.
            If region.Openings.Surfaces.Count = 0 Then Return selfMergedBoundaries
            Dim selfMergedOpenings As RegionType = BooleanAdapter.MergeRegions(selfMergedBoundaries, region.Openings, SurfaceBooleanOperation.Subtract)
            Return selfMergedOpenings
        Else
            Dim result As RegionType = BooleanAdapter.SelfMergeRegion(region)
            Return result
        End If
    End Function
#End Region

#Region "Shared functions"

    ''' <summary>
    ''' Transforms the provided region (or parallel regions) to the xy-plane such that the normal of the
    ''' region is parallel to the z axis. Returns the transformation. Returns nothing if the regions are no parallel. If the region's
    ''' normal is already aligned to the z axis, an identity transformation is returned.
    ''' The function is needed for such functions as SelfMerge that project all surfaces onto the xy plane, and then 
    ''' discard the z coordinates. Therefore, surfaces that lie in planes parallel to, but off, the xy plane are not
    ''' merged correctly - they end up lying in the xy-plane. The function allows us to rotate the regions onto the
    ''' xy plane.
    ''' </summary>
    ''' <param name="coplanarRegions"></param>
    ''' <returns>The transform that aligns the regions. Can retun nothing if the regions are not parallel.</returns>
    ''' <remarks></remarks>
    Private Shared Function TransformToXYPlane(ByVal ParamArray coplanarRegions As RegionType()) As Transform3
        ' Has to be parallel
        Dim normal As New Vector3(coplanarRegions(0).UnitNormal)

        ' If the normal is already aligned with the z axis, return an identity transform
        Dim result As New Transform3
        ' An exact comparison is used, so any normal that is not exactly UnitZ goes through the
        ' rotation.
        If normal <> Vector3.UnitZ Then
            ' Rotate region to the XY plane
            Dim min = RegionType.CalculateMinimum(coplanarRegions)
            Dim max = RegionType.CalculateMaximum(coplanarRegions)
            Dim translation As Vector3 = Vector3.MidPoint(min, max)
            Dim alignmentPlane As New Vector3
            Dim absoluteRange As Vector3 = (max * (New Vector3(1, 1, 1) - normal.AbsoluteValue))
            absoluteRange = absoluteRange.AbsoluteValue
            Dim coordinates() As Double = absoluteRange.Components
            Array.Sort(coordinates)
            ' Only the X and Y components can take the midpoint, and only when they are among the
            ' two largest of the sorted values. With absoluteRange (0, 4, 3) the sorted array is
            ' [0, 3, 4], so Y takes translation.Y and X is left at zero.
            If absoluteRange.X = coordinates(2) OrElse absoluteRange.X = coordinates(1) Then alignmentPlane.X = translation.X
            If absoluteRange.Y = coordinates(2) OrElse absoluteRange.Y = coordinates(1) Then alignmentPlane.Y = translation.Y
            ' A component still zero, including when the midpoint coordinate itself was zero,
            ' takes translation.Z instead.
            If alignmentPlane.X = 0 Then alignmentPlane.X = translation.Z
            If alignmentPlane.Y = 0 Then alignmentPlane.Y = translation.Z
            result.RotateAlign(normal, Vector3.UnitZ)
            ' The midpoint is rotated first so that Translate receives it in the same rotated
            ' frame the regions will be in.
            translation.Transform(result)
            result.Translate(translation, alignmentPlane)
        End If

        ' Check that all the surface normals are parallel, and rotate to the XY plane
        For Each region In coplanarRegions
            ' An antiparallel region is reversed in place so that every region shares the first
            ' region's normal; any other normal makes the whole call return Nothing.
            If normal = -region.UnitNormal Then
                region.Reverse()
            ElseIf normal <> region.UnitNormal Then
                Return Nothing
            End If
            ' The regions are rotated in place, including the first one, and they are not rotated
            ' back here, so the callers pass copies; only the merged result is mapped back.
            If Not result.IsIdentity Then region.Transform(result)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Create a surface from the given PolyBooleanRegion object.
    ''' </summary>
    ''' <param name="region"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function CreateRegion(ByVal region As PolyBooleanRegion) As RegionType
        ' If there is no result, return Nothing
        If region Is Nothing Then Return Nothing

        ' Create the new surface
        Dim result As New RegionType(Vector3.UnitZ)

        For Each polygon In region.Polygons
            Dim newSurface As Surface3 = CreateSurface(polygon)
            ' Dropped surfaces are left out, so the result can hold zero surfaces rather than
            ' being Nothing.
            If newSurface IsNot Nothing Then result.Surfaces.Add(newSurface)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Create a surface defined by an outer polygon (i.e. the surface perimeter) and one or more is inner polygons (i.e.
    ''' holes in the surface).
    ''' </summary>
    ''' <param name="polygon"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function CreateSurface(ByVal polygon As PolyBooleanPolygon) As Surface3
        Dim result As New Surface3
        Dim i As Integer = 0
        ' A PolyBooleanPolygon has its first contour as is outer boundary, while all the following 
        ' contours are openings, if any.
        For Each contour In polygon
            If i = 0 Then
                result.Boundary = CreatePolygon(contour)
                ' A surface whose outer contour gives no valid polygon is dropped entirely,
                ' together with its openings.
                If result.Boundary Is Nothing Then Return Nothing
            Else
                Dim newPolygon = CreatePolygon(contour)
                ' An invalid opening is skipped while the surface is kept.
                If newPolygon IsNot Nothing Then result.Openings.Add(newPolygon)
            End If
            i = i + 1
        Next
        Return result
    End Function

    ''' <summary>
    ''' Create a Polygon from a PolyBooleanContour
    ''' </summary>
    ''' <param name="contour"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function CreatePolygon(ByVal contour As PolyBooleanContour) As Polygon3
        Dim result As New Polygon3
        For Each node In contour
            ' Every node is placed at z = 0. The caller's inverse transform returns the result to
            ' the original plane.
            Dim availNode As New Vector3(node.X, node.Y, 0)
            Dim success = result.Nodes.Add(availNode)
        Next
        If result.IsValid Then Return result Else Return Nothing
    End Function
#End Region

#Region "Shared Functions: Boolean"

    ''' <summary>
    ''' Convert the given surface to a PolyBooleanRegion object for boolean ooperations.
    ''' </summary>
    ''' <param name="region"></param>
    ''' <param name="boundaries"></param>
    ''' <param name="openings"></param>
    ''' <param name="reverse"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function CreatePolyBooleanRegion(ByVal region As RegionType, ByVal boundaries As Boolean, ByVal openings As Boolean, ByVal reverse As Boolean) As PolyBooleanRegion
        Dim builder As New PolyBooleanRegionBuilder(Nothing)
        Dim contourAdded As Boolean
        builder.CreateNewRegion()
        ' Only X and Y are copied and z is dropped, so the region must already lie in the xy
        ' plane.
        For Each s In region.Surfaces
            builder.AddNewPolygon()
            If boundaries Then
                builder.AddNewContour()
                contourAdded = True
                If reverse Then
                    For i = s.Boundary.Nodes.Count - 1 To 0 Step -1
                        builder.AddVertex(New PolyBooleanVertex(s.Boundary.Nodes(i).X, s.Boundary.Nodes(i).Y))
                    Next
                Else
                    For i = 0 To s.Boundary.Nodes.Count - 1
                        builder.AddVertex(New PolyBooleanVertex(s.Boundary.Nodes(i).X, s.Boundary.Nodes(i).Y))
                    Next
                End If
            End If
            If openings Then
                For Each opening In s.Openings
                    builder.AddNewContour()
                    contourAdded = True
                    If reverse Then
                        For j = opening.Nodes.Count - 1 To 0 Step -1
                            builder.AddVertex(New PolyBooleanVertex(opening.Nodes(j).X, opening.Nodes(j).Y))
                        Next
                    Else
                        For j = 0 To opening.Nodes.Count - 1
                            builder.AddVertex(New PolyBooleanVertex(opening.Nodes(j).X, opening.Nodes(j).Y))
                        Next
                    End If
                Next
            End If
        Next
        ' A builder with no contour is not returned, so a region with no surfaces, or an
        ' openings-only request on a region without openings, gives Nothing.
        If contourAdded Then
            Return builder.Region
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Create a PolyBooleanRegion that bounds the extents of the given PolyBooleanRegion.
    ''' </summary>
    ''' <param name="region"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function CreatePolyBooleanBoundingRegion(ByVal region As PolyBooleanRegion) As PolyBooleanRegion
        Dim builder As New PolyBooleanRegionBuilder(Nothing)
        builder.CreateNewRegion()
        builder.AddNewPolygon()
        builder.AddNewContour()
        Dim l, b, r, t As Double
        With region
            ' The four corners are added in the order (l, b), (r, b), (r, t), (l, t), giving an
            ' axis-aligned rectangle over the region's extent.
            l = .Min.X : b = .Min.Y : r = .Max.X : t = .Max.Y
            builder.AddVertex(New PolyBooleanVertex(l, b))
            builder.AddVertex(New PolyBooleanVertex(r, b))
            builder.AddVertex(New PolyBooleanVertex(r, t))
            builder.AddVertex(New PolyBooleanVertex(l, t))
        End With
        Return builder.Region
    End Function

    ''' <summary>
    ''' Carry out the given boolean operation on PolyBooleanRegions A and B.
    ''' </summary>
    ''' <param name="a"></param>
    ''' <param name="b"></param>
    ''' <param name="operation"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function DoBooleanOperation(ByVal a As PolyBooleanRegion, ByVal b As PolyBooleanRegion, ByVal operation As SurfaceBooleanOperation) As PolyBooleanRegion
        ' The library enum is assigned from SurfaceBooleanOperation by underlying number, so both
        ' enums must keep matching values for each operation.
        Dim op As ComplexA5.PolyBoolean.c30.Operation = operation
        Dim f As New PolyBooleanFactory(a, b)
        Dim result = CType(f.CalculateResult(op, False), PolyBooleanRegion)
        Return result
    End Function
#End Region

End Class
