' Stand-in for Microsoft SQL Server: listens for TDS 7.4 clients and hands every
' call to PostgreSQL 15. Usage:
'   SqlServerStandIn [--listen host:port] [--postgres host:port] [--master-database name]
' or the environment variables SQLSERVER_STANDIN_LISTEN, SQLSERVER_STANDIN_POSTGRES and
' SQLSERVER_STANDIN_MASTER. Defaults: 127.0.0.1:1433, PostgreSQL at 127.0.0.1:5432, and the
' server-level database "master" served by PostgreSQL's "postgres".
Imports System.Net
Imports System.Net.Sockets

Friend Module Config
    Public ListenHost As String = "127.0.0.1"
    Public ListenPort As Integer = 1433
    Public PgHost As String = "127.0.0.1"
    Public PgPort As Integer = 5432
    Public MasterDatabase As String = "postgres"
    Public DefaultDatabase As String = "master"
End Module

Friend Module Program

    Function Main(args As String()) As Integer
        Dim listen = Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_LISTEN")
        Dim postgres = Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_POSTGRES")
        Dim master = Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_MASTER")
        For i = 0 To args.Length - 2
            Select Case args(i)
                Case "--listen" : listen = args(i + 1)
                Case "--postgres" : postgres = args(i + 1)
                Case "--master-database" : master = args(i + 1)
            End Select
        Next
        If Not String.IsNullOrEmpty(listen) Then SplitHostPort(listen, Config.ListenHost, Config.ListenPort)
        If Not String.IsNullOrEmpty(postgres) Then SplitHostPort(postgres, Config.PgHost, Config.PgPort)
        If Not String.IsNullOrEmpty(master) Then Config.MasterDatabase = master

        ' Only TCP on one address and port is served here, while SQL Server can also accept
        ' clients over named pipes and shared memory.
        Dim listener As New TcpListener(IPAddress.Parse(Config.ListenHost), Config.ListenPort)
        listener.Start()
        Session.Log($"SQL Server stand-in listening on {Config.ListenHost}:{Config.ListenPort}, PostgreSQL at {Config.PgHost}:{Config.PgPort}")
        Do
            Dim client = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Call New Session(client).Run()) With {.IsBackground = True}
            t.Start()
        Loop
    End Function

    Private Sub SplitHostPort(value As String, ByRef host As String, ByRef port As Integer)
        Dim at = value.LastIndexOf(":"c)
        If at < 0 Then
            host = value
        Else
            If at > 0 Then host = value.Substring(0, at)
            port = Integer.Parse(value.Substring(at + 1))
        End If
    End Sub

End Module
