Imports System.Runtime.Serialization

Namespace CalcPoints
''' <summary>
''' An empty Namespace gives the serialized data contract no XML namespace.
''' </summary>
<DataContract(Namespace:="")> _
Public Class MultiValueCalcPoint
    Implements ICalcPoint, IMultiValue

    <DataMember()> _
    Public Property Position As Vector3 Implements ICalcPoint.Position
    ''' <summary>
    ''' DataMember includes the list in serialization, and Overridable lets subclasses replace the
    ''' property.
    ''' </summary>
    <DataMember()> _
    Public Overridable Property Values As ValuesList Implements IMultiValue.Values
    ''' <summary>
    ''' Gives both members fresh instances. DataContractSerializer does not run constructors, so
    ''' deserialized objects get their members only from the data.
    ''' </summary>
    Public Sub New()
        Me.Position = New Vector3()
        Me.Values = New ValuesList
    End Sub
    Public Sub New(position As Vector3)
        Me.Position = position
        ' Values starts as an empty list here and in the parameterless constructor.
        Me.Values = New ValuesList
    End Sub
    Public Sub New(position As Vector3, values As ValuesList)
        Me.Position = position
        Me.Values = values
    End Sub

    ''' <summary>
    ''' Overridden by directional subclasses, which call this first to move the position.
    ''' </summary>
    Public Overridable Sub Transform(transform As Transform3) Implements ICalcPoint.Transform
        ' Values is left unchanged; only Position is transformed.
        Me.Position.Transform(transform)
    End Sub

End Class
End Namespace
