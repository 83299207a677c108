''' <summary>
''' Keeps a list of recently viewed objects, including functionality to navigate backward and forward through the list.
''' </summary>
Public Class RecentHistory(Of T)
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Private Sub NotifyPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' The newest item sits at index 0 and Index marks the current item, so Back moves toward the
    ''' end and Forward toward 0.
    ''' </summary>
    Private Items As List(Of T)
    Private _Capacity As Int32
    Public Property Capacity As Int32
        Get
            Return Me._Capacity
        End Get
        Set(value As Int32)
            Me._Capacity = value
            'Remove excess items.
            If Me._Capacity > 0 Then
                Do Until Me.Items.Count <= Me._Capacity
                    Items.RemoveAt(Items.Count - 1)
                Loop
            End If
            Me.Index = Math.Min(Me.Index, Math.Max(Me.Items.Count - 1, 0))
        End Set
    End Property
    Private Index As Int32
    Property AllowDuplicates As Boolean

    ''' <summary>
    ''' Capacity stays 0 here, which Add treats as no limit.
    ''' </summary>
    Public Sub New()
        AllowDuplicates = False
        Items = New List(Of T)()
    End Sub

    Public Sub New(capacity As Int32)
        AllowDuplicates = False
        _Capacity = capacity
        Items = New List(Of T)()
    End Sub
    ''' <summary>
    ''' Clear all items and reset the index.
    ''' </summary>
    Public Sub Clear()
        Me.Items.Clear
        Me.Index = 0
        ' Property names come from lambdas instead of string literals, so renaming either property
        ' keeps these events in step.
        Me.NotifyPropertyChanged(GetMemberInfo(Of RecentHistory(Of T), Boolean)(Function(x) x.ForwardExists).Name)
        Me.NotifyPropertyChanged(GetMemberInfo(Of RecentHistory(Of T), Boolean)(Function(x) x.BackExists).Name)
    End Sub
    ''' <summary>
    ''' Count of items.
    ''' </summary>
    Public ReadOnly Property Count As Integer
        Get
            Return Me.Items.Count
        End Get
    End Property
    ''' <summary>
    ''' The currently selected item.
    ''' </summary>
    Public ReadOnly Property Current As T
        Get
            If Me.Items.Count > 0 Then
                Return Me.Items(Me.Index)
            Else
                ' An empty list yields the default of T.
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' Moves to the next item and returns it.
    ''' </summary>
    Public Function Forward() As T
        ' The list must not be empty, or the lookup below throws. At the newest item the index
        ' stays at 0 and the same item is returned again.
        Me.Index = Math.Max(Me.Index - 1, 0)
        Me.NotifyPropertyChanged(GetMemberInfo(Of RecentHistory(Of T), Boolean)(Function(x) x.ForwardExists).Name)
        Me.NotifyPropertyChanged(GetMemberInfo(Of RecentHistory(Of T), Boolean)(Function(x) x.BackExists).Name)

        Return Me.Items(Me.Index)
    End Function
    ''' <summary>
    ''' Moves to the previous item and returns it.
    ''' </summary>
    Public Function Back() As T
        ' Same precondition as Forward. At the oldest item the index does not move.
        Me.Index = Math.Min(Me.Index + 1, Me.Items.Count - 1)
        Me.NotifyPropertyChanged(GetMemberInfo(Of RecentHistory(Of T), Boolean)(Function(x) x.ForwardExists).Name)
        Me.NotifyPropertyChanged(GetMemberInfo(Of RecentHistory(Of T), Boolean)(Function(x) x.BackExists).Name)

        Return Me.Items(Me.Index)
    End Function
    ''' <summary>
    ''' True if there are any forward items.
    ''' </summary>
    Public ReadOnly Property ForwardExists As Boolean
        Get
            Return Me.Index > 0
        End Get
    End Property
    ''' <summary>
    ''' True if there are any previous items.
    ''' </summary>
    Public ReadOnly Property BackExists As Boolean
        Get
            Return Me.Index < (Me.Items.Count - 1)
        End Get
    End Property
    ''' <summary>
    ''' Adds a new item at the front of the list.
    ''' </summary>
    Public Sub Add(value As T)
        'distroy all forward history
        Do While Me.Index > 0
            ' Items before Index are forward history, and removing from the front shifts the
            ' current item toward 0. For example, [C, B, A] with Index 1 becomes [B, A], and
            ' adding D then gives [D, B, A] with Index 0.
            Me.Items.RemoveAt(0)
            Me.Index -= 1
        Loop
        'If there is a backing history,
        If Not Me.AllowDuplicates Then
            'remove it
            If (Not (Me.Items Is Nothing)) AndAlso (Me.Items.Contains(value)) Then Me.Items.Remove(value)
        End If
        'add
        If Me.Items.Count = 0 Then
            Me.Items.Add(value)
        Else
            Me.Items.Insert(0, value)
        End If
        Me.Index = 0
        'Clean up backing.
        If _Capacity > 0 Then
            Do While Me.Items.Count > _Capacity
                Me.Items.RemoveAt(Me.Items.Count - 1)
            Loop
        End If
        'Raise notify events
        Me.NotifyPropertyChanged(GetMemberInfo(Of RecentHistory(Of T), Boolean)(Function(x) x.ForwardExists).Name)
        Me.NotifyPropertyChanged(GetMemberInfo(Of RecentHistory(Of T), Boolean)(Function(x) x.BackExists).Name)
    End Sub
End Class
