' Provides two job queues nested in Job. Each pairs a Hashtable from job key to job with a
' SortedList from the job's 64-bit ordering value to its key, and both tables are guarded by one
' lock object that several queues may share. List orders jobs by level and then by a process-wide
' insertion counter. TimeList orders them by due time in ticks. When built with a thread name,
' each queue starts a background thread that raises Event, optionally marshalled through a hidden
' form to the constructing thread, and handlers take work with NextJob or PeekAndChange. A job
' belongs to one queue at a time through its JobList field, which Add sets and Remove, NextJob,
' Clear and Dispose reset.
Imports Monitor
Imports System.Collections
Imports System.Windows.Forms
Imports System.Threading

Partial Public Class Job

''' <summary>
''' Reading Handle in the constructor forces the window handle to be created on the constructing
''' thread, so later Invoke calls from the worker thread run on that thread.
''' </summary>
Private Class CAsync
    Inherits Form
    Friend fHandle As IntPtr
    Public Sub New()
        fHandle = Me.Handle
    End Sub
End Class

Public Class List
    Implements System.IDisposable
    Implements IEnumerable

    ''' <summary>
    ''' Set only when InvokeCurrentThread is true; when Nothing, Event is raised directly on the
    ''' worker thread.
    ''' </summary>
    Private _Async As CAsync

    ''' <summary>
    ''' Held for every read and write of the two tables; it may be shared with other lists, so
    ''' holding it also blocks them.
    ''' </summary>
    Private _SyncRoot As Object
    ''' <summary>
    ''' Maps job key to job, while _sorted maps the packed _NextTime to the job key, so index 0 of
    ''' _sorted is the next job to hand out; add and remove paths update both tables together.
    ''' </summary>
    Private _hTable As Hashtable
    Private _sorted As SortedList
    Private _IsDisposed As Boolean

    ''' <summary>
    ''' When true, NextJob returns Nothing and the worker does not raise Event; Clear resets it to
    ''' false.
    ''' </summary>
    Private _disabled As Boolean
    ''' <summary>
    ''' Wakes the worker thread; only the thread-starting constructors create it, so it is Nothing
    ''' in the capacity-only forms.
    ''' </summary>
    Private _delayEvent As AutoResetEvent
    ''' <summary>
    ''' Shared by every List instance, so sequence numbers are unique across lists and grow with
    ''' each Add.
    ''' </summary>
    Private Shared _NextIndex As Long

    ''' <summary>
    ''' Clamps capacity to 256..8192 (100 becomes 256, 10000 becomes 8192), then creates the tables
    ''' and starts the named worker; the thread starts inside the lock, so its first SyncLock waits
    ''' until construction has finished.
    ''' </summary>
    Public Sub New(ByVal capacity As Integer, ByVal ThreadName As String, ByVal InvokeCurrentThread As Boolean, ByVal Enable As Boolean, ByVal SyncRoot As Object)
        If capacity < 256 Then
            capacity = 256
        End If

        If capacity > 8192 Then
            capacity = 8192
        End If

        If SyncRoot Is Nothing Then
            _SyncRoot = Me
        Else
            _SyncRoot = SyncRoot
        End If

        SyncLock _SyncRoot
            _hTable = New Hashtable(capacity)
            _sorted = New SortedList(capacity)
            _delayEvent = New AutoResetEvent(False)
            _disabled = Not Enable

            ' The form is built on the calling thread, and ThreadExit lets the list dispose itself
            ' when that thread ends.
            If InvokeCurrentThread Then
                _Async = New CAsync
                AddHandler Application.ThreadExit, AddressOf _ThreadExit
            End If

            Dim _thread As New Thread(AddressOf _ThreadLoop)
            _thread.Name = ThreadName
            _thread.Start()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Enable defaults to true, and a Nothing SyncRoot makes the list lock on itself.
    ''' </summary>
    Public Sub New(ByVal capacity As Integer, ByVal ThreadName As String, ByVal InvokeCurrentThread As Boolean, Optional ByVal Enable As Boolean = True)
        Me.New(capacity, ThreadName, InvokeCurrentThread, Enable, Nothing)
    End Sub

    ''' <summary>
    ''' Builds a list with no worker thread and no wake event, so this list never raises Event and
    ''' work is taken only by calling NextJob.
    ''' </summary>
    Public Sub New(ByVal capacity As Integer)
        _SyncRoot = Me
        If capacity < 256 Then
            capacity = 256
        End If
        If capacity > 8192 Then
            capacity = 8192
        End If
        _hTable = New Hashtable(capacity)
        _sorted = New SortedList(capacity)
    End Sub

    Public Sub New()
        Me.New(256)
    End Sub

    ''' <summary>
    ''' Disposes only when raised on the thread that owns the form; ThreadExit notifications from
    ''' other threads are ignored.
    ''' </summary>
    Private Sub _ThreadExit(ByVal sender As Object, ByVal e As EventArgs)
        If _Async.InvokeRequired Then
        Else
            Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Exposes the lock so callers can group several calls, or calls on lists sharing this lock,
    ''' into one step.
    ''' </summary>
    Public ReadOnly Property SyncRoot() As Object
        Get
            Return _SyncRoot
        End Get
    End Property

    ''' <summary>
    ''' Copies the jobs into an array in sorted order under the lock and enumerates that snapshot,
    ''' so later changes do not disturb an enumeration in progress; an empty list gives a
    ''' zero-length array.
    ''' </summary>
    Private Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        SyncLock _SyncRoot   ' lock
            Dim _Table(_sorted.Count - 1) As Job
            For _Index As Integer = 0 To _sorted.Count - 1
                _Table(_Index) = _hTable(_sorted.GetByIndex(_Index))
            Next
            Return _Table.GetEnumerator
        End SyncLock
    End Function

    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return _IsDisposed
        End Get
    End Property

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Runs once; the flag is set inside the lock so the worker loop and later calls see the list
    ''' as disposed, and setting the event first releases a worker blocked in WaitOne. Errors are
    ''' skipped by On Error Resume Next, and the form is disposed after the lock is released.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        On Error Resume Next
        If _IsDisposed Then Exit Sub
        SyncLock _SyncRoot
            _IsDisposed = True
            RemoveHandler Application.ThreadExit, AddressOf _ThreadExit
            If _delayEvent IsNot Nothing Then
                _delayEvent.Set()
                _delayEvent.Close()
                _delayEvent = Nothing
            End If
            ' The jobs are released, so they can be added to another list.
            For Each De As DictionaryEntry In _hTable
                CType(De.Value, Job).JobList = Nothing
            Next
            _sorted.Clear()
            _hTable.Clear()
        End SyncLock
        If _Async IsNot Nothing Then _Async.Dispose()
    End Sub

    ''' <summary>
    ''' Adds at level 0, the level that sorts first.
    ''' </summary>
    Public Overridable Sub Add(ByVal job As Job)
        Add(job, 0)
    End Sub

    ''' <summary>
    ''' Throws when the job belongs to another list or its key is already present; on success the
    ''' job is owned by this list and the worker is woken.
    ''' </summary>
    Public Overridable Sub Add(ByVal job As Job, ByVal Level As Byte)
        If IsDisposed Then
            Throw New Se.Exception.ObjectDisposed(0, 0, 0)
        End If

        If job Is Nothing Then
            Throw New Se.Exception.Argument.Null(0, 0, 0)
        End If

        ' A job already owned by this list passes this check but is then rejected as a duplicate
        ' key.
        If job.JobList IsNot Nothing AndAlso job.JobList IsNot Me Then
            Throw New Se.Exception.Access.AlreadyInProgress(0, 0, 0)
        End If

        SyncLock _SyncRoot
            If _hTable.ContainsKey(job.Key) Then
                Throw New Se.Exception.Key.DupName(0, 0, 0)
            End If

            ' Lists with their own SyncRoot count at the same time, so the step is atomic.
            Dim _Index As Long = Interlocked.Increment(_NextIndex)

            ' Puts the level in bits 55 to 62 above the sequence number, so lower levels sort
            ' first and earlier adds sort first within a level; level 2 with sequence 7 gives (2
            ' << 55) Or 7, which sorts after every level 0 and level 1 job.
            job._NextTime = _Index Or (CLng(Level) << 55)

            job.JobList = Me
            _sorted.Add(job._NextTime, job.Key)
            _hTable.Add(job.Key, job)
            ' Wakes the worker so it raises Event for the new job.
            If _delayEvent IsNot Nothing Then
                _delayEvent.Set()
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Moves a job to another level but keeps its sequence number, so it keeps its place relative
    ''' to older and newer jobs of the new level.
    ''' </summary>
    Public Overridable Sub Change(ByVal Level As Byte, ByVal job As Job)
        If IsDisposed Then
            Throw New Se.Exception.ObjectDisposed(0, 0, 0)
        End If

        If job Is Nothing Then
            Throw New Se.Exception.Argument.Null(0, 0, 0)
        End If

        SyncLock _SyncRoot
            If job.JobList IsNot Me Then
                Throw New Se.Exception.Access.NotFound(0, 0, 0)
            End If

            ' Same level means the sorted position is already right.
            If job.Level = Level Then Exit Sub

            If Not _hTable.ContainsKey(job.Key) Then
                Throw New Se.Exception.Key.NotFound(0, 0, 0)
            End If

            ' Must happen before _NextTime changes, because the old value is the key under which
            ' the entry is stored.
            _sorted.Remove(job._NextTime)

            ' The mask keeps the low 55 bits, the sequence number, and clears the old level; level
            ' 3 to 1 with sequence 9 turns (3 << 55) Or 9 into 9, then into (1 << 55) Or 9.
            job._NextTime = job._NextTime And &H7FFFFFFFFFFFFF
            job._NextTime = job._NextTime Or (CLng(Level) << 55)
            _sorted.Add(job._NextTime, job.Key)
        End SyncLock
    End Sub

    Public Overridable Function Remove(ByVal job As Job) As Job
        If job Is Nothing Then
            Throw New Se.Exception.Argument.Null(0, 0, 0)
        End If
        Return Remove(job.Key)
    End Function

    ''' <summary>
    ''' Returns Nothing instead of throwing for an unknown key; the removed job's owner is cleared
    ''' so it can be added to any list again.
    ''' </summary>
    Public Overridable Function Remove(ByVal key As Object) As Job
        If IsDisposed Then
            Throw New Se.Exception.ObjectDisposed(0, 0, 0)
        End If
        If key Is Nothing Then
            Throw New Se.Exception.Argument.Null(0, 0, 0)
        End If
        Dim _job As Job
        SyncLock _SyncRoot
            _job = _hTable(key)
            If _job Is Nothing OrElse _sorted.Count = 0 Then
                Return Nothing
            End If

            _hTable.Remove(key)
            _sorted.Remove(_job._NextTime)
            _job.JobList = Nothing
        End SyncLock
        Return _job
    End Function

    ''' <summary>
    ''' Releases every job, empties both tables and also re-enables the list.
    ''' </summary>
    Public Overridable Sub Clear()
        If IsDisposed Then
            Throw New Se.Exception.ObjectDisposed(0, 0, 0)
        End If

        SyncLock _SyncRoot
            For Each De As DictionaryEntry In _hTable
                CType(De.Value, Job).JobList = Nothing
            Next

            _hTable.Clear()
            _sorted.Clear()
            _disabled = False
        End SyncLock
    End Sub

    ''' <summary>
    ''' An unknown key gives Nothing, and a disposed list gives Nothing instead of throwing.
    ''' </summary>
    Public Overridable Function Item(ByVal key As Object) As Job
        If IsDisposed Then
            Return Nothing
        End If

        If key Is Nothing Then
            Throw New Se.Exception.Argument.Null(0, 0, 0)
        End If

        SyncLock _SyncRoot
            Return _hTable(key)
        End SyncLock
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            If IsDisposed Then
                Return 0
            End If

            SyncLock _SyncRoot
                Return _sorted.Count
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Enabling a list that still holds jobs wakes the worker at once; disabling takes effect at
    ''' the worker's next check.
    ''' </summary>
    Property Enabled() As Boolean
        Get
            Return Not _disabled
        End Get
        Set(ByVal value As Boolean)
            SyncLock _SyncRoot
                If value = Not _disabled Then Exit Property
                _disabled = Not value
                If _sorted.Count > 0 AndAlso Not _disabled AndAlso _delayEvent IsNot Nothing Then
                    _delayEvent.Set()
                End If
            End SyncLock
        End Set
    End Property

    ''' <summary>
    ''' The index is the position in service order, so index 0 is the job NextJob would return next.
    ''' </summary>
    Public Overridable Function GetByIndex(ByVal index As Integer) As Job
        If IsDisposed Then Return Nothing
        Dim _Key As Object
        SyncLock _SyncRoot
            If index < 0 OrElse index >= _sorted.Count Then
                Throw New Se.Exception.Argument.OutOfRange(0, 0, 0)
            End If
            _Key = _sorted.GetByIndex(index)
            Return _hTable(_Key)
        End SyncLock
    End Function

    ''' <summary>
    ''' Returns the job key at that position, not the packed ordering value that _sorted uses as its
    ''' key.
    ''' </summary>
    Public Overridable Function GetKey(ByVal index As Integer) As Object
        If IsDisposed Then
            Return Nothing
        End If
        SyncLock _SyncRoot
            If index < 0 OrElse index >= _sorted.Count Then
                Throw New Se.Exception.Argument.OutOfRange(0, 0, 0)
            End If
            Return _sorted.GetByIndex(index)
        End SyncLock
    End Function

    Public Overridable Function Contains(ByVal key As Object) As Boolean
        If IsDisposed Then
            Return False
        End If
        SyncLock _SyncRoot
            Return _hTable.Contains(key)
        End SyncLock
    End Function

    ''' <summary>
    ''' While jobs are waiting and the list is enabled, the loop sets the event itself, so WaitOne
    ''' returns at once and Event is raised on every pass until handlers empty the list with
    ''' NextJob. With nothing to do it waits up to 5 seconds and rechecks, and exceptions are logged
    ''' while the loop keeps running until disposed.
    ''' </summary>
    Private Sub _ThreadLoop()
        While Not _IsDisposed
            Try
                SyncLock _SyncRoot
                    If _sorted.Count > 0 AndAlso Not _disabled AndAlso _delayEvent IsNot Nothing Then
                        _delayEvent.Set()
                    End If
                End SyncLock

                If Not _delayEvent.WaitOne(5000, False) Then Continue While

                If _disabled Then Continue While
                If _IsDisposed Then Continue While

                If _Async Is Nothing Then
                    _OnEvent()
                Else
                    ' Invoke blocks until the handlers finish on the form's thread, so raises from
                    ' this worker never overlap.
                    _Async.Invoke(New Monitor.Event(AddressOf _OnEvent))
                End If
            Catch ex As System.Exception
                Monitor.Write(ex)
            End Try
        End While
    End Sub

    ''' <summary>
    ''' Handler exceptions are logged here instead of reaching the worker loop or travelling back
    ''' through Invoke.
    ''' </summary>
    Private Sub _OnEvent()
        Try
            RaiseEvent [Event]()
        Catch ex As System.Exception
            Monitor.Write(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes and returns the first job in sort order, lowest level and then oldest, or Nothing
    ''' when empty or disabled; resetting _NextTime to 0 clears its level, and clearing JobList lets
    ''' the job be added anywhere again.
    ''' </summary>
    Public Function NextJob() As Job
        If IsDisposed Then Return Nothing

        Dim _job As Job
        Dim _Key As Object
        SyncLock _SyncRoot
            If _sorted.Count = 0 OrElse _disabled Then Return Nothing
            _Key = _sorted.GetByIndex(0)
            _job = _hTable(_Key)
            _sorted.RemoveAt(0)
            _hTable.Remove(_Key)
            _job.JobList = Nothing
            _job._NextTime = 0
            Return _job
        End SyncLock
    End Function

    ''' <summary>
    ''' Raised by the worker while jobs are pending and the list is enabled.
    ''' </summary>
    Public Event [Event]()

End Class ' List

#Region "TimeList"
''' <summary>
''' Orders jobs by due time in ticks instead of by level: each job's _NextTime is now plus its
''' delay, and the worker raises Event when the earliest job falls due.
''' </summary>
Public Class TimeList
    Implements System.IDisposable
    Implements IEnumerable

    Private _SyncRoot As Object
    Private _hTable As Hashtable
    Private _sorted As SortedList
    Private _IsDisposed As Boolean

    Private _Async As CAsync
    ''' <summary>
    ''' Nothing when built without a thread; then Add, Change, Remove, NextJob and PeekAndChange
    ''' raise Event directly on the calling thread where they would otherwise set this event.
    ''' </summary>
    Private _delayEvent As AutoResetEvent

    ''' <summary>
    ''' Clamps capacity like List; there is no Enable flag and no ThreadExit hook, so the form is
    ''' released only by Dispose.
    ''' </summary>
    Public Sub New(ByVal capacity As Integer, ByVal ThreadName As String, ByVal InvokeCurrentThread As Boolean, ByVal SyncRoot As Object)
        If capacity < 256 Then
            capacity = 256
        End If
        If capacity > 8192 Then
            capacity = 8192
        End If
        If SyncRoot Is Nothing Then
            _SyncRoot = Me
        Else
            _SyncRoot = SyncRoot
        End If
        SyncLock _SyncRoot
            _hTable = New Hashtable(capacity)
            _sorted = New SortedList(capacity)
            _delayEvent = New AutoResetEvent(False)
            If InvokeCurrentThread Then
                _Async = New CAsync
            End If
            Dim _thread As New Thread(AddressOf _ThreadLoop)
            _thread.Name = ThreadName
            _thread.Start()
        End SyncLock
    End Sub

    Public Sub New(ByVal capacity As Integer, ByVal ThreadName As String, ByVal InvokeCurrentThread As Boolean)
        Me.New(capacity, ThreadName, InvokeCurrentThread, Nothing)
    End Sub

    ''' <summary>
    ''' No worker thread: Event fires only from the direct raises made by the changing methods.
    ''' </summary>
    Public Sub New(ByVal capacity As Integer)
        _SyncRoot = Me
        If capacity < 256 Then
            capacity = 256
        End If
        If capacity > 8192 Then
            capacity = 8192
        End If
        _hTable = New Hashtable(capacity)
        _sorted = New SortedList(capacity)
    End Sub

    Public Sub New()
        Me.New(256)
    End Sub

    Public ReadOnly Property SyncRoot() As Object
        Get
            Return _SyncRoot
        End Get
    End Property

    Private Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        SyncLock _SyncRoot   ' lock
            Dim _Table(_sorted.Count - 1) As Job
            For _Index As Integer = 0 To _sorted.Count - 1
                _Table(_Index) = _hTable(_sorted.GetByIndex(_Index))
            Next
            Return _Table.GetEnumerator
        End SyncLock
    End Function

    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return _IsDisposed
        End Get
    End Property

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Runs once; setting the event before closing it releases a waiting worker, and every job is
    ''' released from this list.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        On Error Resume Next
        If _IsDisposed Then Exit Sub
        SyncLock _SyncRoot
            _IsDisposed = True
            If _delayEvent IsNot Nothing Then
                _delayEvent.Set()
                _delayEvent.Close()
                _delayEvent = Nothing
            End If
            For Each De As DictionaryEntry In _hTable
                CType(De.Value, Job).JobList = Nothing
            Next
            _sorted.Clear()
            _hTable.Clear()
        End SyncLock
        If _Async IsNot Nothing Then _Async.Dispose()
    End Sub

    ''' <summary>
    ''' The due time is now plus msDelay in ticks, so msDelay 5 adds 5 * 10000 = 50000 ticks; the
    ''' worker is woken only when the new job becomes the earliest, because only then does its wait
    ''' shrink.
    ''' </summary>
    Public Overridable Sub Add(ByVal msDelay As Integer, ByVal job As Job)
        If IsDisposed Then
            Throw New Se.Exception.ObjectDisposed(0, 0, 0)
        End If

        If job Is Nothing Then
            Throw New Se.Exception.Argument.Null(0, 0, 0)
        End If

        If job.JobList IsNot Nothing AndAlso job.JobList IsNot Me Then
            Throw New Se.Exception.Access.AlreadyInProgress(0, 0, 0)
        End If

        If msDelay < 0 Then
            Throw New Se.Exception.Argument.OutOfRange(0, 0, 0)
        End If

        SyncLock _SyncRoot
            If _hTable.ContainsKey(job.Key) Then
                Throw New Se.Exception.Key.DupName(0, 0, 0)
            End If
            Dim _Time As Long = DateTime.PerformanceCounter()
            Dim _Index As Integer

            job._Delay = msDelay
            job._NextTime = _Time + (msDelay * TimeSpan.TicksPerMillisecond)
            job.JobList = Me
            ' Sorted keys must be unique, so a taken due time pushes the job one tick later at a
            ' time until the next slot is free; with 1000, 1001 and 1003 taken, a new 1000 lands
            ' at 1002.
            _Index = _sorted.IndexOfKey(job._NextTime)
            If _Index < 0 Then
                _sorted.Add(job._NextTime, job.Key)
                _hTable.Add(job.Key, job)
                If CType(_sorted.GetKey(0), Long) = job._NextTime Then
                    If _delayEvent Is Nothing Then
                        RaiseEvent [Event]()
                    Else
                        _delayEvent.Set()
                    End If
                End If
            Else
                ' A shifted job lands after an existing entry, so it is never first and needs no
                ' wake-up.
                While True
                    _Index += 1
                    job._NextTime += 1
                    If _Index >= _sorted.Count OrElse CType(_sorted.GetKey(_Index), Long) <> job._NextTime Then
                        _sorted.Add(job._NextTime, job.Key)
                        _hTable.Add(job.Key, job)
                        Exit While
                    End If
                End While
            End If
        End SyncLock
    End Sub

    Public Overridable Sub Change(ByVal msDelay As Integer, ByVal job As Job)
        If job Is Nothing Then
            Throw New Se.Exception.Argument.Null(0, 0, 0)
        End If
        Change(msDelay, job.Key)
    End Sub

    ''' <summary>
    ''' Reschedules to now plus msDelay. The worker is woken if the job was earliest before the
    ''' change or is earliest after it, since either way the first due time moves; otherwise its
    ''' current wait is still right.
    ''' </summary>
    Public Overridable Sub Change(ByVal msDelay As Integer, ByVal key As Object)
        If IsDisposed Then
            Throw New Se.Exception.ObjectDisposed(0, 0, 0)
        End If
        If msDelay < 0 Then
            Throw New Se.Exception.Argument.OutOfRange(0, 0, 0)
        End If
        If key Is Nothing Then
            Throw New Se.Exception.Argument.Null(0, 0, 0)
        End If

        Dim _IsFirstLast As Boolean
        Dim _Index As Integer
        Dim _job As Job

        SyncLock _SyncRoot
            _job = _hTable(key)
            If _job Is Nothing OrElse _sorted.Count = 0 Then
                Throw New Se.Exception.Key.NotFound(0, 0, 0)
            End If

            _IsFirstLast = CType(_sorted.GetKey(0), Long) = _job._NextTime
            ' Removed under the old due time before _NextTime is overwritten, because that value
            ' is the sorted key.
            _sorted.Remove(_job._NextTime)

            Dim _Time As Long = DateTime.PerformanceCounter()

            _job._Delay = msDelay
            _job._NextTime = _Time + (msDelay * TimeSpan.TicksPerMillisecond)
            _Index = _sorted.IndexOfKey(_job._NextTime)
            If _Index < 0 Then
                _sorted.Add(_job._NextTime, _job.Key)
                _IsFirstLast = _IsFirstLast Or (CType(_sorted.GetKey(0), Long) = _job._NextTime)
            Else
                While True
                    _Index += 1
                    _job._NextTime += 1
                    If _Index >= _sorted.Count OrElse CType(_sorted.GetKey(_Index), Long) <> _job._NextTime Then
                        _sorted.Add(_job._NextTime, _job.Key)
                        Exit While
                    End If
                End While
            End If
            If Not _IsFirstLast Then
                Exit Sub
            End If
            If _delayEvent Is Nothing Then
                RaiseEvent [Event]()
            Else
                _delayEvent.Set()
            End If
        End SyncLock
    End Sub

    Public Overridable Function Remove(ByVal job As Job) As Job
        If job Is Nothing Then
            Throw New Se.Exception.Argument.Null(0, 0, 0)
        End If
        Return Remove(job.Key)
    End Function

    ''' <summary>
    ''' Returns Nothing for an unknown key; only removing the earliest job changes the first due
    ''' time, so only then is the worker woken.
    ''' </summary>
    Public Overridable Function Remove(ByVal key As Object) As Job
        If IsDisposed Then
            Throw New Se.Exception.ObjectDisposed(0, 0, 0)
        End If
        If key Is Nothing Then
            Throw New Se.Exception.Argument.Null(0, 0, 0)
        End If

        Dim _job As Job
        Dim _IsNotFirst As Boolean
        SyncLock _SyncRoot
            _job = _hTable(key)
            If _job Is Nothing OrElse _sorted.Count = 0 Then
                Return Nothing
            End If

            _IsNotFirst = CType(_sorted.GetKey(0), Long) <> _job._NextTime
            _hTable.Remove(key)
            _sorted.Remove(_job._NextTime)
            _job.JobList = Nothing
            If _IsNotFirst Then
                Return _job
            End If
            If _delayEvent Is Nothing Then
                RaiseEvent [Event]()
            Else
                _delayEvent.Set()
            End If
            Return _job
        End SyncLock
    End Function

    ''' <summary>
    ''' Releases all jobs and empties both tables without waking the worker.
    ''' </summary>
    Public Overridable Sub Clear()
        If IsDisposed Then
            Throw New Se.Exception.ObjectDisposed(0, 0, 0)
        End If
        SyncLock _SyncRoot
            For Each De As DictionaryEntry In _hTable
                CType(De.Value, Job).JobList = Nothing
            Next
            _hTable.Clear()
            _sorted.Clear()
        End SyncLock
    End Sub

    Public Overridable Function Item(ByVal key As Object) As Job
        If IsDisposed Then
            Return Nothing
        End If
        If key Is Nothing Then
            Throw New Se.Exception.Argument.Null(0, 0, 0)
        End If

        SyncLock _SyncRoot
            Return _hTable(key)
        End SyncLock
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            If IsDisposed Then Return 0
            SyncLock _SyncRoot
                Return _sorted.Count
            End SyncLock
        End Get
    End Property

    Public Overridable Function GetByIndex(ByVal index As Integer) As Job
        If IsDisposed Then Return Nothing
        SyncLock _SyncRoot
            If index < 0 OrElse index >= _sorted.Count Then
                Throw New Se.Exception.Argument.OutOfRange(0, 0, 0)
            End If
            Dim _Key As Object = _sorted.GetByIndex(index)
            Return _hTable(_Key)
        End SyncLock
    End Function

    Public Overridable Function GetKey(ByVal index As Integer) As Object
        If IsDisposed Then Return Nothing
        SyncLock _SyncRoot
            If index < 0 OrElse index >= _sorted.Count Then
                Throw New Se.Exception.Argument.OutOfRange(0, 0, 0)
            End If
            Return _sorted.GetByIndex(index)
        End SyncLock
    End Function

    Public Overridable Function Contains(ByVal key As Object) As Boolean
        If IsDisposed Then Return False
        SyncLock _SyncRoot
            Return _hTable.Contains(key)
        End SyncLock
    End Function

    ''' <summary>
    ''' Waits until the earliest job is due, or without limit when the list is empty and msDelay
    ''' returns -1. A signal means the schedule changed, so the loop only recomputes the wait, and
    ''' Event is raised only when the wait times out; if no handler takes the due job, the next wait
    ''' is 0 and Event fires again at once.
    ''' </summary>
    Private Sub _ThreadLoop()
        While Not _IsDisposed
            Try
                Dim result As Boolean = _delayEvent.WaitOne(msDelay(), False)
                If result = True Then Continue While
                If _IsDisposed Then Continue While

                If _Async Is Nothing Then
                    _OnEvent()
                Else
                    _Async.Invoke(New Monitor.Event(AddressOf _OnEvent))
                End If
            Catch ex As System.Exception
                Monitor.Write(ex)
            End Try
        End While
    End Sub

    Private Sub _OnEvent()
        Try
            RaiseEvent [Event]()
        Catch ex As System.Exception
            Monitor.Write(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Milliseconds until the earliest job is due, never below 0, or -1 when empty, which WaitOne
    ''' treats as an infinite wait; a first job due 35000 ticks from now gives 35000 \ 10000 = 3.
    ''' </summary>
    Public Function msDelay() As Integer
        SyncLock _SyncRoot
            If _sorted.Count = 0 Then
                Return -1
            End If
            Dim _Delay As Long = (CType(_sorted.GetKey(0), Long) - DateTime.PerformanceCounter()) \ TimeSpan.TicksPerMillisecond
            If _Delay < 0 Then _Delay = 0
            Return CInt(_Delay)
        End SyncLock
    End Function

    ''' <summary>
    ''' Hands out the earliest job only if it is due, then wakes the worker so it waits for the next
    ''' one.
    ''' </summary>
    Public Function NextJob() As Job
        If IsDisposed Then Return Nothing

        Dim _job As Job
        Dim _Key As Object

        SyncLock _SyncRoot
            If _sorted.Count = 0 Then
                Return Nothing
            End If
            ' Integer division truncates, so a job with up to 19999 ticks left, just under 2 ms,
            ' already counts as due, while 20000 ticks gives 2 and returns Nothing.
            If (CType(_sorted.GetKey(0), Long) - DateTime.PerformanceCounter()) \ TimeSpan.TicksPerMillisecond > 1 Then
                Return Nothing
            End If

            _Key = _sorted.GetByIndex(0)
            _job = _hTable(_Key)
            _sorted.RemoveAt(0)
            _hTable.Remove(_Key)
            _job.JobList = Nothing
            _job._NextTime = 0

            If _delayEvent Is Nothing Then
                RaiseEvent [Event]()
            Else
                _delayEvent.Set()
            End If
            Return _job
        End SyncLock
    End Function

    ''' <summary>
    ''' Takes the earliest due job without removing it: with msDelay 0 it is returned unchanged and
    ''' stays first, otherwise it is rescheduled msDelay from now and kept with the same owner and
    ''' key, so it falls due again later. Returns Nothing when nothing is due.
    ''' </summary>
    Public Function PeekAndChange(ByVal msDelay As Integer) As Job
        If IsDisposed Then
            Throw New Se.Exception.ObjectDisposed(0, 0, 0)
        End If

        If msDelay < 0 Then
            Throw New Se.Exception.Argument.OutOfRange(0, 0, 0)
        End If

        SyncLock _SyncRoot
            If _sorted.Count = 0 Then
                Return Nothing
            End If
            If (CType(_sorted.GetKey(0), Long) - DateTime.PerformanceCounter()) \ TimeSpan.TicksPerMillisecond > 1 Then
                Return Nothing
            End If

            Dim _Key As Object = _sorted.GetByIndex(0)
            Dim _job As Job = _hTable(_Key)
            Dim _Index As Integer

            If msDelay = 0 Then
                Return _job
            End If

            _sorted.Remove(_job._NextTime)

            Dim _Time As Long = DateTime.PerformanceCounter()
            _job._Delay = msDelay
            _job._NextTime = _Time + (msDelay * TimeSpan.TicksPerMillisecond)
            _Index = _sorted.IndexOfKey(_job._NextTime)
            If _Index < 0 Then
                _sorted.Add(_job._NextTime, _job.Key)
            Else
                While True
                    _Index += 1
                    _job._NextTime += 1
                    If _Index >= _sorted.Count OrElse CType(_sorted.GetKey(_Index), Long) <> _job._NextTime Then
                        _sorted.Add(_job._NextTime, _job.Key)
                        Exit While
                    End If
                End While
            End If

            ' The first due time has moved, so the worker recomputes its wait.
            If _delayEvent Is Nothing Then
                RaiseEvent [Event]()
            Else
                _delayEvent.Set()
            End If
            Return _job
        End SyncLock
    End Function

    ''' <summary>
    ''' Raised by the worker when the earliest job falls due, and directly by the changing methods
    ''' in lists built without a worker.
    ''' </summary>
    Public Event [Event]()
End Class
#End Region 'TimeList

End Class
