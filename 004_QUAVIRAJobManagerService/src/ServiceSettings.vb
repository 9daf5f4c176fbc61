''' <summary>
''' What the service connects to and how often it polls: "key=value" lines of a config file
''' (--config FILE, else JobManagerService.conf beside the exe when there is one), then arguments
''' "--key value", which win. Keys: scheduler (name or ID), server, database, user, password,
''' interval (seconds); the flag --once runs one poll and exits.
''' </summary>
Public Class ServiceSettings

    Public Property Scheduler As String = "Job Manager Service"
    Public Property Server As String = "sqlserver.example"
    Public Property Database As String = "QUAVIRA"
    Public Property User As String
    Public Property Password As String
    Public Property IntervalSeconds As Integer = 60
    Public Property IsOnce As Boolean

    Public Const USAGE As String = "usage: mono QUAVIRA.JobManagerService.exe [--config FILE] [--scheduler NAME|ID] [--server S] [--database D] --user U --password P [--interval SECONDS] [--once]"

    ''' <summary>
    ''' Throws ArgumentException, with the reason, on an unknown key, a missing value, or no user
    ''' or password.
    ''' </summary>
    Public Shared Function Read(args As String()) As ServiceSettings
        Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim configFile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JobManagerService.conf")
        Dim isConfigGiven As Boolean = False
        Dim settings As New ServiceSettings

        Dim i As Integer = 0
        While i < args.Length
            Dim key As String = args(i).TrimStart("-"c)
            If key.Equals("once", StringComparison.OrdinalIgnoreCase) Then
                settings.IsOnce = True
            ElseIf i + 1 >= args.Length Then
                Throw New ArgumentException($"{args(i)} needs a value")
            ElseIf key.Equals("config", StringComparison.OrdinalIgnoreCase) Then
                i += 1
                configFile = args(i)
                isConfigGiven = True
            Else
                i += 1
                values(key) = args(i)
            End If
            i += 1
        End While

        If isConfigGiven OrElse IO.File.Exists(configFile) Then
            For Each line As String In IO.File.ReadAllLines(configFile)
                Dim equals As Integer = line.IndexOf("="c)
                If line.TrimStart().StartsWith("#") OrElse equals < 0 Then Continue For
                Dim key As String = line.Substring(0, equals).Trim()
                If Not values.ContainsKey(key) Then values(key) = line.Substring(equals + 1).Trim()
            Next
        End If

        For Each pair In values
            Select Case pair.Key.ToLowerInvariant()
                Case "scheduler" : settings.Scheduler = pair.Value
                Case "server" : settings.Server = pair.Value
                Case "database" : settings.Database = pair.Value
                Case "user" : settings.User = pair.Value
                Case "password" : settings.Password = pair.Value
                Case "interval" : settings.IntervalSeconds = Integer.Parse(pair.Value)
                Case Else : Throw New ArgumentException($"unknown setting '{pair.Key}'")
            End Select
        Next
        If String.IsNullOrEmpty(settings.User) OrElse settings.Password Is Nothing Then Throw New ArgumentException("the user and password are required")
        Return settings
    End Function

End Class
