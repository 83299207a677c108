Namespace ValrefenMath

    ''' <summary>
    ''' Shared numeric helpers: comparison within a tolerance, bounding, rounding and magnitudes.
    ''' </summary>
    Public NotInheritable Class ValrefenMath

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Default comparer of doubles, within 1e-6.
        ''' </summary>
        Public Shared Property DoubleComparer As New ValueComparerDoublePrecision()

        ''' <summary>
        ''' Returns a bounded value. With exclusive bounds, the result stays one tolerance inside them.
        ''' </summary>
        Public Shared Function Bound(ByVal value As Double, ByVal minimum As Double, ByVal maximum As Double, ByVal exclusiveMinimum As Boolean, ByVal exclusiveMaximum As Boolean) As Double
            Return Math.Min(Math.Max(value, If(exclusiveMinimum, minimum + DoubleComparer.AbsoluteAllowableError, minimum)),
                            If(exclusiveMaximum, maximum - DoubleComparer.AbsoluteAllowableError, maximum))
        End Function

        ''' <summary>
        ''' Rounds a value to the given number of significant figures.
        ''' </summary>
        Public Shared Function RoundToSignificantFigures(ByVal value As Double, ByVal significantFigures As Integer) As Double
            If significantFigures = 0 OrElse DoubleComparer.Compare(value, 0) = 0 Then Return 0
            Dim magnitude = Math.Pow(10, Math.Floor(Math.Log10(Math.Abs(value))) + 1)
            Return magnitude * Math.Round(value / magnitude, significantFigures, MidpointRounding.AwayFromZero)
        End Function

        ''' <summary>
        ''' Returns the next lowest power of 10 of the magnitude of the value.
        ''' </summary>
        Public Shared Function FloorMagnitude(ByVal x As Double) As Double
            Return If(x <> 0, Math.Pow(10, Math.Floor(Math.Log10(x))), 0)
        End Function

        ''' <summary>
        ''' Returns the smallest multiple that is not less than the value.
        ''' </summary>
        Public Shared Function CeilingNearest(ByVal value As Double, ByVal multiple As Double) As Double
            Return If(multiple <> 0, Math.Ceiling(value / multiple) * multiple, 0)
        End Function
    End Class
End Namespace
