Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Runs a Job.List with InvokeCurrentThread on its own message loop, as a program's UI thread
''' does, and prints on which thread the handler ran and when the list was disposed. It is a program
''' of its own because Mono's X11 connection, made once a process, now and then fails in the busy
''' test host.
''' </summary>
Module Probe
    Sub Main()
        Dim l As New Se.Job.List(16, "invoke", True)
        AddHandler l.Event, Sub()
                                Console.WriteLine("handler=" & If(Thread.CurrentThread.ManagedThreadId = 1, "creator", "other"))
                                l.NextJob()
                                Console.WriteLine("disposed before exit=" & l.IsDisposed)
                                Application.ExitThread()
                            End Sub
        l.Add(New Se.Job())
        Application.Run(New Form)
        Console.WriteLine("disposed after exit=" & l.IsDisposed)
    End Sub
End Module
