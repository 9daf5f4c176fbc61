''' <summary>
''' The Job Manager Service: opens the program's data layer as the program does, then polls its
''' scheduler every interval until Ctrl+C or SIGTERM (a job that is running is finished first),
''' or once with --once. Exit code 0, or 1 when it cannot start, 2 on bad arguments.
''' </summary>
Module Program

    Function Main(args As String()) As Integer
        Dim settings As ServiceSettings
        Try
            settings = ServiceSettings.Read(args)
        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is IO.IOException
            Console.Error.WriteLine(ex.Message)
            Console.Error.WriteLine(ServiceSettings.USAGE)
            Return 2
        End Try

        RENNONOR.DataLayer = New AppDBService()
        If Not RENNONOR.DataLayer.OpenConn(settings.Server, settings.Database, RENNONOR.AppNamespace & "_" & settings.User, settings.Password) Then
            Console.Error.WriteLine($"Cannot open {settings.Database} on {settings.Server}: {RENNONOR.DataLayer.DBConnection.ConnectionError}")
            Return 1
        End If

        Dim service As JobManagerService
        Try
            service = New JobManagerService(settings.Scheduler)
        Catch ex As InvalidOperationException
            Console.Error.WriteLine(ex.Message)
            RENNONOR.DataLayer.CloseConn()
            Return 1
        End Try

        Dim stopping As New ManualResetEvent(False)
        AddHandler Console.CancelKeyPress, Sub(sender, e)
                                               e.Cancel = True
                                               stopping.Set()
                                           End Sub
        Dim sigterm As WaitHandle = MonoSignal("SIGTERM")
        If sigterm IsNot Nothing Then
            Dim watcher As New Thread(Sub()
                                          sigterm.WaitOne()
                                          stopping.Set()
                                      End Sub) With {.IsBackground = True}
            watcher.Start()
        End If

        JobManagerService.Log($"Job Manager Service: scheduler '{service.SchedulerName}' (ID {service.SchedulerID}), {settings.Database} on {settings.Server} as {settings.User}, {If(settings.IsOnce, "one poll", $"every {settings.IntervalSeconds} s")}")
        Do
            service.Poll(Function() stopping.WaitOne(0))
        Loop Until settings.IsOnce OrElse stopping.WaitOne(TimeSpan.FromSeconds(settings.IntervalSeconds))

        RENNONOR.DataLayer.CloseConn()
        JobManagerService.Log("Job Manager Service stopped")
        Return 0
    End Function

    ''' <summary>
    ''' Under Mono, a wait handle that a Unix signal sets (Mono.Posix's UnixSignal, found at run
    ''' time); Nothing elsewhere.
    ''' </summary>
    Private Function MonoSignal(name As String) As WaitHandle
        Const ASSEMBLY As String = ", Mono.Posix, Version=4.0.0.0, Culture=neutral, PublicKeyToken=0738eb9f132ed756"
        Dim signum As Type = Type.GetType("Mono.Unix.Native.Signum" & ASSEMBLY)
        If signum Is Nothing Then Return Nothing
        Return CType(Activator.CreateInstance(Type.GetType("Mono.Unix.UnixSignal" & ASSEMBLY), [Enum].Parse(signum, name)), WaitHandle)
    End Function

End Module
