''' <summary>
''' Holds the outcome of laying out items in a region as a data-contract serializable object: a
''' count criterion, a rectangular layout, an origin and the item list. The valid and invalid
''' subsets are built lazily from Items and then cached. Clear empties Items and drops both caches.
''' Transform applies one transform to the origin and to every item.
''' </summary>
<System.Runtime.Serialization.DataContract([Namespace]:="")>
Public Class RegionLayoutResult

#Region "Constructor"
    Sub New()
        ' Hehehehe this is empty.
    End Sub
#End Region

#Region "General Properties"
    <System.Runtime.Serialization.DataMember()> Public Property ItemCount As Criterion
    <System.Runtime.Serialization.DataMember()> Public Property RectangularLayout As RectangularLayout
    <System.Runtime.Serialization.DataMember()> Public Property ItemOrigin As Vector3
    <System.Runtime.Serialization.DataMember()> Public Property Items As List(Of RegionLayoutItem)
    Private _ValidItems As List(Of RegionLayoutItem)
    Public ReadOnly Property ValidItems As List(Of RegionLayoutItem)
        Get
            ' Built on the first read by filtering Items on IsValid, then reused. Only Clear
            ' resets it, so the list keeps the items that were valid at that first read.
            If _ValidItems Is Nothing Then _ValidItems = (From x In Items Where x.IsValid).ToList
            Return _ValidItems
        End Get
    End Property
    Private _InvalidItems As List(Of RegionLayoutItem)
    Public ReadOnly Property InvalidItems As List(Of RegionLayoutItem)
        Get
            If _InvalidItems Is Nothing Then _InvalidItems = (From x In Items Where Not x.IsValid).ToList
            Return _InvalidItems
        End Get
    End Property
#End Region

#Region "Public Methods"
    Public Sub Clear()
        Items.Clear()
        ' Dropping both caches makes the next read of ValidItems or InvalidItems rebuild from the
        ' now empty Items, which gives empty lists.
        _ValidItems = Nothing
        _InvalidItems = Nothing
    End Sub
    Public Sub Transform(ByVal transform As Transform3)
        ItemOrigin.Transform(transform)
        Items.ForEach(Sub(x) x.Transform(transform))
    End Sub
#End Region

#Region "Shared Methods"
    ''' <summary>
    ''' Compares two RegionLayoutResult objects and determines whether their valid items share the same positions and rotations.
    ''' </summary>
    Public Shared Function ResultsAreRedundant(ByVal a As RegionLayoutResult,
                                               ByVal b As RegionLayoutResult) As Boolean
        ' Items are paired by index, so two results holding the same valid items in a different
        ' order count as not redundant. Differing counts end the check at once with False.
        If a.ValidItems.Count = b.ValidItems.Count Then
            For i As Integer = 0 To a.ValidItems.Count - 1
                If a.ValidItems(i).Position <> b.ValidItems(i).Position Then Return False
                If Not a.ValidItems(i).Rotation = b.ValidItems(i).Rotation Then Return False
            Next
        Else
            Return False
        End If
        Return True
    End Function
#End Region


End Class
