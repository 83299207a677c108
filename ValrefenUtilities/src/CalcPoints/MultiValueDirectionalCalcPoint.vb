' Multi-value calculation point that also carries a direction vector, exposed through IDirectional
' and serialized as a data member. Transform applies the base transformation first and then
' transforms the direction with the same Transform3.
Imports System.Runtime.Serialization

Namespace CalcPoints
<DataContract(Namespace:="")> _
Public Class MultiValueDirectionalCalcPoint
    Inherits MultiValueCalcPoint
    Implements IDirectional

    <DataMember()> _
    Public Property Direction As Vector3 Implements IDirectional.Direction
    ''' <summary>
    ''' The parameterless constructor assigns only Direction; Position and Values are not set here.
    ''' </summary>
    Public Sub New()
        Me.Direction = New Vector3
    End Sub
    Public Sub New(position As Vector3, direction As Vector3)
        Me.Position = position
        Me.Direction = direction
        ' Starts with an empty list, unlike the overload below, which takes the caller's list.
        Me.Values = New ValuesList
    End Sub
    Public Sub New(position As Vector3, direction As Vector3, values As ValuesList)
        Me.Position = position
        Me.Direction = direction
        Me.Values = values
    End Sub

    Public Overrides Sub Transform(transform As Transform3)
        MyBase.Transform(transform)

        Me.Direction.Transform(transform)

    End Sub

End Class
End Namespace
