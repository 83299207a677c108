' Serializable wrapper that holds a single illuminance number as a data-contract member.
Imports System.Runtime.Serialization

Namespace CalcPoints
<DataContract(Namespace:="")> _
Public Class IlluminanceValue

    <DataMember()> _
    Public Property Value As Double

End Class
End Namespace
