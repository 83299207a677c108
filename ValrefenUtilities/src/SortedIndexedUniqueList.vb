Imports C5

''' <summary>
''' Order and uniqueness both come from CompareTo; items that compare equal are duplicates even when
''' they are different objects.
''' </summary>
Public Class SortedIndexedUniqueList(Of T As {IComparable(Of T), ICloneable})
    Inherits LoopedListWithEvents(Of T)

#Region "Constructors"
    Sub New(ByVal indexed As Boolean)
        MyBase.New()
        Me.Indexed = indexed
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Needs to be set by constructor.
    ''' </summary>
    ''' <remarks>
    ''' It would be best if the object doesn't implement an Index in IComparable
    ''' but that would require restructuring so we might as well do the easy way now.
    ''' </remarks>
    Public Property Indexed As Boolean
#End Region

#Region "Methods"
    Public Overloads Function Add(ByVal item As T) As T

        ' Find the index to add this item into the sorted list
        Dim index As Integer = list.BinarySearch(item)

        ' If the binary search returns a negative value 
        ' That means the item is not in the list
        If index < 0 Then

            ' Convert the negative value into the index to insert
            index = Not index

            ' Cancel Event.  You can cancel an event if an item 
            ' with this unique identifier already exists in the list
            Dim e As New ListEventArgs(Of T)(index, item, False)
            ' A handler that sets Cancel stops the insert, and Nothing is returned.
            OnAdding(e)
            If e.Cancel Then Return Nothing

            ' Add the item
            list.Insert(index, item)
            OnAdded(e)

            ' Return the item
            Return e.Item

            ' If the binary search returns a positive value
        Else

            ' Fire event.  
            ' You can change the item if an item with this index already exists
            Dim e As New ListEventArgs(Of T)(index, item, True)
            ' An equal item is already stored: handlers are still told, but Cancel is ignored and
            ' the stored item is returned.
            OnAdding(e)

            ' Now simply return the original item, since it's already in the list
            Return list(index)

        End If


    End Function
    Public Overrides Sub Insert(ByVal index As Integer, ByVal item As T)
        ' Position is fixed by sort order, so inserting at a chosen index could break the binary
        ' searches.
        Throw New NotImplementedException("This method is not implemented because this is a sorted list.  Use the Add function instead.")
    End Sub

#Region "Remove and RemoveAt"
    Public Overloads Function Remove(ByVal item As T) As T

        ' Find the index to remove this item from the sorted list
        Dim index As Integer = list.BinarySearch(item)

        ' If the binary search returns a negative value 
        ' That means the item is not in the list
        If index < 0 Then
            Dim e As New ListEventArgs(Of T)(item, False)
            ' This fires even when nothing matches; the list stays unchanged.
            OnRemoving(e)
            Return Nothing

            ' If the binary search returns a positive value
        Else
            Return RemoveAt(index)

        End If

    End Function
    Public Overloads Function RemoveAt(ByVal index As Integer) As T
        Dim value As T = list(index)
        Dim e As New ListEventArgs(Of T)(index, value, True)
        OnRemoving(e)
        If e.Cancel Then
            Return Nothing
        Else
            list.RemoveAt(index)
            OnRemoved(e)
            Return value
        End If
    End Function
#End Region

    Default Public Overrides Property Item(ByVal index As Integer) As T
        Get
            ' A clone is handed out because editing the stored item in place could move it out of
            ' sort order.
            Return CType(list(index).Clone, T)
        End Get
        Set(ByVal value As T)
            Throw New NotImplementedException("This method is not implemented because this is a sorted list.  Use the Add/Remove functions instead.")
        End Set
    End Property
    Public Overrides Function Contains(ByVal item As T) As Boolean
        Return list.BinarySearch(item) >= 0
    End Function
    Public Overrides Function IndexOf(ByVal item As T) As Integer
        ' When absent this returns the complement of the insertion point, not -1: an item
        ' belonging at index 2 gives -3.
        Return list.BinarySearch(item)
    End Function

#End Region

End Class
