' Gives RegionLayout a result field serialized as "Result" and an empty hook that subclasses can
' override.
Imports GeoAPI.Geometries
Imports NetTopologySuite.Geometries
Imports System.Math
Imports System.Runtime.Serialization

Partial Public Class RegionLayout

    <DataMember(Name:="Result")>
    Private _Result As RegionLayoutResult


    Protected Overridable Sub InitializeAspects()
    End Sub

End Class
