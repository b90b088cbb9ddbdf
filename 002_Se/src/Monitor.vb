''' <summary>
''' Writes exceptions that nobody else can report, such as those of a job list's worker thread,
''' through System.Diagnostics.Trace.
''' </summary>
Public Class Monitor
    ''' <summary>
    ''' Signature of the calls that Job.List and Job.TimeList marshal to the creating thread.
    ''' </summary>
    Public Delegate Sub [Event]()

    Private Shared _Listener As System.Diagnostics.TextWriterTraceListener

    ''' <summary>
    ''' Adds, once, a listener that appends to Se.log in the temp folder and flushes every write.
    ''' </summary>
    Public Shared Sub Initialize()
        SyncLock GetType(Monitor)
            If _Listener IsNot Nothing Then Exit Sub
            _Listener = New System.Diagnostics.TextWriterTraceListener(System.IO.Path.Combine(System.IO.Path.GetTempPath(), "Se.log"))
            System.Diagnostics.Trace.Listeners.Add(_Listener)
            System.Diagnostics.Trace.AutoFlush = True
        End SyncLock
    End Sub

    Public Shared Sub Write(ByVal ex As System.Exception)
        System.Diagnostics.Trace.WriteLine(System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & ex.ToString())
    End Sub
End Class
