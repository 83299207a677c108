''' <summary>
''' Tests vectors for equality by whether the wrapped comparer returns zero, and hashes them by
''' combining rounded components.
''' </summary>
Public Class Vector3SinglePrecisionEqualityComparer
    Implements IEqualityComparer(Of Vector3)
    Property Comparer As New Vector3SinglePrecisionComparer

    Public Overloads Function Equals(a As Vector3, b As Vector3) As Boolean Implements IEqualityComparer(Of Vector3).Equals
        Equals = Comparer.Compare(a, b) = 0
    End Function

    Public Overloads Function GetHashCode(vector As Vector3) As Integer Implements IEqualityComparer(Of Vector3).GetHashCode
        ' Precision must be 1 to 16, because Math.Round accepts 0 to 15 decimals; for example,
        ' Precision 2 rounds X 1.25 to 1.3.
        Dim decimals = Comparer.ValueComparer.Precision - 1
        Dim resultHashCode As Long = 17
        resultHashCode = (resultHashCode * 23) + CSng(Math.Round(vector.X, decimals, MidpointRounding.AwayFromZero)).GetHashCode
        resultHashCode = (resultHashCode * 23) + CSng(Math.Round(vector.Y, decimals, MidpointRounding.AwayFromZero)).GetHashCode
        resultHashCode = (resultHashCode * 23) + CSng(Math.Round(vector.Z, decimals, MidpointRounding.AwayFromZero)).GetHashCode
        ' The 17/23 combination stays within Long, and its hash folds the result back to an
        ' Integer.
        GetHashCode = resultHashCode.GetHashCode
    End Function
End Class
