' Describes one serializable placed item of a region layout: geometry, position, rotation, grid
' cell, row, column and a validity flag.
Imports System.Runtime.Serialization

Partial Public Class RegionLayout
End Class

<DataContract(Namespace:="")>
Public Class RegionLayoutItem
    <DataMember>
    Public Property Geometry As Region3
    <DataMember>
    Public Property Position As Vector3
    <DataMember>
    Public Property Rotation As Double
    <DataMember>
    Public Property Cell As Polygon3
    <DataMember>
    Public Property Row As Integer
    <DataMember>
    Public Property Column As Integer
    <DataMember>
    Public Property IsValid As Boolean

    ''' <summary>
    ''' Passes the same transformation to Geometry, Position and Cell in turn, and leaves Rotation,
    ''' Row, Column and IsValid as they are.
    ''' </summary>
    Public Sub Transform(ByVal transformation As Transform3)
        Geometry.Transform(transformation)
        Position.Transform(transformation)
        Cell.Transform(transformation)
    End Sub
End Class
