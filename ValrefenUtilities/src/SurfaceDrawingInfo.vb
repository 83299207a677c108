' Holds the fill and line colors, transparencies, line width and visibility flags for drawing a
' surface, in a form a DataContractSerializer can write and read back. Each constructor sets only
' its own parameters, and every other property keeps its initializer or type default.
#Region "Main Classes and Types"

<Runtime.Serialization.DataContract(Namespace:="")> _
Public Class SurfaceDrawingInfo
    ''' <summary>
    ''' Leaves a gray fill, a black line, zero transparencies and width, and every flag False.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal fillColor As ValrefenColor, ByVal lineColor As ValrefenColor)
        Me.FillColor = fillColor
        Me.LineColor = lineColor
    End Sub

    ''' <summary>
    ''' The line color stays at its black default here.
    ''' </summary>
    Public Sub New(ByVal fillColor As ValrefenColor, ByVal fillTransparency As Double)
        Me.FillColor = fillColor
        Me.FillTransparency = fillTransparency
    End Sub

    Public Sub New(ByVal lineColor As ValrefenColor, ByVal lineTransparency As Double, ByVal fillColor As ValrefenColor, ByVal fillTransparency As Double)
        Me.LineColor = lineColor
        Me.LineTransparency = lineTransparency
        Me.FillColor = fillColor
        Me.FillTransparency = fillTransparency
    End Sub

    <Runtime.Serialization.DataMember()> _
    Public Property FillColor As ValrefenColor = New ValrefenColor(0.5, 0.5, 0.5)
    <Runtime.Serialization.DataMember()> _
    Public Property FillTransparency As Double
    <Runtime.Serialization.DataMember()> _
    Public Property LineColor As ValrefenColor = New ValrefenColor(0, 0, 0)
    <Runtime.Serialization.DataMember()> _
    Public Property LineTransparency As Double
    <Runtime.Serialization.DataMember()> _
    Public Property LineWidth As Double = 0
    <Runtime.Serialization.DataMember()> _
    Public Property FillsAlwaysVisible As Boolean
    <Runtime.Serialization.DataMember()> _
    Public Property LinesAlwaysVisible As Boolean
    <Runtime.Serialization.DataMember()> _
    Public Property Removed As Boolean
End Class

#End Region
