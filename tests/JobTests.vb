Imports System.Threading

Public Class JobTests
    ''' <summary>Waits, a few seconds at most, until the condition holds.</summary>
    Friend Shared Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim deadline As Date = Date.UtcNow.AddSeconds(5)
        While Not condition() AndAlso Date.UtcNow < deadline
            Thread.Sleep(5)
        End While
        Return condition()
    End Function

    ''' <summary>
    ''' Lists the keys in the order the list enumerates its jobs.
    ''' </summary>
    Private Shared Function Keys(ByVal list As IEnumerable) As Object()
        Return list.Cast(Of Se.Job)().Select(Function(j) j.Key).ToArray()
    End Function

    <Fact>
    Public Sub KeyLevelAndList()
        Dim given As New Se.Job("mail")
        Dim plain As New Se.Job()
        Assert.Equal("mail", given.Key)
        ' A job made without a key uses its own hash code as Key.
        Assert.Equal(plain.GetHashCode(), plain.Key)
        Dim l As New Se.Job.List()
        l.Add(given, 3)
        Assert.Same(l, given.JobList)
        Assert.Equal(3, given.Level)
        ' Remove detaches the job, which resets JobList to Nothing and Level to 0.
        l.Remove(given)
        Assert.Null(given.JobList)
        Assert.Equal(0, given.Level)
    End Sub

    <Fact>
    Public Sub ListOrdersByLevelThenArrival()
        Dim l As New Se.Job.List()
        Dim c As New Se.Job("c")
        l.Add(New Se.Job("a"), 2)
        l.Add(New Se.Job("b"), 1)
        l.Add(c, 2)
        l.Add(New Se.Job("d"), 1)
        ' Lower levels come first, and within a level jobs keep arrival order: b and d at level 1,
        ' then a and c at level 2.
        Assert.Equal({"b", "d", "a", "c"}, Keys(l))
        ' A changed job keeps its arrival among the jobs of its new level.
        l.Change(1, c)
        ' c arrived after b and before d, so at level 1 it lands between them.
        Assert.Equal({"b", "c", "d", "a"}, Keys(l))
        Assert.Equal("c", l.GetKey(1))
        Assert.Same(c, l.GetByIndex(1))
        Assert.Same(c, l.Item("c"))
        Assert.True(l.Contains("c"))
        Assert.Equal(4, l.Count)
        ' NextJob removes the head, so Count drops from 4 to 3 and index 3 becomes out of range.
        Assert.Equal("b", l.NextJob().Key)
        Assert.Equal(3, l.Count)
        Assert.Throws(Of Se.Exception.Argument.OutOfRange)(Function() l.GetByIndex(3))
    End Sub

    <Fact>
    Public Sub TakenJobsAreFreeForAnotherList()
        Dim first As New Se.Job.List()
        Dim second As New Se.Job.List()
        Dim j As New Se.Job("j")
        first.Add(j)
        ' While j sits in first, second refuses it. A new job with the same key "j" in first gives
        ' DupName, and second cannot Change a job it does not hold.
        Assert.Throws(Of Se.Exception.Access.AlreadyInProgress)(Sub() second.Add(j))
        Assert.Throws(Of Se.Exception.Key.DupName)(Sub() first.Add(New Se.Job("j")))
        Assert.Throws(Of Se.Exception.Access.NotFound)(Sub() second.Change(1, j))
        Assert.Throws(Of Se.Exception.Argument.Null)(Sub() first.Add(Nothing))
        Assert.Same(j, first.Remove("j"))
        ' Removing a key that is no longer present returns Nothing rather than throwing.
        Assert.Null(first.Remove("j"))
        second.Add(j)
        second.Clear()
        Assert.Equal(0, second.Count)
        first.Add(j)
        ' Both Clear and NextJob release the job, so each time it can join the other list.
        Assert.Same(j, first.NextJob())
        second.Add(j)
        second.Dispose()
        Assert.Throws(Of Se.Exception.ObjectDisposed)(Sub() second.Add(New Se.Job()))
        ' After Dispose, Add throws, but NextJob returns Nothing.
        Assert.Null(second.NextJob())
    End Sub

    <Fact>
    Public Sub DisabledListHandsOutNothing()
        Dim l As New Se.Job.List()
        l.Add(New Se.Job("x"))
        ' A disabled list keeps its jobs but hands none out until it is enabled again.
        l.Enabled = False
        Assert.Null(l.NextJob())
        l.Enabled = True
        Assert.Equal("x", l.NextJob().Key)
    End Sub

    <Fact>
    Public Sub WorkerRaisesEventWhileJobsWait()
        Dim got As New List(Of Object)
        Using l As New Se.Job.List(16, "worker", False, False)
            AddHandler l.Event, Sub()
                                    Dim j As Se.Job = l.NextJob()
                                    While j IsNot Nothing
                                        ' got is locked because the handler runs on the list's
                                        ' worker thread while the test thread checks got.
                                        SyncLock got
                                            got.Add(j.Key)
                                        End SyncLock
                                        j = l.NextJob()
                                    End While
                                End Sub
            l.Add(New Se.Job("low"), 5)
            l.Add(New Se.Job("high"), 0)
            ' Both jobs are already queued when the list is enabled, so the handler takes high
            ' (level 0) before low (level 5).
            l.Enabled = True
            Assert.True(WaitFor(Function() got.Count = 2))
            l.Add(New Se.Job("later"))
            Assert.True(WaitFor(Function() got.Count = 3))
        End Using
        Assert.Equal({"high", "low", "later"}, got)
    End Sub

    <Fact>
    Public Sub InvokedOnTheCreatingThreadAndDisposedWithIt()
        Dim handlerThread As Integer = -1
        Dim ownThread As Integer
        Dim l As Se.Job.List = Nothing
        Dim disposedBeforeExit As Boolean = True
        Dim failure As System.Exception = Nothing
        ' The thread that creates the list runs a message loop, as a program's UI thread does.
        Dim t As New Thread(Sub()
                                Try
                                    ownThread = Thread.CurrentThread.ManagedThreadId
                                    l = New Se.Job.List(16, "invoke", True)
                                    AddHandler l.Event, Sub()
                                                            handlerThread = Thread.CurrentThread.ManagedThreadId
                                                            l.NextJob()
                                                            ' Inside the handler the list is still alive. It is
                                                            ' found disposed only after the message loop on its
                                                            ' creating thread has ended.
                                                            disposedBeforeExit = l.IsDisposed
                                                            Application.ExitThread()
                                                        End Sub
                                    l.Add(New Se.Job())
                                    Application.Run(New Form)
                                Catch ex As System.Exception
                                    failure = ex
                                End Try
                            End Sub)
        t.IsBackground = True
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        ' The 10 s Join keeps a stuck message loop from hanging the test run.
        Assert.True(t.Join(10000))
        Assert.Null(failure)
        Assert.Equal(ownThread, handlerThread)
        Assert.False(disposedBeforeExit)
        Assert.True(l.IsDisposed)
    End Sub

    <Fact>
    Public Sub TimeListHandsOutInDueOrder()
        Dim l As New Se.Job.TimeList()
        ' An empty TimeList reports -1 as its delay.
        Assert.Equal(-1, l.msDelay())
        l.Add(60, New Se.Job("b"))
        l.Add(30, New Se.Job("a"))
        l.Add(60, New Se.Job("c"))
        Assert.Equal({"a", "b", "c"}, Keys(l))
        ' The head is due in 30 ms, so the delay lies between 1 and 30 ms and NextJob has nothing
        ' yet.
        Assert.InRange(l.msDelay(), 1, 30)
        Assert.Null(l.NextJob())
        Assert.Throws(Of Se.Exception.Key.DupName)(Sub() l.Add(0, New Se.Job("a")))
        ' Negative delays are refused.
        Assert.Throws(Of Se.Exception.Argument.OutOfRange)(Sub() l.Add(-1, New Se.Job("z")))
        Assert.Throws(Of Se.Exception.Key.NotFound)(Sub() l.Change(10, "z"))
        Dim got As New List(Of Object)
        ' The loop polls until all three are due. b and c share the 60 ms delay and keep their
        ' arrival order.
        While got.Count < 3
            Dim j As Se.Job = l.NextJob()
            If j Is Nothing Then Thread.Sleep(5) Else got.Add(j.Key)
        End While
        Assert.Equal({"a", "b", "c"}, got)
        Assert.Equal(-1, l.msDelay())
    End Sub

    <Fact>
    Public Sub TimeListChangeAndPeekAndChange()
        Dim l As New Se.Job.TimeList()
        Dim a As New Se.Job("a")
        l.Add(0, a)
        l.Add(40, New Se.Job("b"))
        ' Rescheduling a to 1000 ms puts it behind b at 40 ms.
        l.Change(1000, a)
        Assert.Equal({"b", "a"}, Keys(l))
        Assert.Same(a, l.Remove("a"))
        Assert.Null(a.JobList)
        l.Add(0, a)
        ' The due head is handed out and stays in the list, rescheduled.
        Assert.Same(a, l.PeekAndChange(1000))
        Assert.Equal({"b", "a"}, Keys(l))
        Assert.True(WaitFor(Function() l.PeekAndChange(0) IsNot Nothing))
        ' WaitFor's own call already returned b and rescheduled it to 0 ms, so b is due again and
        ' Count stays 2.
        Assert.Equal("b", l.PeekAndChange(0).Key)
        Assert.Equal(2, l.Count)
    End Sub

    <Fact>
    Public Sub TimeListWorkerRaisesEventWhenDue()
        Dim got As New List(Of Object)
        Using l As New Se.Job.TimeList(16, "due", False)
            AddHandler l.Event, Sub()
                                    Dim j As Se.Job = l.NextJob()
                                    If j IsNot Nothing Then
                                        SyncLock got
                                            got.Add(j.Key)
                                        End SyncLock
                                    End If
                                End Sub
            ' The worker raises Event as each job comes due: first at 30 ms, then second at 80 ms.
            l.Add(80, New Se.Job("second"))
            l.Add(30, New Se.Job("first"))
            Assert.True(WaitFor(Function() got.Count = 2))
        End Using
        Assert.Equal({"first", "second"}, got)
    End Sub

    <Fact>
    Public Sub TimeListWithoutWorkerRaisesOnTheCaller()
        Dim l As New Se.Job.TimeList()
        Dim raised As New List(Of Integer)
        AddHandler l.Event, Sub() raised.Add(Thread.CurrentThread.ManagedThreadId)
        l.Add(50, New Se.Job("head"))
        l.Add(100, New Se.Job("tail"))
        ' Without a worker, Event is raised on the caller only when the head changes. The 100 ms
        ' tail did not raise it, the new 10 ms head did, and removing the tail did not.
        Assert.Equal(1, raised.Count)
        l.Add(10, New Se.Job("new head"))
        l.Remove("tail")
        Assert.Equal(2, raised.Count)
        ' The handler ran synchronously on the test's own thread.
        Assert.Equal(Thread.CurrentThread.ManagedThreadId, raised(0))
    End Sub
End Class
