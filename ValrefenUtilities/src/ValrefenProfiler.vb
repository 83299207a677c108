''' <summary>
''' Keeps named timing and count records keyed by string, all measured against one shared Stopwatch.
''' Start and Stop nest through a stack. While a child runs, its parent is paused, so each record
''' reports both its own time and its time including children. Toggle and Increment work on records
''' without touching the stack. Every recording call does nothing unless Enabled is True, and
''' ShowReport passes the records to a grid dialog.
''' </summary>
Public Class ValrefenProfiler

    ''' <summary>
    ''' Enabled defaults to False, so this shared instance records nothing until it is switched on.
    ''' </summary>
    Public Shared Profiler As New ValrefenProfiler("Default Profiler")

    Public Property Name As String
    Public Sub New(ByVal name As String)
        Me.Name = name
    End Sub

    Private Watch As Stopwatch = Stopwatch.StartNew()
    Private Records As New Dictionary(Of String, ValrefenProfilerRecord)
    Private Stack As New Stack(Of ValrefenProfilerRecord)

    ''' <summary>
    ''' Enabled is left unchanged. Restarting the clock makes tick values from before the clear
    ''' meaningless.
    ''' </summary>
    Public Sub Clear()
        Records.Clear()
        Stack.Clear()
        Watch = Stopwatch.StartNew()
    End Sub

    Public Property Enabled As Boolean

    ''' <summary>
    ''' A record's name is fixed the first time its key is seen. Later names given for the same key
    ''' are ignored.
    ''' </summary>
    Public Sub Start(ByVal key As String, ByVal name As String)
        If Not Enabled Then Return

        Dim record As ValrefenProfilerRecord = Nothing
        If Not Records.TryGetValue(key, record) Then
            record = New ValrefenProfilerRecord(key, name)
            Records.Add(key, record)
        End If
        Dim ticks As Long = Watch.ElapsedTicks
        ' The parent is paused at the same tick as the child starts. The child's time then counts
        ' in the parent's TimeWithChildren but not in its Time.
        ' A record started again inside itself is not paused.
        If Stack.Count > 0 AndAlso Stack.Peek() IsNot record Then
            Dim r2 = Stack.Peek()
            r2.Pause(ticks)
        End If
        ' The record is pushed even when it is re-entered, so every Start needs its own matching
        ' Stop.
        Stack.Push(record)
        record.Start(ticks)
    End Sub

    Public Sub [Stop](ByVal key As String)
        If Not Enabled Then Return

        ' An unknown key throws KeyNotFoundException from the dictionary. An empty stack makes
        ' Peek throw InvalidOperationException.
        Dim record As ValrefenProfilerRecord = Records(key)
        If Object.ReferenceEquals(record, Stack.Peek()) Then
            Dim ticks As Long = Watch.ElapsedTicks
            Dim r As ValrefenProfilerRecord = Stack.Pop()
            r.Stop(ticks)
            ' The parent resumes at the same tick the child stopped. For example, if A starts at
            ' 100, B runs from 150 to 190, and A stops at 250, then A has 150 ticks with children
            ' and 110 ticks of its own time.
            If Stack.Count > 0 AndAlso Stack.Peek() IsNot r Then
                Dim r2 = Stack.Peek()
                r2.Resume(ticks)
            End If
        Else
            Throw New Exception("Something is wrong with the profiler stack.")
        End If
    End Sub

    ''' <summary>
    ''' Working outside the stack means this never pauses an enclosing record, so toggled time is
    ''' also counted in the parent's own Time.
    ''' </summary>
    Public Sub Toggle(ByVal key As String, ByVal name As String)
        If Not Enabled Then Return

        Dim record As ValrefenProfilerRecord = Nothing
        If Not Records.TryGetValue(key, record) Then
            record = New ValrefenProfilerRecord(key, name)
            Records.Add(key, record)
        End If
        If record.IsRunning() Then
            record.Stop(Watch.ElapsedTicks)
        Else
            record.Start(Watch.ElapsedTicks)
        End If
    End Sub

    ''' <summary>
    ''' Counts are kept separately from timing, and this call does not start or stop the record.
    ''' </summary>
    Public Sub Increment(ByVal key As String, ByVal name As String)
        If Not Enabled Then Return

        Dim record As ValrefenProfilerRecord = Nothing
        If Not Records.TryGetValue(key, record) Then
            record = New ValrefenProfilerRecord(key, name)
            Records.Add(key, record)
        End If
        record.Increment()
    End Sub

    Public Sub ShowReport()
        Using gridForm As New GridForm("ValrefenProfiler Results:  " & Me.Name, Records.Values.ToList)
            gridForm.ShowDialog()
        End Using
    End Sub

    Private Class ValrefenProfilerRecord
        Public Sub New(ByVal key As String, ByVal name As String)
            Me.Key = key
            Me.Name = name
        End Sub

        Private Property Key As String
        Public Property Name As String

        ''' <summary>
        ''' Started and Paused hold Stopwatch ticks, and 0 means "not running" or "not paused".
        ''' Depth counts nested Starts that are still open.
        ''' </summary>
        Private _Count As Long
        Private TotalTicks As Long
        Private Started As Long
        Private PausedTicks As Long
        Private Paused As Long
        Private StartCount As Long
        Private StopCount As Long
        Private Depth As Long

        Public ReadOnly Property Time() As Double
            Get
                Return (Me.TotalSpan - Me.PausedSpan).TotalSeconds
            End Get
        End Property

        Public ReadOnly Property TimeWithChildren() As Double
            Get
                Return Me.TotalSpan.TotalSeconds
            End Get
        End Property


        ''' <summary>
        ''' This counts completed start/stop pairs. A negative value marks a record that has been
        ''' started more often than stopped. For example, 3 starts and 2 stops gives -3.
        ''' </summary>
        Public ReadOnly Property ImplicitCount() As Long
            Get
                If Me.StartCount = Me.StopCount Then
                    Return Me.StartCount
                Else
                    Return -Me.StartCount
                End If
            End Get
        End Property

        Public ReadOnly Property Count() As Long
            Get
                Return _Count
            End Get
        End Property

        Public Sub Increment()
            _Count += 1
        End Sub

        Public Sub Start(ByVal ticks As Long)
            ' A Start while already running keeps the first tick and count and only adds a level.
            If Me.Started = 0 Then
                Me.Started = ticks
                Me.StartCount += 1
            End If
            Me.Depth += 1
        End Sub

        ''' <summary>
        ''' Only the outermost Stop, when Depth reaches 0, adds elapsed ticks. For example, Started
        ''' 100 and stopped at 250 adds 150.
        ''' </summary>
        Public Sub [Stop](ByVal ticks As Long)
            Me.Depth -= 1
            If Me.Depth > 0 Then Return
            Me.TotalTicks += ticks - Me.Started
            Me.StopCount += 1
            Me.Started = 0
        End Sub

        ''' <summary>
        ''' Only the first pause tick is kept, so repeated pauses do not move it.
        ''' </summary>
        Public Sub Pause(ByVal ticks As Long)
            If Me.IsRunning() AndAlso Me.Paused = 0 Then
                Me.Paused = ticks
            End If
        End Sub

        Public Sub [Resume](ByVal ticks As Long)
            If Me.IsRunning() Then
                Me.PausedTicks += ticks - Me.Paused
                Me.Paused = 0
            End If
        End Sub

        Public Function IsRunning() As Boolean
            Return Me.Started > 0
        End Function

        Public Function IsPaused() As Boolean
            Return Me.IsRunning() AndAlso Me.Paused > 0
        End Function

        Private ReadOnly Property TotalSpan() As TimeSpan
            Get
                ' ElapsedTicks are in Stopwatch.Frequency units. For example, 20,000,000 ticks at
                ' a frequency of 10,000,000 is 2 seconds.
                Return TimeSpan.FromSeconds(Me.TotalTicks / Stopwatch.Frequency)
            End Get
        End Property

        Private ReadOnly Property PausedSpan() As TimeSpan
            Get
                Return TimeSpan.FromSeconds(Me.PausedTicks / Stopwatch.Frequency)
            End Get
        End Property
    End Class
End Class
