' Generic list whose data-contract serialization writes each element as an Item element in the
' empty namespace.
Imports System.Runtime.Serialization

<CollectionDataContract(Namespace:="", ItemName:="Item")> _
Public Class StupidList(Of T)
    Inherits List(Of T)

End Class
