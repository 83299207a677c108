''' <summary>
''' Represents a polygon as an ordered list of 3D nodes held in a C5 HashedArrayList keyed by a
''' single-precision comparer, so no two stored nodes compare equal. Derived values are computed on
''' first read and cached in nullable or Nothing-able fields: edges, per-vertex normals, area and
''' unit normal, bounds, convexity, planarity, and longest and shortest edges. Invalidate clears
''' every cache; it runs from the list's CollectionChanged event and after each bulk rewrite of the
''' nodes. Beyond these geometric queries, the class offers an XY point-in-polygon test, short-edge
''' simplification, rectangle, circle and arrow factories, and flat members for COM callers.
''' </summary>
<System.Runtime.Serialization.DataContract(Namespace:="")> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class Polygon3

#Region "Constants"
    ''' <summary>
    ''' Its values 0, 1 and 2 are passed to a Vector3's default indexer, so Nodes(i)(a) reads the X,
    ''' Y or Z component.
    ''' </summary>
    Private Enum Dimension
        X = 0
        Y = 1
        Z = 2
    End Enum
    ''' <summary>
    ''' Shared by every instance's node list; it decides which nodes count as duplicates.
    ''' </summary>
    Public Shared Vector3EqualityComparer As New Vector3SinglePrecisionEqualityComparer
    ''' <summary>
    ''' PointIsInside uses Select Case on its Compare results, so it depends on Compare returning
    ''' exactly -1, 0 or 1.
    ''' </summary>
    Private Shared ValueComparer As New ValueComparerDoublePrecision
#End Region

#Region "Member Variables"
    'State variables
    <System.Runtime.Serialization.DataMember(Name:="Nodes")> _
    Private WithEvents _Nodes As C5.HashedArrayList(Of Vector3)
    ''' <summary>
    ''' Every cache below means "not yet computed" while it is Nothing or has no value, and
    ''' Invalidate resets all of them.
    ''' </summary>
    Private _Edges As List(Of Edge3)
    Private _Normals As List(Of Vector3)
    Private _UnitNormal As Vector3 'Unit normal vector perpendicular to the plane of the polygon
    Private _Area As Double? 'Area of the polygon
    Private _Minimum As Vector3
    Private _Maximum As Vector3
    Private _IsConvex As Boolean?
    Private _IsPlanar As Boolean?
    ''' <summary>
    ''' Holds the tolerance that the cached _IsPlanar was computed with, so that a different
    ''' tolerance triggers a recalculation.
    ''' </summary>
    Private _IsPlanarToleranceAngleCosine As Double
    Private _LongestEdge As Edge3
    Private _ShortestEdge As Edge3
#End Region

#Region "Constructors"

    Public Sub New()
        _Nodes = New C5.HashedArrayList(Of Vector3)(Vector3EqualityComparer)
    End Sub

    Public Sub New(ByVal nodes As IEnumerable(Of Vector3))
        _Nodes = New C5.HashedArrayList(Of Vector3)(Vector3EqualityComparer)
        For Each Node In nodes
            _Nodes.Add(Node)
        Next
    End Sub

    Public Sub New(ByVal ParamArray nodes As Vector3())
        _Nodes = New C5.HashedArrayList(Of Vector3)(Vector3EqualityComparer)
        For Each Node In nodes
            _Nodes.Add(Node)
        Next
    End Sub

    'Creates a deep copy of the given polygon
    Public Sub New(ByVal polygon As Polygon3)
        _Nodes = New C5.HashedArrayList(Of Vector3)(Vector3EqualityComparer)
        For Each Node In polygon.Nodes
            ' Each node is copied, so transforming the copy leaves the source polygon's vectors
            ' untouched.
            _Nodes.Add(New Vector3(Node))
        Next
    End Sub

#End Region

#Region "Properties"

    'Public properties
    Public Property Nodes() As C5.HashedArrayList(Of Vector3)
        Get
            Return _Nodes
        End Get
        Set(ByVal value As C5.HashedArrayList(Of Vector3))
            ' The value is snapshotted before Clear, so assigning the polygon's own Nodes list
            ' back to itself does not empty it.
            Dim Items As Vector3() = value.ToArray()
            _Nodes.Clear()
            For Each Node In Items
                _Nodes.Add(Node)
            Next
            Invalidate()
        End Set
    End Property

    'Calculated properties
    Public ReadOnly Property Edges() As List(Of Edge3)
        Get
            If _Edges Is Nothing Then CalculateEdges()
            Return _Edges
        End Get
    End Property
    Private Sub CalculateEdges()
        ' _Edges is assigned before the loop, so the Edges getter used inside returns this list
        ' instead of recursing.
        _Edges = New List(Of Edge3)
        For Index As Integer = 0 To Nodes.Count - 1
            ' One edge per node, from node i to node i+1; the last edge closes the loop back to
            ' node 0 through CircularItem.
            Edges.Add(New Edge3(Nodes.CircularItem(Index), Nodes.CircularItem(Index + 1)))
        Next
    End Sub

    Public ReadOnly Property Normals() As List(Of Vector3)
        Get
            If _Normals Is Nothing Then CalculateNormals()
            Return _Normals
        End Get
    End Property
    Private Sub CalculateNormals()
        _Normals = New List(Of Vector3)
        For Index As Integer = 0 To Nodes.Count - 1
            ' The vertex normal is (next - current) x (previous - current); for the
            ' counter-clockwise unit square in XY, node 0 gives (1,0,0) x (0,1,0) = (0,0,1).
            _Normals.Add(Vector3.CrossProduct(Nodes.CircularItem(Index + 1) - Nodes(Index), Nodes.CircularItem(Index - 1) - Nodes(Index)))
        Next
    End Sub

    Public ReadOnly Property UnitNormal() As Vector3
        Get
            If Not _Area.HasValue Then CalculateArea()
            ' A copy is returned so callers cannot alter the cached normal.
            Return New Vector3(_UnitNormal)
        End Get
    End Property

    Public ReadOnly Property Area() As Double
        Get
            If Not _Area.HasValue Then CalculateArea()
            Return CDbl(_Area)
        End Get
    End Property
    ''' <summary>
    ''' Fans triangles from node 0 and sums their cross products; the magnitude of that sum is twice
    ''' the area. For the unit square, (1,0,0)x(1,1,0) + (1,1,0)x(0,1,0) = (0,0,2), which gives a
    ''' normal of (0,0,1) and an area of 1. With fewer than 3 nodes, or a zero sum, the area is 0
    ''' and the normal stays a zero vector.
    ''' </summary>
    Private Sub CalculateArea()

        Dim AreaVector As Vector3

        _Area = 0
        _UnitNormal = New Vector3
        AreaVector = New Vector3

        'Calculate area and unit normal
        If _Nodes.Count >= 3 Then

            For Index As Integer = 0 To _Nodes.Count - 3
                AreaVector += Vector3.CrossProduct(_Nodes(Index + 1) - _Nodes(0), _Nodes(Index + 2) - _Nodes(0))
            Next
            _Area = AreaVector.Magnitude
            ' The normal is taken from the full magnitude before it is halved into the area.
            If _Area <> 0 Then _UnitNormal = AreaVector / _Area.Value
            _Area /= 2

        End If

    End Sub

    ''' <summary>
    ''' Builds the normal from the polygon's projected areas on the YZ, ZX and XY planes; it sets
    ''' only _UnitNormal and leaves _Area alone.
    ''' </summary>
    Private Sub CalculateAreaAndNormal()

        Dim TempMagnitude As Double
        Dim AreaVector As New Vector3(CalculateArea(Dimension.Y, Dimension.Z), CalculateArea(Dimension.Z, Dimension.X), CalculateArea(Dimension.X, Dimension.Y))

        'Calculate magnitude
        TempMagnitude = AreaVector.Magnitude

        'Calculate normal
        If TempMagnitude <> 0 Then _UnitNormal = AreaVector / TempMagnitude

    End Sub

    'Calculate area of polygon
    Private Function CalculateArea(ByVal a As Dimension, ByVal b As Dimension) As Double
        ' Applies the shoelace form sum of a_i*(b_{i+1} - b_{i-1}), with the function name serving
        ' as an accumulator that starts at 0. For the unit square on (X,Y), this gives 0+1+1+0 =
        ' 2, so the area is 1.
        For Index As Integer = 0 To Nodes.Count - 1
            CalculateArea += Nodes(Index)(a) * (Nodes.CircularItem(Index + 1)(b) - Nodes.CircularItem(Index - 1)(b))
        Next
        Return CalculateArea / 2
    End Function

    Public ReadOnly Property Minimum() As Vector3
        Get
            If _Minimum Is Nothing Then _Minimum = Vector3.CalculateMinimum(Nodes)
            Return _Minimum
        End Get
    End Property

    Public ReadOnly Property Maximum() As Vector3
        Get
            If _Maximum Is Nothing Then _Maximum = Vector3.CalculateMaximum(Nodes)
            Return _Maximum
        End Get
    End Property

    'Calculate whether the polygon is convex
    'Assumes the polygon is well-defined where each side is correctly defined
    ' in terms of it's connectivity.
    Public ReadOnly Property IsConvex() As Boolean
        Get
            If Not _IsConvex.HasValue Then
                _IsConvex = CalculateConvex()
            End If
            Return CBool(_IsConvex)
        End Get
    End Property

    Private Function CalculateConvex() As Boolean
        Dim A As Integer
        Dim B As Integer
        Dim C As Integer
        Dim TempNormal As Vector3
        ' Any polygon with three or fewer nodes, including degenerate ones, is reported as convex.
        If _Nodes.Count > 3 Then  'Triangles are always convex
            For Index As Integer = 0 To _Nodes.Count - 1
                ' The polygon is convex only if every vertex normal has the same sign in each
                ' component as the first normal. In a flat XY polygon, X and Y are 0 everywhere,
                ' so only a Z sign flip at a reflex vertex fails the test.
                TempNormal = Normals(Index)
                If Index = 0 Then
                    A = Math.Sign(TempNormal.X)
                    B = Math.Sign(TempNormal.Y)
                    C = Math.Sign(TempNormal.Z)
                Else
                    If A <> Math.Sign(TempNormal.X) Then
                        Return False
                    ElseIf B <> Math.Sign(TempNormal.Y) Then
                        Return False
                    ElseIf C <> Math.Sign(TempNormal.Z) Then
                        Return False
                    End If
                End If
                TempNormal = Nothing
            Next
        End If
        Return True
    End Function

    Default Public ReadOnly Property IsPlanar(ByVal PlanarToleranceAngleCosine As Double) As Boolean
        Get
            ' The result is cached with its tolerance until Invalidate runs; a call with another
            ' tolerance calculates it again.
            If Not _IsPlanar.HasValue OrElse PlanarToleranceAngleCosine <> _IsPlanarToleranceAngleCosine Then
                _IsPlanar = CalculatePlanar(PlanarToleranceAngleCosine)
                _IsPlanarToleranceAngleCosine = PlanarToleranceAngleCosine
            End If
            Return CBool(_IsPlanar)
        End Get
    End Property

    Private Function CalculatePlanar(ByVal planarToleranceAngleCosine As Double) As Boolean

        'Calculate planarity
        For Index As Integer = 0 To _Nodes.Count - 1
            'Make sure normals have the same direction
            If Math.Abs(Vector3.AngleCosine(Normals.CircularItem(Index), Normals.CircularItem(Index + 1))) < planarToleranceAngleCosine Then
                Return False
            End If
        Next
        Return True

    End Function

    Public ReadOnly Property LongestEdge() As Edge3
        Get
            If _LongestEdge Is Nothing Then CalculateEdgeLengths()
            Return _LongestEdge
        End Get
    End Property

    Public ReadOnly Property ShortestEdge() As Edge3
        Get
            If _ShortestEdge Is Nothing Then CalculateEdgeLengths()
            Return _ShortestEdge
        End Get
    End Property

    Private Sub CalculateEdgeLengths()
        _LongestEdge = Nothing
        _ShortestEdge = Nothing
        For Each Edge In Edges
            ' The comparisons are strict, so among equal lengths the first edge found is kept.
            ' With no edges, both results stay Nothing and are recalculated on every read.
            If _LongestEdge Is Nothing OrElse Edge.Length > _LongestEdge.Length Then _LongestEdge = Edge
            If _ShortestEdge Is Nothing OrElse Edge.Length < _ShortestEdge.Length Then _ShortestEdge = Edge
        Next
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' This must run after any node change, because every cached value is derived from the nodes.
    ''' </summary>
    Public Sub Invalidate()
        _Edges = Nothing
        _Normals = Nothing
        _Area = Nothing
        _UnitNormal = Nothing
        _Minimum = Nothing : _Maximum = Nothing
        _LongestEdge = Nothing : _ShortestEdge = Nothing
        _IsConvex = Nothing : _IsPlanar = Nothing
    End Sub

    ''' <summary>
    ''' This handler means edits made directly through the Nodes list also clear the caches.
    ''' </summary>
    Private Sub _Nodes_CollectionChanged(ByVal sender As Object) Handles _Nodes.CollectionChanged
        Invalidate()
    End Sub

    'Reverse winding diretion of polygon
    Public Sub Reverse()
        ' Only the view starting at index 1 is reversed, so the first node keeps its place:
        ' [A,B,C,D] becomes [A,D,C,B].
        _Nodes.View(1, Nodes.Count - 1).Reverse()
        Invalidate()
    End Sub

    'Transform the polygon
    Public Sub Transform(ByVal transformation As Transform3)
        ' The nodes are removed and re-added rather than changed in place, so the hash index sees
        ' their new coordinates. Nodes that become equal after the transformation collapse into
        ' one.
        Dim Items As Vector3() = Nodes.ToArray()
        _Nodes.Clear()
        For Each Node In Items
            Node.Transform(transformation)
            _Nodes.Add(Node)
        Next
        Invalidate()
    End Sub

    'Returns whether the polygon is a well-formed polygon
    Public Function IsValid() As Boolean
        If Nodes.Count < 3 Then Return False
        Return True
    End Function

    'Test if the given point is inside the polygon.
    'This method only accounts for the x and y components of the polygon
    Public Function PointIsInside(ByVal p As Vector3, ByVal onEdgeIsInside As Boolean) As Boolean

        ' Casts a ray from p toward +X in the XY plane and counts edge crossings; an odd count
        ' means inside. For the unit square and p=(0.5,0.5), only edge (1,0)-(1,1) crosses to the
        ' right, so the count is 1 and the result is inside.
        Dim IntersectionCount As Integer = 0
        Dim ray_start As Boolean
        Dim v0, v1 As Vector3

        Dim xIntercept As Double
        Dim y0, y1, x0, x1 As Integer 'Comparison results of the edge ends against the point

        'Check to see if starting search on edge
        For I = 0 To Nodes.Count - 1
            ' Records whether any node lies below p's Y. A node equal to p in X and Y returns
            ' onEdgeIsInside immediately.
            Select Case ValueComparer.Compare(Nodes(I).Y, p.Y)
                Case -1
                    ray_start = True
                Case 0
                    If ValueComparer.Compare(Nodes(I).X, p.X) = 0 Then Return onEdgeIsInside
                Case 1
            End Select
        Next

        'Check to see if on edge
        For I = 0 To Nodes.Count - 1
            If Edges(I).IsPointOnEdge(p) Then Return onEdgeIsInside
        Next

        'Check for enclosure
        For I = 0 To Nodes.Count - 1
            v0 = Nodes(I)
            v1 = Nodes.CircularItem(I + 1)

            y0 = ValueComparer.Compare(v0.Y, p.Y)
            y1 = ValueComparer.Compare(v1.Y, p.Y)

            ' The edge has one end strictly above and one strictly below the ray's line.
            If (y0 < 0 AndAlso y1 > 0) OrElse (y0 > 0 AndAlso y1 < 0) Then
                'The edge crosses the horizontal line through the point
                x0 = ValueComparer.Compare(v0.X, p.X)
                x1 = ValueComparer.Compare(v1.X, p.X)
                ' Both ends lie right of p, so the crossing is certainly on the ray. Both ends
                ' left of p means the edge cannot reach the ray.
                If x0 > 0 And x1 > 0 Then
                    IntersectionCount += 1
                ElseIf x0 < 0 And x1 < 0 Then
                    Continue For
                Else
                    'The following equation calculates "x" for the x-intercept
                    'of the polygon's line with the horizontal ray.
                    xIntercept = v0.X + (p.Y - v0.Y) * (v1.X - v0.X) / (v1.Y - v0.Y)
                    Select Case ValueComparer.Compare(xIntercept, p.X)
                        Case -1
                        Case 0
                            Return onEdgeIsInside
                        Case 1
                            IntersectionCount += 1
                    End Select
                End If
            ElseIf y0 = 0 Then
                'Enclosure cases
                If ray_start Then
                    If y1 < 0 AndAlso ValueComparer.Compare(v0.X, p.X) > 0 Then IntersectionCount += 1 'The edge considered crosses the ray
                Else
                    If y1 > 0 AndAlso ValueComparer.Compare(v0.X, p.X) > 0 Then IntersectionCount += 1 'The edge considered crosses the ray
                End If
            ElseIf y1 = 0 Then
                'Enclosure cases
                If ray_start Then
                    If Nodes(I).Y < p.Y AndAlso ValueComparer.Compare(v1.X, p.X) > 0 Then IntersectionCount += 1 'The edge considered crosses the ray
                Else
                    If Nodes(I).Y > p.Y AndAlso ValueComparer.Compare(v1.X, p.X) > 0 Then IntersectionCount += 1 'The edge considered crosses the ray
                End If
            End If
        Next

        If IntersectionCount Mod 2 = 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Keeps the first node, then each node at least minimumEdgeLength from the last kept one;
    ''' skipped nodes do not move the anchor. With nodes (0,0), (0.1,0), (5,0), (5,5) and minimum 1,
    ''' (0.1,0) is dropped and three nodes remain. A new polygon is returned and this one is
    ''' unchanged.
    ''' </summary>
    Public Function RemoveSmallEdges(ByVal minimumEdgeLength As Double) As Polygon3
        Dim Poly As New Polygon3
        Dim p1, p2 As Vector3 'Coordinates for the 1st and 2nd points
        p1 = Nothing
        p2 = Nothing
        For Each node In Nodes
            'Set points
            If p1 Is Nothing Then
                p1 = node : Poly.Nodes.Add(p1)
            Else
                p2 = node
            End If

            'Test if new point is too small
            If p1 IsNot Nothing AndAlso p2 IsNot Nothing Then
                If (p2 - p1).Magnitude >= minimumEdgeLength Then
                    Poly.Nodes.Add(p2) : p1 = p2
                Else
                    Continue For
                End If
            End If

        Next

        'Test if last point is too small
        If Poly.Nodes.Count > 1 AndAlso (Poly.Nodes.Last - Poly.Nodes.First).Magnitude < minimumEdgeLength Then Poly.Nodes.RemoveLast()

        Return Poly

    End Function

#End Region

#Region "Shared"

    'Creates a rectangle with the first node at center - [length/2,width,2]
    Public Shared Function CreateRectangle(ByVal length As Double, ByVal width As Double, Optional ByVal center As Vector3 = Nothing) As Polygon3
        ' Nodes run counter-clockwise seen from +Z, and Z is always 0, even when center.Z is not.
        Dim Poly As New Polygon3
        If center Is Nothing Then
            Poly.Nodes.Add(New Vector3(0, 0, 0))
            Poly.Nodes.Add(New Vector3(length, 0, 0))
            Poly.Nodes.Add(New Vector3(length, width, 0))
            Poly.Nodes.Add(New Vector3(0, width, 0))
        Else
            ' With center (1,1) and length 4, width 2, this gives (-1,0), (3,0), (3,2), (-1,2).
            length /= 2 : width /= 2
            Poly.Nodes.Add(New Vector3(center.X - length, center.Y - width, 0))
            Poly.Nodes.Add(New Vector3(center.X + length, center.Y - width, 0))
            Poly.Nodes.Add(New Vector3(center.X + length, center.Y + width, 0))
            Poly.Nodes.Add(New Vector3(center.X - length, center.Y + width, 0))
        End If
        Return Poly
    End Function

    ''' <summary>
    ''' Places segmentCount nodes at steps of 360/segmentCount degrees, so the default gives 15
    ''' degree steps. The nodes keep center.Z. A segmentCount of 0 skips the loop and returns an
    ''' empty polygon.
    ''' </summary>
    Public Shared Function CreateCircle(ByVal center As Vector3, ByVal radius As Double, Optional ByVal segmentCount As Integer = 24) As Polygon3
        Dim Poly As New Polygon3
        Dim Theta As Double
        Dim NewNode As Vector3
        For Index = 0 To segmentCount - 1
            Theta = ValrefenUnitConversion.ToRadians(360 / segmentCount * Index)
            NewNode = center + New Vector3(radius * Math.Cos(Theta), radius * Math.Sin(Theta), 0)
            Poly.Nodes.Add(New Vector3(NewNode))
        Next
        Return Poly
    End Function

    ''' <summary>
    ''' Builds a seven-node arrow pointing in +X: a shaft of thickness dA centred on a.Y, then a
    ''' head dB long and dB wide ending at tip b. For a=(0,0), b=(10,0), dA=1 and dB=2, the nodes
    ''' are (0,-0.5), (8,-0.5), (8,-1), (10,0), (8,1), (8,0.5), (0,0.5).
    ''' </summary>
    Public Shared Function CreateArrow(ByVal a As Vector3, ByVal b As Vector3, ByVal dA As Double, ByVal dB As Double) As Polygon3
        Dim Poly As New Polygon3
        Poly.Nodes.Add(New Vector3(a.X, a.Y - dA / 2, 0))
        Poly.Nodes.Add(New Vector3(b.X - dB, a.Y - dA / 2, 0))
        Poly.Nodes.Add(New Vector3(b.X - dB, b.Y - dB / 2, 0))
        Poly.Nodes.Add(New Vector3(b.X, b.Y, 0))
        Poly.Nodes.Add(New Vector3(b.X - dB, b.Y + dB / 2, 0))
        Poly.Nodes.Add(New Vector3(b.X - dB, a.Y + dA / 2, 0))
        Poly.Nodes.Add(New Vector3(a.X, a.Y + dA / 2, 0))
        Return Poly
    End Function

#End Region

#Region "Compatibility"

    <Obsolete("This method is for COM interop only.  Use the Nodes property instead.")> _
    Public ReadOnly Property NodesArray() As Vector3()
        Get
            Return Nodes.ToArray
        End Get
    End Property

    <Obsolete("This method is for COM interop only.  Use the Nodes property instead.")> _
    Public ReadOnly Property NodeItem(ByVal index As Integer) As Vector3
        Get
            Return Nodes(index)
        End Get
    End Property

    <Obsolete("This method is for COM interop only.  Use the Nodes property instead.")> _
    Public ReadOnly Property NodeCount() As Integer
        Get
            Return Nodes.Count
        End Get
    End Property

    <Obsolete("This method is for COM interop only.  Use the Nodes property instead.")> _
    Public Function AddNode(ByVal node As Vector3) As Boolean
        ' Returns the list's Add result, which is False when the node compares equal to one
        ' already stored.
        Return Nodes.Add(node)
    End Function

#End Region


End Class
