' Defines a single-valued calculation point that holds a metric, a position, a direction and one
' value, and a grid that owns a calculation point set. Create replaces the grid's CPS with a new
' IlluminanceCalcPointSet2 and then walks through the enumeration of that set and of a separate
' local set of the same type.
Namespace CalcPoints
    ''' <summary>
    ''' For a single-valued point
    ''' </summary>
    Public Class CalcPoint2
        Public Property Metric As CalcPointsMetric
        Public Property Position As Vector3
        Public Property Direction As Vector3
        Public Property Value As Double

        ''' <summary>
        ''' The parameterless constructor leaves every property at its type's default.
        ''' </summary>
        Public Sub New()

        End Sub
        Public Sub New(metric As CalcPointsMetric, position As Vector3, direction As Vector3, value As Double)
            Me.Metric = metric
            Me.Position = position
            Me.Direction = direction
            Me.Value = value
        End Sub

    End Class

    Public Class CalcPointGrid2

#Region " Properties "

        Public Property CPS As CalcPointSet2

#End Region

#Region " Methods "

        Public Sub Create()

            Me.CPS = New IlluminanceCalcPointSet2()

            Dim cps2 As New IlluminanceCalcPointSet2()

            For Each cp As IlluminanceCalcPoint In cps2.GetEnumeratorJrs

            Next

            ' The CType cast succeeds because CPS was assigned an IlluminanceCalcPointSet2 just
            ' above. If another CalcPointSet2 type were assigned first, the cast would throw
            ' InvalidCastException.
            For Each cp As IlluminanceCalcPoint In CType(Me.CPS, IlluminanceCalcPointSet2).GetEnumeratorJrs
            Next
        End Sub

#End Region

    End Class
End Namespace
