Namespace CalcPoints
Public Class DirectionalCalcPoint
    Inherits SingleValueCalcPoint
    Implements IDirectional
    ''' <summary>
    ''' Neither constructor sets Direction.
    ''' </summary>
    Public Sub New(position As Vector3)
        MyBase.New(position)
    End Sub
    ''' <summary>
    ''' Passes value through to the base constructor, which stores it in Value.
    ''' </summary>
    Public Sub New(position As Vector3, value As Double)
        MyBase.New(position, value)
    End Sub
    ''' <summary>
    ''' This class does not override Transform, so under a transform only Position changes.
    ''' </summary>
    Public Property Direction As Vector3 Implements IDirectional.Direction

End Class
End Namespace
