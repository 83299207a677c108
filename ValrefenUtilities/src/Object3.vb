' Holds a named, serializable collection of Surface3 faces and a lazily computed bounding box over
' them. The box corners are cached in _Minimum and _Maximum and cleared when the list changes,
' when the list is replaced and when the surfaces are transformed, so the next read recomputes
' them from each surface's own bounds. CreateCuboid builds six-faced boxes from eight corners,
' either from extents or from corners given directly.
Imports System.Linq
Imports System.Collections.Generic
Imports System.Runtime.Serialization

''' <summary>
''' Represents an arbitrary collection of surfaces in three-dimensional space. 
''' Not to be confused with Surface3 which represents one single surface (planar face).
''' </summary>
<DataContract(Namespace:="")>
Public Class Object3

#Region "Members"
    ''' <summary>
    ''' Only this list and Name are serialized; the cached bounds are rebuilt on first read.
    ''' WithEvents lets _Surfaces_CollectionChanged clear the cache when the list changes.
    ''' </summary>
    <DataMember(Name:="Surfaces")>
    Private WithEvents _Surfaces As New C5.ArrayList(Of Surface3)
    ''' <summary>
    ''' Cached box corners; Nothing means not yet computed or cleared since the last change.
    ''' </summary>
    Private _Minimum As Vector3, _Maximum As Vector3
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets or sets the contained surfaces.
    ''' </summary>
    ''' <value>A collection of surfaces.</value>
    Public Property Surfaces() As IList(Of Surface3)
        Get
            Return _Surfaces
        End Get
        Set(ByVal value As IList(Of Surface3))
            ' The setter refills the existing list instead of replacing it, so the event wiring
            ' and any reference already taken from the getter stay attached to this object.
            _Surfaces.Clear()
            For Each e In value
                _Surfaces.Add(e)
            Next
            Invalidate()
        End Set
    End Property

    <DataMember>
    Public Property Name() As String
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Initializes an empty collection of surfaces.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Initializes a collection with a name.
    ''' </summary>
    ''' <param name="name">The name.</param>
    Public Sub New(ByVal name As String)
        Me.Name = name
    End Sub

    ''' <summary>
    ''' Initializes a collection of surfaces from an <see cref="IEnumerable"/> data set.
    ''' </summary>
    ''' <param name="surfaces">The enumerable object containing the Surface3 items.</param>
    ''' <exception cref="ArgumentNullException"> <paramref name="surfaces" /> is a null reference.</exception>
    Public Sub New(ByVal surfaces As IEnumerable(Of Surface3))
        ' A null surfaces throws on enumeration, as the summary states; Name stays Nothing.
        For Each e In surfaces
            Me.Surfaces.Add(e)
        Next
    End Sub

    ''' <summary>
    ''' Initializes a collection from a list and a name.
    ''' </summary>
    ''' <param name="name">The name.</param>
    ''' <param name="surfaces">The list of surfaces.</param>
    Public Sub New(ByVal name As String, ByVal surfaces As List(Of Surface3))
        Me.Name = name
        For Each e As Surface3 In surfaces
            Me.Surfaces.Add(e)
        Next
    End Sub
#End Region

    Public ReadOnly Property Minimum() As Vector3
        Get
            ' Computed on first read from each surface's Minimum and reused until Invalidate
            ' clears it.
            If _Minimum Is Nothing Then _Minimum = Vector3.CalculateMinimum(Surfaces.Select(Function(x) x.Minimum))
            Return _Minimum
        End Get
    End Property

    Public ReadOnly Property Maximum() As Vector3
        Get
            If _Maximum Is Nothing Then _Maximum = Vector3.CalculateMaximum(Surfaces.Select(Function(x) x.Maximum))
            Return _Maximum
        End Get
    End Property

    ''' <summary>
    ''' With minimum (1,2,0) and maximum (4,6,3), Extents gives (3,4,3) and Center gives
    ''' (2.5,4,1.5).
    ''' </summary>
    Public ReadOnly Property Extents() As Vector3
        Get
            Return Maximum - Minimum
        End Get
    End Property

    Public ReadOnly Property Center() As Vector3
        Get
            Return Vector3.MidPoint(Minimum, Maximum)
        End Get
    End Property

    ''' <summary>
    ''' Each surface is reversed in place; the list itself is not changed, so no CollectionChanged
    ''' event fires.
    ''' </summary>
    Public Sub Reverse()
        For Each e In _Surfaces
            e.Reverse()
        Next
    End Sub

    Public Sub Transform(ByVal transformation As Transform3)
        For Each e In _Surfaces
            e.Transform(transformation)
        Next
        ' Transforming surfaces in place changes no list entry, so CollectionChanged does not fire
        ' and the cache has to be cleared here.
        Invalidate()
    End Sub

    Private Sub Invalidate()
        _Minimum = Nothing
        _Maximum = Nothing
    End Sub

    Private Sub _Surfaces_CollectionChanged(ByVal sender As Object) Handles _Surfaces.CollectionChanged
        Invalidate()
    End Sub

#Region "Create Box Collection"

    ''' <summary>
    ''' Without center the box spans from the origin to extents; with center it spans center plus or
    ''' minus half of extents, so extents (2,4,6) around the origin gives corners from (-1,-2,-3) to
    ''' (1,2,3). A transform, if given, is applied to the corners afterwards.
    ''' </summary>
    Public Shared Function CreateCuboid(ByVal extents As Vector3, Optional ByVal center As Vector3 = Nothing, Optional ByVal transform As Transform3 = Nothing) As Object3
        ' v is halved in place below, so it works on a new Vector3 made from extents rather than
        ' on the caller's object.
        extents = New Vector3(extents)
        Dim v As Vector3 = extents

        If center Is Nothing Then
            ' Bottom corners a to d go round starting at the minimum corner; top corners e to h
            ' start above a and go round the other way, the layout the eight-corner overload winds
            ' its faces by.
            Return CreateCuboid(New Vector3(0, 0, 0),
                                   New Vector3(v.X, 0, 0),
                                   New Vector3(v.X, v.Y, 0),
                                   New Vector3(0, v.Y, 0),
                                   New Vector3(0, 0, v.Z),
                                   New Vector3(0, v.Y, v.Z),
                                   New Vector3(v.X, v.Y, v.Z),
                                   New Vector3(v.X, 0, v.Z), transform)
        Else
            v.X /= 2
            v.Y /= 2
            v.Z /= 2

            Return CreateCuboid(center + New Vector3(-v.X, -v.Y, -v.Z),
                                   center + New Vector3(v.X, -v.Y, -v.Z),
                                   center + New Vector3(v.X, v.Y, -v.Z),
                                   center + New Vector3(-v.X, v.Y, -v.Z),
                                   center + New Vector3(-v.X, -v.Y, v.Z),
                                   center + New Vector3(-v.X, v.Y, v.Z),
                                   center + New Vector3(v.X, v.Y, v.Z),
                                   center + New Vector3(v.X, -v.Y, v.Z), transform)
        End If
    End Function

    ''' <summary>
    ''' a to d must be the bottom face and e to h the top, with e above a, f above d, g above c and
    ''' h above b; other orders give twisted faces.
    ''' </summary>
    Public Shared Function CreateCuboid(ByVal a As Vector3, ByVal b As Vector3, ByVal c As Vector3, ByVal d As Vector3, ByVal e As Vector3, ByVal f As Vector3, ByVal g As Vector3, ByVal h As Vector3, Optional ByVal transform As Transform3 = Nothing) As Object3
        ' The transform changes the vectors passed in, so a direct caller's own corner objects are
        ' altered; the other overload passes new vectors.
        If transform IsNot Nothing Then
            a.Transform(transform)
            b.Transform(transform)
            c.Transform(transform)
            d.Transform(transform)
            e.Transform(transform)
            f.Transform(transform)
            g.Transform(transform)
            h.Transform(transform)
        End If

        Dim items As New Object3()
        With items
            ' Each face gets New Vector3 objects made from the corners, so faces that share a
            ' corner do not share a vector object.
            .Surfaces.Add(New Surface3(
                          New Vector3(a),
                          New Vector3(b),
                          New Vector3(c),
                          New Vector3(d)))
            ' With the first overload's layout and positive extents, every face winds so that by
            ' the right-hand rule it points into the box: a-b-c-d toward +Z, e-f-g-h toward -Z and
            ' a-e-h-b toward +Y.
            .Surfaces.Add(New Surface3(
                          New Vector3(e),
                          New Vector3(f),
                          New Vector3(g),
                          New Vector3(h)))
            .Surfaces.Add(New Surface3(
                          New Vector3(a),
                          New Vector3(e),
                          New Vector3(h),
                          New Vector3(b)))
            .Surfaces.Add(New Surface3(
                          New Vector3(b),
                          New Vector3(h),
                          New Vector3(g),
                          New Vector3(c)))
            .Surfaces.Add(New Surface3(
                          New Vector3(c),
                          New Vector3(g),
                          New Vector3(f),
                          New Vector3(d)))
            .Surfaces.Add(New Surface3(
                          New Vector3(d),
                          New Vector3(f),
                          New Vector3(e),
                          New Vector3(a)))
        End With

        Return items
    End Function

#End Region

End Class
