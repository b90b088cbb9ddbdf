''' <summary>
''' Shows 002_Se at work on the command line's input:
'''   SeExample date days group file-size delay-ms [delay-ms ...]
''' </summary>
Module Program
    ''' <summary>Receives the events of the COM class, as a COM client declares it WithEvents.</summary>
    Private WithEvents Events As NorleVik.Permission

    ''' <summary>
    ''' Expects date, days, group and file-size, then at least one delay in ms. With fewer than five
    ''' arguments it prints the usage and exits with code 1.
    ''' </summary>
    Sub Main(ByVal args() As String)
        If args.Length < 5 Then
            Console.WriteLine("usage: SeExample date days group file-size delay-ms [delay-ms ...]")
            Environment.Exit(1)
        End If

        Dim d As New Se.Date(args(0))
        Dim later As Se.Date = d.Add(CInt(args(1)))
        Console.WriteLine("{0} + {1} days = {2}, a {3}", d.ToString(), args(1), later.ToString(), later.DayOfWeek)

        ' Jobs come due in the order of their delays; the worker raises Event for each.
        Dim jobs As New Se.Job.TimeList(16, "example", False)
        Dim started As Long = Se.DateTime.PerformanceCounter()
        ' Every argument from index 4 on is one job. For example, seven arguments give 7 - 4 = 3
        ' jobs to wait for.
        Dim left As Integer = args.Length - 4
        Dim done As New Threading.ManualResetEvent(False)
        ' One Event may find several jobs due, so the handler drains NextJob until it returns
        ' Nothing. It counts each job off and releases the main thread once the count reaches
        ' zero.
        AddHandler jobs.Event, Sub()
                                   Dim j As Se.Job = jobs.NextJob()
                                   While j IsNot Nothing
                                       ' PerformanceCounter runs in 100 ns units, so dividing by
                                       ' 10000 gives ms. For example, a difference of 1230000
                                       ' prints 123.
                                       Console.WriteLine("job {0} due after about {1} ms", j.Key, (Se.DateTime.PerformanceCounter() - started) \ 10000)
                                       left -= 1
                                       j = jobs.NextJob()
                                   End While
                                   If left = 0 Then done.Set()
                               End Sub
        For i As Integer = 4 To args.Length - 1
            jobs.Add(CInt(args(i)), New Se.Job("delay " & args(i)))
        Next
        ' Blocks until the handler has counted every job, and only then disposes the list.
        done.WaitOne()
        jobs.Dispose()

        ' The part of a COM client: created by its ProgId and called late-bound.
        Dim p As Object = CreateObject("NorleVik.Permission")
        ' Assigning p to the WithEvents field hooks the three handlers below, so the events raised
        ' by Add, OnLogOff and OnLogOn print between the result lines.
        Events = p
        ' ThreeLetterISOLanguageName(0) can be Nothing, and If then prints "(none)" instead.
        Console.WriteLine("Account {0}, Name {1}, LoginType {2}, Level {3}, language {4}", p.Account, p.Name, CType(p.LoginType, NorleVik.Login), p.Level, If(p.ThreeLetterISOLanguageName(0), "(none)"))
        Console.WriteLine("Add(""group"", ""{0}"") = {1}", args(2), p.Add("group", args(2)))
        Console.WriteLine("Grant(""group"") = {0}", p.Grant("group"))
        p.OnLogOff()
        Console.WriteLine("after OnLogOff: Level {0}, Grant {1}", p.Level, p.Grant("group"))
        p.OnLogOn()
        Console.WriteLine("after OnLogOn: Level {0}, Grant {1}", p.Level, p.Grant("group"))
        p.Close()

        ' Win32 objects made with a registered security descriptor (through stubs/win32 here).
        Se.SecurityAttributes.Add("example", {1, 0, 0, 0})
        Dim sa As New Se.SecurityAttributes("Example")
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "SeExample.bin")
        ' Removes any file left by an earlier run so CreateEmptyFile starts from nothing.
        ' File.Delete does not throw when the file is absent.
        IO.File.Delete(file)
        Dim made As IO.FileInfo = sa.CreateEmptyFile(file, CLng(args(3)))
        ' A new FileInfo reads the length from disk, which shows the size CreateEmptyFile actually
        ' gave the file.
        Console.WriteLine("CreateEmptyFile: {0}, {1} bytes", made.FullName, New IO.FileInfo(file).Length)
        Dim name As String = Se.SecurityAttributes.Namespace(Se.SecurityAttributes.KernelObject.Local, "SeExample")
        Console.WriteLine("CreateMutex(""{0}"", CreateNew): {1}", name, sa.CreateMutex(name, Se.SecurityAttributes.Disposition.CreateNew).GetType().Name)
        ' A second CreateNew on the same name is expected to raise AlreadyExists. Its short type
        ' name and ErrNumber are printed.
        Try
            sa.CreateMutex(name, Se.SecurityAttributes.Disposition.CreateNew)
        Catch ex As Se.Exception.Access.AlreadyExists
            Console.WriteLine("CreateMutex(""{0}"", CreateNew) again: {1}, code {2}", name, ex.TypeNameThis, ex.ErrNumber)
        End Try
    End Sub

    Private Sub Events_UserChanged() Handles Events.UserChanged
        Console.WriteLine("  event UserChanged")
    End Sub

    Private Sub Events_LanguageChanged() Handles Events.LanguageChanged
        Console.WriteLine("  event LanguageChanged")
    End Sub

    Private Sub Events_PermissionChanged() Handles Events.PermissionChanged
        Console.WriteLine("  event PermissionChanged")
    End Sub
End Module
