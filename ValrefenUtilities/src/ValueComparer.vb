''' <summary>
''' Compares the inequality of two double's based on precision.
''' </summary>
''' <remarks>
''' Improved from:
''' http://blogs.msdn.com/b/ericlippert/archive/2010/10/07/the-two-s-complement-math-cannot-be-trusted.aspx
''' </remarks>
Public Class ValueComparerDoublePrecision
    Implements IComparer(Of Double)

    ''' <summary>
    ''' Precision only feeds the two initializers below, which give 1e-6 by default. Changing it
    ''' after construction does not update either allowable error.
    ''' </summary>
    Public Property Precision As Integer = 6

    Public Property AbsoluteAllowableError As Double = 10.0# ^ -Precision

    Public Property RelativeAllowableError As Double = 10.0# ^ (-Precision)

    Public Function Compare(x As Double, y As Double) As Integer Implements IComparer(Of Double).Compare
        Return Compare(x, y, AbsoluteAllowableError, RelativeAllowableError)
    End Function

    ''' <summary>
    ''' Returns 0 when the values are within tolerance, otherwise the sign of a - b. The
    ''' relative test only runs after the absolute test passes, so values that differ by at
    ''' least the absolute error are never equal. With the defaults, Compare(1000, 1000.5) = -1.
    ''' </summary>
    Public Shared Function Compare(a As Double, b As Double, customAbsoluteAllowableError As Double,
                                   customRelativeAllowableError As Double) As Integer
        Dim diff As Double = a - b
        If Math.Abs(diff) < customAbsoluteAllowableError Then
            ' Necessary but not sufficient for equality.
            ' Either or both might be denormal; just check for near-zero diff.
            If (a < customAbsoluteAllowableError) OrElse (b < customAbsoluteAllowableError) Then
                ' Any value below the absolute error, including every negative value, takes
                ' this branch, so the relative test is skipped.
                Return 0
            End If
            ' Both values are at least the absolute error here, so Math.Max is not zero.
            If Math.Abs(diff / Math.Max(a, b)) < customRelativeAllowableError Then Return 0
        End If
        ' A NaN argument reaches Math.Sign here, and Math.Sign throws ArithmeticException.
        Return Math.Sign(diff)
    End Function
End Class

''' <summary>
''' Compares the inequality of two Single's based on precision.
''' </summary>
''' <remarks>
''' Improved from:
''' http://blogs.msdn.com/b/ericlippert/archive/2010/10/07/the-two-s-complement-math-cannot-be-trusted.aspx
''' </remarks>
Public Class ValueComparerSinglePrecision
    Implements IComparer(Of Single)

    Public Property Precision As Integer = 6

    ''' <summary>
    ''' CSng rounds 1e-6 to the nearest Single value.
    ''' </summary>
    Public Property AbsoluteAllowableError As Single = CSng(10.0# ^ -Precision)

    Public Property RelativeAllowableError As Single = CSng(10.0# ^ (-Precision))

    Public Function Compare(x As Single, y As Single) As Integer Implements IComparer(Of Single).Compare
        Return Compare(x, y, AbsoluteAllowableError, RelativeAllowableError)
    End Function

    ''' <summary>
    ''' This follows the same rules as the Double overload, with the difference computed in
    ''' Single precision.
    ''' </summary>
    Public Shared Function Compare(a As Single, b As Single, customAbsoluteAllowableError As Single,
                                   customRelativeAllowableError As Single) As Integer
        Dim diff As Single = a - b
        If Math.Abs(diff) < customAbsoluteAllowableError Then
            ' Necessary but not sufficient for equality.
            ' Either or both might be denormal; just check for near-zero diff.
            If (a < customAbsoluteAllowableError) OrElse (b < customAbsoluteAllowableError) Then
                Return 0
            End If
            If Math.Abs(diff / Math.Max(a, b)) < customRelativeAllowableError Then Return 0
        End If
        Return Math.Sign(diff)
    End Function
End Class
