' Illuminance calculation point that stores total illuminance in slot 0 and direct illuminance in
' slot 1 of the inherited Values list. Interreflected illuminance is derived as the difference
' between them. Every constructor calls InitializeValues, so both slots exist before any accessor
' indexes into the list.
Imports System.Runtime.Serialization

Namespace CalcPoints
<DataContract(Namespace:="")> _
Public Class IlluminanceCalcPoint
    Inherits MultiValueCalcPoint
    Public Sub New()
        Me.Position = New Vector3()
        InitializeValues()
    End Sub
    Public Sub New(position As Vector3)
        Me.Position = position
        InitializeValues()
    End Sub
    ''' <summary>
    ''' InitializeValues must run before Total and Direct are assigned, because their setters write
    ''' into the list by index.
    ''' </summary>
    Public Sub New(position As Vector3, total As Double, direct As Double)
        Me.Position = position
        InitializeValues()
        Me.Total = total
        Me.Direct = direct
    End Sub
    ''' <summary>
    ''' Replaces any existing Values with a new two-element list of zeros.
    ''' </summary>
    Private Sub InitializeValues()
        Me.Values = New ValuesList()
        Me.Values.Add(0.0)
        Me.Values.Add(0.0)
    End Sub

    Public Property Total() As Double
        Get
            Return Me.Values(0)
        End Get
        Set(value As Double)
            Me.Values(0) = value
        End Set
    End Property
    Public Property Direct() As Double
        Get
            Return Me.Values(1)
        End Get
        Set(value As Double)
            Me.Values(1) = value
        End Set
    End Property
    ''' <summary>
    ''' For example, a Total of 500 and a Direct of 320 give an Interreflected value of 180.
    ''' </summary>
    Public ReadOnly Property Interreflected() As Double
        Get
            Return Me.Total - Me.Direct
        End Get
    End Property

End Class
End Namespace
