' Models a planar surface as an ordered polygon list in which index 0 is the outer boundary and
' every later entry is an opening. Area, Minimum and Maximum are computed on demand and cached.
' Invalidate clears those caches; it runs after Reverse, Transform, RemoveInvalidOpenings and the
' Polygons setter, and whenever the list raises CollectionChanged. Shared helpers test whether two
' surfaces are coplanar and flatten a set of surfaces into a Region3 by projecting them along Z
' and buffering by zero. Obsolete members expose arrays, counts and adders for COM clients.
Imports NetTopologySuite.Noding.Snapround

''' <summary>
''' AutoDual exposes a dual COM interface for the interop-only members. The data contract serializes
''' only DataMember members, so the private polygon list is written but the cached values are not.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> <System.Runtime.Serialization.DataContract([Namespace]:="")> Public Class Surface3

#Region "Constructors"
    Public Sub New()
        _Polygons = New C5.ArrayList(Of Polygon3)
        ' Going through the Boundary setter appends an empty Polygon3 at index 0, so a default
        ' surface starts with one polygon.
        Boundary = New Polygon3
    End Sub
    Public Sub New(ByVal boundary As Polygon3)
        _Polygons = New C5.ArrayList(Of Polygon3)
        Me.Boundary = boundary
    End Sub
    Public Sub New(ByVal ParamArray nodes As Vector3())
        _Polygons = New C5.ArrayList(Of Polygon3)
        Boundary = New Polygon3(nodes)
    End Sub
    ''' <summary>
    ''' Each polygon is copied through the Polygon3 constructor. MaterialGroup, MaterialId and
    ''' DrawingInfo are not copied and stay at their defaults.
    ''' </summary>
    Public Sub New(ByVal surface As Surface3)
        _Polygons = New C5.ArrayList(Of Polygon3)
        For Each p As Polygon3 In surface.Polygons
            _Polygons.Add(New Polygon3(p))
        Next
    End Sub
#End Region

#Region "Properties"
#Region "Geometric"
    ''' <summary>
    ''' WithEvents lets _Polygons_CollectionChanged clear the cached metrics whenever this list
    ''' reports a change.
    ''' </summary>
    <System.Runtime.Serialization.DataMember(Name:="Polygons")> Private WithEvents _Polygons As C5.ArrayList(Of Polygon3)
    Public Property Polygons As IList(Of Polygon3)
        Get
            ' Returns the live list, so edits made by callers go straight into the surface.
            Return _Polygons
        End Get
        Set(ByVal value As IList(Of Polygon3))
            ' Items are copied into the existing list rather than adopting value itself. The first
            ' item becomes the boundary.
            _Polygons.Clear()
            For Each item As Polygon3 In value
                _Polygons.Add(item)
            Next
            Invalidate()
        End Set
    End Property
    Public Property Boundary As Polygon3
        Get
            If _Polygons.Count = 0 Then Return Nothing Else Return _Polygons(0)
        End Get
        Set(ByVal value As Polygon3)
            ' On an empty list the value is appended as index 0; otherwise it replaces the current
            ' boundary.
            If _Polygons.Count = 0 Then _Polygons.Add(value) Else _Polygons(0) = value
        End Set
    End Property
    Public Property Openings As IList(Of Polygon3)
        Get
            ' A C5 view over indices 1 through Count-1. For example, with four polygons this is
            ' View(1, 3), covering the three openings.
            Return _Polygons.View(1, _Polygons.Count - 1)
        End Get
        Set(ByVal value As IList(Of Polygon3))
            ' Removes every opening and then appends the new ones. If the list was empty, the
            ' first appended item becomes the boundary.
            If _Polygons.Count > 1 Then _Polygons.RemoveInterval(1, _Polygons.Count - 1)
            For Each item As Polygon3 In value
                _Polygons.Add(item)
            Next
        End Set
    End Property
#End Region

#Region "Non-Geometric"
    <System.Runtime.Serialization.DataMember()> Public Property MaterialGroup As String
    <System.Runtime.Serialization.DataMember()> Public Property MaterialId As Integer
    <System.Runtime.Serialization.DataMember()> Public Property DrawingInfo As SurfaceDrawingInfo
#End Region

#Region "Calculated"
    Public ReadOnly Property NodeCount As Integer
        Get
            ' Counts the nodes of the boundary and of every opening.
            Return (From x In Me.Polygons Select x.Nodes.Count).Sum
        End Get
    End Property
    Private _Area As Double?
    Public ReadOnly Property Area As Double
        Get
            If Not _Area.HasValue Then
                ' Subtracts each opening from the boundary area. For example, a boundary of 100
                ' with openings of 10 and 15 gives 75.
                _Area = Boundary.Area
                For Each o As Polygon3 In Openings
                    With Me
                        Dim a As Double = o.Area
                        ._Area -= a
                    End With
                Next
            End If
            Return _Area
        End Get
    End Property
    Private _Minimum As Vector3
    Public ReadOnly Property Minimum As Vector3
        Get
            ' Combines the per-polygon minimums and keeps the result until Invalidate sets it back
            ' to Nothing.
            If _Minimum Is Nothing Then _Minimum = Vector3.CalculateMinimum((From x In Polygons Select m = x.Minimum))
            Return _Minimum
        End Get
    End Property
    Private _Maximum As Vector3
    Public ReadOnly Property Maximum As Vector3
        Get
            If _Maximum Is Nothing Then _Maximum = Vector3.CalculateMaximum((From x In Polygons Select m = x.Maximum))
            Return _Maximum
        End Get
    End Property
#End Region
#End Region

#Region "Functions"
#Region "Manipulation"
    Public Sub Reverse()
        For Each p As Polygon3 In Polygons
            p.Reverse()
        Next
        Invalidate()
    End Sub
    Public Sub Transform(ByVal transformation As Transform3)
        For Each p As Polygon3 In Polygons
            p.Transform(transformation)
        Next
        Invalidate()
    End Sub
    Public Sub RemoveInvalidOpenings()
        ' Openings are collected first and removed afterwards, so the view is not changed while it
        ' is being enumerated.
        Dim removeList As New List(Of Polygon3)
        For Each p As Polygon3 In Openings
            If Not p.IsValid Then
                removeList.Add(p)
            End If
        Next
        For Each p As Polygon3 In removeList
            Openings.Remove(p)
        Next
        Invalidate()
    End Sub
    Private Sub Invalidate()
        _Area = Nothing
        _Minimum = Nothing
        _Maximum = Nothing
    End Sub
    Private Sub _Polygons_CollectionChanged(ByVal sender As Object) Handles _Polygons.CollectionChanged
        Invalidate()
    End Sub
#End Region
#Region "Metrics"
    ''' <summary>
    ''' Determine whether this point on this surface.
    ''' You can choose whether to include openings in this evaluation or not.
    ''' </summary>
    Public Function PointIsInside(ByVal p As Vector3, ByVal onEdgeIsInside As Boolean, ByVal evaluateOpenings As Boolean) As Boolean
        ' For openings the edge flag is negated. With onEdgeIsInside True, a point on an opening's
        ' edge does not count as inside that opening, so it stays on the surface.
        If Me.Boundary.PointIsInside(p, onEdgeIsInside) Then
            If evaluateOpenings Then
                For Each o As Polygon3 In Openings
                    If o.PointIsInside(p, Not onEdgeIsInside) Then Return False
                Next
            End If
            Return True
        Else
            Return False
        End If
    End Function
#End Region

    Public Sub SetLargestPolygonToBoundary()
        ' A maxIndex of -1 means the boundary is already the largest. A tie keeps the earlier
        ' polygon.
        Dim maxIndex As Integer = -1
        Dim maxArea As Double = Boundary.Area
        For i As Integer = 0 To Openings.Count - 1
            If Openings(i).Area > maxArea Then
                maxArea = Openings(i).Area
                maxIndex = i
            End If
        Next
        If maxIndex >= 0 Then
            Dim temp As Polygon3 = Boundary
            ' Swaps through the Openings view, so the former boundary takes the opening's old
            ' position.
            Boundary = Openings(maxIndex)
            Openings(maxIndex) = temp
        End If
    End Sub

    Public Shared Function AreCoplanar(ByVal a As Surface3, ByVal b As Surface3) As Boolean
        ' The normals must be equal or opposite, meaning the planes are parallel.
        If a.Boundary.UnitNormal = b.Boundary.UnitNormal OrElse a.Boundary.UnitNormal = -b.Boundary.UnitNormal Then
            ' Measures how far b's first node lies from a's plane along b's normal. A result of
            ' nearly zero means the two planes coincide.
            Dim d As Double = Vector3.DotProduct(b.Boundary.UnitNormal, b.Boundary.Nodes(0) - a.Boundary.Nodes(0))
            Return NumericExtensions.AlmostEquals(d, 0.0)
        Else
            Return False
        End If
    End Function
#End Region

    ''' <summary>
    '''     Flatten all surfaces into a 2D plain and remove overlaps.
    ''' </summary>
    Public Shared Function Flatten(ByVal surfaces As IEnumerable(Of Surface3)) As Region3

        ' Project on XY Plane First
        Dim t3 As New Transform3
        t3.ProjectOntoPlane(Vector3.UnitZ, Vector3.Origin, -Vector3.UnitZ)
        ' Surfaces whose normal has a Z component of nearly zero are skipped. The others are
        ' transformed in place, so the caller's surface objects are modified.
        For Each surface As Surface3 In surfaces.Where(Function(x) Not NumericExtensions.AlmostEquals(x.Boundary.UnitNormal.Z, 0))
            surface.Transform(t3)
        Next

        ' The intersection routine is acting odd with walls that have no area.
        ' So we are going to filter it out before we try to create a Region3 object.
        Dim unstitchedRegion As New Region3(surfaces.Where(Function(x) Not NumericExtensions.AlmostEquals(x.Boundary.UnitNormal.Z, 0)) _
                                                     .Where(Function(x) Not NumericExtensions.AlmostEquals(x.Area, 0) AndAlso _
                                                                    x.Area > 0.0))

        ' Stitch region - Sometimes there are overlaps between the various objects which shouldn't be.
        Dim stitchedRegion As Region3 = NetTopologySuite.BufferRegion(unstitchedRegion, 0.0)

        ' Return Results
        Return stitchedRegion

    End Function

#Region "Interop-Only Functions"
#Region "Retrieval"
    <Obsolete("This method is for COM interop only.  Use the Polygons property instead.")> Public ReadOnly Property PolygonsArray() As Polygon3()
        Get
            Return (From x In Polygons).ToArray
        End Get
    End Property
    ''' <summary>
    ''' Gives the default indexer the member name PolygonItem, which is the name COM clients see.
    ''' </summary>
    <System.Runtime.CompilerServices.IndexerName("PolygonItem")> _
    <Obsolete("This method is for COM interop only.  Use the Polygons property instead.")> Default Public ReadOnly Property Item(ByVal index As Integer) As Polygon3
        Get
            Return Polygons(index)
        End Get
    End Property
    <Obsolete("This method is for COM interop only.  Use the Polygons property instead.")> _
    Public ReadOnly Property PolygonCount As Integer
        Get
            Return Polygons.Count
        End Get
    End Property
#End Region
#Region "Addition"
    <Obsolete("This method is for COM interop only.  Use the Polygons property instead.")> Public Sub AddPolygon(ByVal polygon As Polygon3)
        ' On an empty surface the first added polygon becomes the boundary; later ones become
        ' openings.
        Polygons.Add(polygon)
    End Sub
#End Region
#Region "Retrieval"
    <Obsolete("This method is for COM interop only.  Use the Openings property instead.")> Public ReadOnly Property OpeningsArray() As Polygon3()
        Get
            Return (From x In Openings).ToArray
        End Get
    End Property
    <Obsolete("This method is for COM interop only.  Use the Openings property instead.")> Public ReadOnly Property OpeningItem(ByVal index As Integer) As Polygon3
        Get
            Return Openings(index)
        End Get
    End Property
    <Obsolete("This method is for COM interop only.  Use the Openings property instead.")> _
    Public ReadOnly Property OpeningCount As Integer
        Get
            Return Openings.Count
        End Get
    End Property
#End Region
#Region "Addition"
    <Obsolete("This method is for COM interop only.  Use the Openings property instead.")> Public Sub AddOpening(ByVal Opening As Polygon3)
        ' Adding through the view appends after the boundary, so the polygon becomes the last
        ' opening.
        Openings.Add(Opening)
    End Sub
#End Region
#End Region

End Class
