Imports System.Runtime.Serialization

Namespace CalcPoints
''' <summary>
''' Generic list type to contain other calc points objects
''' </summary>
<CollectionDataContract(ItemName:="CalcPointsEntity", [Namespace]:=""), _
KnownType(GetType(PlanarCalcPointGrid))> _
Public Class CalcPointsEntityList
    Inherits List(Of ICalcPointsEntity)
End Class
End Namespace
