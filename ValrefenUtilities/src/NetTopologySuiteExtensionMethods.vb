Imports System.Runtime.CompilerServices
Imports GeoAPI.Geometries

''' <summary>
''' Turns a NetTopologySuite intersection matrix into a GeometrySpatialRelationship that also keeps
''' the two compared objects.
''' </summary>
Public Module NetTopologySuiteExtensionMethods

    <Extension()>
    Public Function ToGeometrySpatialRelationship(Of Ta, Tb)(ByVal relationship As IntersectionMatrix, ByVal geometryA As Ta, ByVal geometryB As Tb) As GeometrySpatialRelationship(Of Ta, Tb)
        ' Only the equals, touches, crosses and overlaps tests depend on these dimensions; the
        ' other predicates read the matrix alone.
        Dim dimensionA As Dimension = GetDimensionFromGeometry(geometryA)
        Dim dimensionB As Dimension = GetDimensionFromGeometry(geometryB)
        With relationship
            ' The ten flags go in the order equals, disjoint, intersects, touches, crosses,
            ' within, contains, overlaps, covers, covered by, which the constructor's parameters
            ' must match.
            Return New GeometrySpatialRelationship(Of Ta, Tb)(geometryA, geometryB, .IsEquals(dimensionA, dimensionB), .IsDisjoint(), .IsIntersects(), .IsTouches(dimensionA, dimensionB), .IsCrosses(dimensionA, dimensionB), .IsWithin(), .IsContains(), .IsOverlaps(dimensionA, dimensionB), .IsCovers(), .IsCoveredBy())
        End With
    End Function

    ''' <summary>
    ''' Regions, surfaces and polygons all count as areas. Unknown types return Dontcare, so their
    ''' matrix cells are not tested.
    ''' </summary>
    Private Function GetDimensionFromGeometry(ByVal geometry As Object) As Dimension
        If TypeOf geometry Is Region3 Then
            Return Dimension.Surface
        ElseIf TypeOf geometry Is Surface3 Then
            Return Dimension.Surface
        ElseIf TypeOf geometry Is Polygon3 Then
            Return Dimension.Surface
        ElseIf TypeOf geometry Is Edge3 Then
            ' An edge is a one-dimensional curve.
            Return Dimension.Curve
        ElseIf TypeOf geometry Is Vector3 Then
            ' A vector is compared as a zero-dimensional point.
            Return Dimension.Point
        Else
            Return Dimension.Dontcare
        End If
    End Function

End Module
