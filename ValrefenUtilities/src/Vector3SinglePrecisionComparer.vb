''' <summary>
''' Orders vectors lexicographically by X, then Y, then Z, comparing each component through the
''' shared ValueComparer.
''' </summary>
Public Class Vector3SinglePrecisionComparer
    Implements IComparer(Of Vector3)
    Property ValueComparer As New ValueComparerSinglePrecision
    Public Function Compare(a As Vector3, b As Vector3) As Integer Implements IComparer(Of Vector3).Compare
        ' Assigning to the function name sets the result, and each later component is compared
        ' only when the earlier ones tie.
        Compare = ValueComparer.Compare(a.X, b.X)
        If Compare = 0 Then
            Compare = ValueComparer.Compare(a.Y, b.Y)
            If Compare = 0 Then Compare = ValueComparer.Compare(a.Z, b.Z)
        End If
    End Function
End Class
