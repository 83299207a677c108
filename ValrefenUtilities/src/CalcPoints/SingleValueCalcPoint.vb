Imports System.Runtime.Serialization

Namespace CalcPoints
''' <summary>
''' An empty Namespace gives the serialized contract no XML namespace.
''' </summary>
<DataContract(Namespace:="")> _
Public Class SingleValueCalcPoint
    Implements ICalcPoint, ISingleValue
    <DataMember()> _
    Public Property Position As Vector3 Implements ICalcPoint.Position
    <DataMember()> _
    Public Property Value As Double Implements ISingleValue.Value
    ''' <summary>
    ''' Value keeps the Double default of 0.
    ''' </summary>
    Public Sub New()
        Me.Position = New Vector3
    End Sub
    ''' <summary>
    ''' Value is not set here either, so it stays 0.
    ''' </summary>
    Public Sub New(position As Vector3)
        Me.Position = position
    End Sub
    Public Sub New(position As Vector3, value As Double)
        Me.Position = position
        Me.Value = value
    End Sub

    ''' <summary>
    ''' Only the position is moved; directional subclasses override this.
    ''' </summary>
    Public Overridable Sub Transform(transform As Transform3) Implements ICalcPoint.Transform
        ' The point is transformed through the Vector3.Transform method; the scalar Value is left
        ' unchanged.
        Me.Position.Transform(transform)
    End Sub

End Class
End Namespace
