Imports System.Runtime.Serialization

Namespace CalcPoints
<DataContract(Namespace:="")> _
Public Class SingleValueDirectionalCalcPoint
    Inherits SingleValueCalcPoint
    Implements IDirectional

    ''' <summary>
    ''' DataMember serializes Direction alongside the inherited Position and Value.
    ''' </summary>
    <DataMember()> _
    Public Property Direction As Vector3 Implements IDirectional.Direction

    Public Sub New()
        MyBase.New()
        Me.Direction = New Vector3
    End Sub
    ''' <summary>
    ''' VB calls the parameterless base constructor implicitly first, then replaces Position; Value
    ''' stays 0.
    ''' </summary>
    Public Sub New(position As Vector3, direction As Vector3)
        Me.Position = position
        Me.Direction = direction
    End Sub
    ''' <summary>
    ''' These assignments are independent, so their order does not matter.
    ''' </summary>
    Public Sub New(position As Vector3, direction As Vector3, value As Double)
        Me.Position = position
        Me.Direction = direction
        Me.Value = value
    End Sub

    ''' <summary>
    ''' Calls the base first for the position, then transforms Direction.
    ''' </summary>
    Public Overrides Sub Transform(transform As Transform3)
        MyBase.Transform(transform)

        ' Direction is passed the same Transform3 as Position, through the same Vector3.Transform
        ' call.
        Me.Direction.Transform(transform)
    End Sub

End Class
End Namespace
