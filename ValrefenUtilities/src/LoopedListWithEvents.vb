' Wraps a List(Of T) behind IList(Of T) and raises a before-event and an after-event around each
' add, insert, remove, replace and clear. Each before-event receives a ListEventArgs whose Cancel
' flag stops the change. Every indexed member first passes its index through AdjustIndex, which
' wraps it around Count so the list behaves as a ring. When T implements INotifyPropertyChanged,
' each non-null item is subscribed when it enters the list and unsubscribed when it leaves, and
' its PropertyChanged is re-raised as ItemNotifyPropertyChanged. ConsumeItemEventHandlers gates
' that bookkeeping and is set by the constructor or after deserialization.
Imports System.Runtime.Serialization
Imports System.ComponentModel

''' <summary>
''' A looped list, wrapping List, and adding events.
''' </summary>
<DataContract(Namespace:="")>
Public Class LoopedListWithEvents(Of T)
    Implements IList(Of T)

    'Using a real List is good enough.
    <DataMember()>
    Protected Property list As List(Of T)

    ''' <summary>
    ''' True if T inherits INotifyPropertyChanged.
    ''' Otherwise, False.
    ''' </summary>
    Private ConsumeItemEventHandlers As Boolean

    ''' <summary>
    ''' DataContractSerializer does not run this constructor, so ConsumeItemEventHandlers is
    ''' set again once deserialization completes.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.list = New List(Of T)

        ' The test is on the declared type T, not on the runtime items, so with T = Object nothing
        ' is subscribed even if the items implement the interface.
        If GetType(INotifyPropertyChanged).IsAssignableFrom(GetType(T)) Then
            ConsumeItemEventHandlers = True
        End If
    End Sub

    <OnDeserialized()>
    Private Sub HookItemsAfterDeserialization(context As StreamingContext)
        ' Event subscriptions are not part of the serialized data, so each restored non-null item
        ' is hooked again here, mirroring what Add and Insert do.
        If GetType(INotifyPropertyChanged).IsAssignableFrom(GetType(T)) Then
            ConsumeItemEventHandlers = True
            For Each i As T In list
                If i IsNot Nothing Then AddHandler DirectCast(i, INotifyPropertyChanged).PropertyChanged, AddressOf OnItemNotifyPropertyChanged
            Next
        End If
    End Sub

    ''' <summary>
    ''' The before-events (Adding, Inserting, Removing, ItemChanging) share one ListEventArgs
    ''' instance with their after-events, so the after-event handlers see whatever the before-event
    ''' handlers left in it.
    ''' </summary>
    Public Event Adding(ByVal sender As LoopedListWithEvents(Of T), ByVal e As ListEventArgs(Of T))
    Public Event Added(ByVal sender As LoopedListWithEvents(Of T), ByVal e As ListEventArgs(Of T))
    Public Event Inserting(ByVal sender As LoopedListWithEvents(Of T), ByVal e As ListEventArgs(Of T))
    Public Event Inserted(ByVal sender As LoopedListWithEvents(Of T), ByVal e As ListEventArgs(Of T))
    Public Event Removing(ByVal sender As LoopedListWithEvents(Of T), ByVal e As ListEventArgs(Of T))
    Public Event Removed(ByVal sender As LoopedListWithEvents(Of T), ByVal e As ListEventArgs(Of T))
    Public Event ItemChanging(ByVal sender As LoopedListWithEvents(Of T), ByVal e As ListEventArgs(Of T))
    Public Event ItemChanged(ByVal sender As LoopedListWithEvents(Of T), ByVal e As ListEventArgs(Of T))
    Public Event Clearing(ByVal sender As LoopedListWithEvents(Of T), ByVal e As ListEventArgs(Of T))
    Public Event Cleared(ByVal sender As LoopedListWithEvents(Of T), ByVal e As ListEventArgs(Of T))
    Public Event ItemNotifyPropertyChanged(ByVal sender As T, ByVal e As PropertyChangedEventArgs)

    Public Sub OnAdding(ByVal e As ListEventArgs(Of T))
        RaiseEvent Adding(Me, e)
    End Sub
    Public Sub OnAdded(ByVal e As ListEventArgs(Of T))
        RaiseEvent Added(Me, e)
    End Sub
    Public Sub OnInserting(ByVal e As ListEventArgs(Of T))
        RaiseEvent Inserting(Me, e)
    End Sub
    Public Sub OnInserted(ByVal e As ListEventArgs(Of T))
        RaiseEvent Inserted(Me, e)
    End Sub
    Public Sub OnRemoving(ByVal e As ListEventArgs(Of T))
        RaiseEvent Removing(Me, e)
    End Sub
    Public Sub OnRemoved(ByVal e As ListEventArgs(Of T))
        RaiseEvent Removed(Me, e)
    End Sub
    Public Sub OnItemChanging(ByVal e As ListEventArgs(Of T))
        RaiseEvent ItemChanging(Me, e)
    End Sub
    Public Sub OnItemChanged(ByVal e As ListEventArgs(Of T))
        RaiseEvent ItemChanged(Me, e)
    End Sub
    Public Sub OnClearing()
        RaiseEvent Clearing(Me, Nothing)
    End Sub
    Public Sub OnCleared()
        RaiseEvent Cleared(Me, Nothing)
    End Sub
    Public Sub OnItemNotifyPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        ' Only senders of type T are forwarded; other senders are dropped silently.
        If TypeOf sender Is T Then
            RaiseEvent ItemNotifyPropertyChanged(DirectCast(sender, T), e)
        End If
    End Sub

    ''' <summary>
    ''' Wraps an index into 0 to Count-1 using Mod. For example, with Count 5, index 7 becomes 2,
    ''' and index -6 becomes -1 Mod 5 = -1, then -1 + 5 = 4. On an empty list the index is left
    ''' unchanged, so a following list(index) throws.
    ''' </summary>
    Protected Sub AdjustIndex(ByRef index As Integer)
        If list.Count = 0 Then Exit Sub
        If index >= list.Count OrElse index < 0 Then
            index = index Mod list.Count
            If index < 0 Then index += list.Count
        End If
    End Sub

    Public Overridable Sub Add(item As T) Implements ICollection(Of T).Add
        ' The index carried is list.Count, which is the position the item will occupy once it is
        ' appended.
        Dim ae As New ListEventArgs(Of T)(list.Count, item)
        OnAdding(ae)
        If ae.Cancel Then Exit Sub
        ' ae.Item is read back after Adding, so the stored item is whatever the args hold after
        ' the handlers have run.
        list.Add(ae.Item)
        If ConsumeItemEventHandlers AndAlso ae.Item IsNot Nothing Then
            AddHandler DirectCast(ae.Item, INotifyPropertyChanged).PropertyChanged, AddressOf OnItemNotifyPropertyChanged
        End If
        OnAdded(ae)
    End Sub

    Public Overridable Sub Insert(ByVal index As Int32, ByVal item As T) Implements IList(Of T).Insert
        ' Because the index wraps, an index equal to Count becomes 0. With Count 3, Insert(3, x)
        ' puts x at the front, so appending goes through Add.
        AdjustIndex(index)

        Dim ae As New ListEventArgs(Of T)(index, item)
        OnInserting(ae)
        If ae.Cancel Then Exit Sub
        ' ae.Index is used as the handlers left it and is not wrapped again.
        list.Insert(ae.Index, ae.Item)
        If ConsumeItemEventHandlers AndAlso ae.Item IsNot Nothing Then AddHandler DirectCast(ae.Item, INotifyPropertyChanged).PropertyChanged, AddressOf OnItemNotifyPropertyChanged
        OnInserted(ae)
    End Sub

    Public Overridable Function Remove(item As T) As Boolean Implements ICollection(Of T).Remove
        ' Remove works by value, so these args carry no meaningful position.
        Dim ae As New ListEventArgs(Of T)(item)
        OnRemoving(ae)
        If ae.Cancel Then
            Return False
        End If
        ' The item is unsubscribed before it is looked up. Removed is raised whether or not the
        ' item was found, and ae.Exists tells its handlers which case occurred.
        If ConsumeItemEventHandlers AndAlso item IsNot Nothing Then RemoveHandler DirectCast(item, INotifyPropertyChanged).PropertyChanged, AddressOf OnItemNotifyPropertyChanged
        ae.Exists = list.Remove(item)
        OnRemoved(ae)
        Return ae.Exists
    End Function

    Public Overridable Sub RemoveAt(ByVal index As Int32) Implements IList(Of T).RemoveAt
        AdjustIndex(index)
        ' The args capture the item before removal. The unsubscribe below also reads list(index)
        ' before RemoveAt, because afterwards that slot holds a different item.
        Dim ae As New ListEventArgs(Of T)(index, list(index))
        OnRemoving(ae)
        If ae.Cancel Then Exit Sub
        If ConsumeItemEventHandlers AndAlso list(index) IsNot Nothing Then RemoveHandler DirectCast(list(index), INotifyPropertyChanged).PropertyChanged, AddressOf OnItemNotifyPropertyChanged
        list.RemoveAt(index)
        OnRemoved(ae)
    End Sub

    Default Public Overridable Property Item(ByVal index As Int32) As T Implements IList(Of T).Item
        Get
            AdjustIndex(index)
            Return list(index)
        End Get
        Set(value As T)
            AdjustIndex(index)
            ' ItemChanging sees the old item. ae.Item is replaced with the new value before
            ' ItemChanged, so the two events report the old and new item at the same index.
            ' Handlers can cancel, but the stored value is always value.
            Dim ae As New ListEventArgs(Of T)(index, list(index))
            OnItemChanging(ae)
            If ae.Cancel Then Exit Property
            If ConsumeItemEventHandlers AndAlso list(index) IsNot Nothing Then RemoveHandler DirectCast(list(index), INotifyPropertyChanged).PropertyChanged, AddressOf OnItemNotifyPropertyChanged
            list(index) = value
            If ConsumeItemEventHandlers AndAlso value IsNot Nothing Then AddHandler DirectCast(value, INotifyPropertyChanged).PropertyChanged, AddressOf OnItemNotifyPropertyChanged
            ae.Item = value
            OnItemChanged(ae)
        End Set
    End Property

    Public Overridable ReadOnly Property Count() As Integer Implements ICollection(Of T).Count
        Get
            Return list.Count
        End Get
    End Property

    Public Overridable Function Contains(item As T) As Boolean Implements ICollection(Of T).Contains
        Return list.Contains(item)
    End Function

    Public Overridable Function IndexOf(item As T) As Int32 Implements IList(Of T).IndexOf
        ' A missing item yields -1, and passing that to Item wraps to the last element.
        Return list.IndexOf(item)
    End Function

    Public Overridable Sub Clear() Implements ICollection(Of T).Clear
        ' Clearing and Cleared pass Nothing as their args, so a clear cannot be cancelled and
        ' handlers must not read e.
        OnClearing()
        If ConsumeItemEventHandlers Then
            ' Every item is unhooked while the list still holds it, because after list.Clear
            ' nothing references them.
            For Each i As T In list
                If i IsNot Nothing Then RemoveHandler DirectCast(i, INotifyPropertyChanged).PropertyChanged, AddressOf OnItemNotifyPropertyChanged
            Next
        End If
        list.Clear()
        OnCleared()
    End Sub

    Public Overridable Sub CopyTo(array() As T, ByVal arrayIndex As Int32) Implements ICollection(Of T).CopyTo
        list.CopyTo(array, arrayIndex)
    End Sub

    Public Overridable ReadOnly Property IsReadOnly() As Boolean Implements ICollection(Of T).IsReadOnly
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Both enumerators come straight from the inner List, so changing the list during a For Each
    ''' fails as it does for List.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return list.GetEnumerator
    End Function

    Public Function GetEnumerator1() As IEnumerator Implements Global.System.Collections.IEnumerable.GetEnumerator
        Return list.GetEnumerator
    End Function

    ''' <summary>
    ''' Neither Reverse overload raises events, and the ranged overload uses List's own bounds
    ''' checks rather than AdjustIndex.
    ''' </summary>
    Public Sub Reverse()
        list.Reverse()
    End Sub

    Public Sub Reverse(index As Integer, count As Integer)
        list.Reverse(index, count)
    End Sub


End Class
