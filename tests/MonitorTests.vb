Imports System.IO

Public Class MonitorTests
    <Fact>
    Public Sub FailingHandlerIsLoggedAndWorkerGoesOn()
        ' The monitor is set up before the list so the handler's exception is written to Se.log in
        ' the temp folder. The unique mark finds this run's entry.
        Se.Monitor.Initialize()
        Dim mark As String = "handler failed " & Guid.NewGuid().ToString()
        Dim calls As Integer = 0
        Using l As New Se.Job.List(16, "failing", False)
            ' The first call throws before NextJob, so the list can only empty if the worker calls
            ' the handler again. calls >= 2 confirms it did.
            AddHandler l.Event, Sub()
                                    calls += 1
                                    If calls = 1 Then Throw New InvalidOperationException(mark)
                                    l.NextJob()
                                End Sub
            l.Add(New Se.Job())
            Assert.True(JobTests.WaitFor(Function() l.Count = 0))
        End Using
        Assert.True(calls >= 2)
        ' ReadWrite sharing lets the read open the log even if it is still open for writing.
        Using r As New StreamReader(New FileStream(Path.Combine(Path.GetTempPath(), "Se.log"), FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Assert.Contains("System.InvalidOperationException: " & mark, r.ReadToEnd())
        End Using
    End Sub
End Class
