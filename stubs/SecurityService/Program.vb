' Stand-in for the security web service that SecurityHelper calls: an HTTPS JSON service
' at https://securityservice.example answering POST VerifyLogin, TwoFactorAccessCodeRequest,
' TwoFactorAuthenticatorRequest, passwordreset and passwordchange. It checks users against the QUAVIRA
' database through its own functions and sends access codes and temporary passwords by e-mail. Usage:
'   SecurityServiceStandIn [--listen host:port] [--cert file.crt] [--key file.key] [--db connection-string]
' or the environment variables SECURITYSERVICE_LISTEN, SECURITYSERVICE_CERT, SECURITYSERVICE_KEY,
' SECURITYSERVICE_DB (an Npgsql connection string) and SECURITYSERVICE_APIKEY (when set, passwordchange
' wants it as its authorization header). Defaults: 127.0.0.1:443 and the certificate made by ./start.
Imports System.Net
Imports System.Security.Cryptography.X509Certificates
Imports System.Text.Json
Imports Microsoft.AspNetCore.Builder
Imports Microsoft.AspNetCore.Hosting
Imports Microsoft.AspNetCore.Http
Imports Microsoft.Extensions.Logging

Friend Module Program

    Private ReadOnly JsonIn As New JsonSerializerOptions With {.PropertyNameCaseInsensitive = True}
    Private ApiKey As String

    Function Main(args As String()) As Integer
        Dim listen = If(Environment.GetEnvironmentVariable("SECURITYSERVICE_LISTEN"), "127.0.0.1:443")
        Dim certFile = If(Environment.GetEnvironmentVariable("SECURITYSERVICE_CERT"), "/tmp/quavira/securityservice/securityservice.example.crt")
        Dim keyFile = If(Environment.GetEnvironmentVariable("SECURITYSERVICE_KEY"), "/tmp/quavira/securityservice/securityservice.example.key")
        Db.ConnectionString = Environment.GetEnvironmentVariable("SECURITYSERVICE_DB")
        ApiKey = Environment.GetEnvironmentVariable("SECURITYSERVICE_APIKEY")
        For i = 0 To args.Length - 2
            Select Case args(i)
                Case "--listen" : listen = args(i + 1)
                Case "--cert" : certFile = args(i + 1)
                Case "--key" : keyFile = args(i + 1)
                Case "--db" : Db.ConnectionString = args(i + 1)
            End Select
        Next
        If String.IsNullOrEmpty(Db.ConnectionString) Then
            System.Console.Error.WriteLine("No database: set SECURITYSERVICE_DB or --db (an Npgsql connection string)")
            Return 2
        End If

        Dim at = listen.LastIndexOf(":"c)
        Dim address = IPAddress.Parse(listen.Substring(0, at))
        Dim port = Integer.Parse(listen.Substring(at + 1))
        Dim certificate = X509Certificate2.CreateFromPemFile(certFile, keyFile)

        Dim builder = WebApplication.CreateBuilder()
        builder.Logging.SetMinimumLevel(LogLevel.Warning)
        builder.WebHost.ConfigureKestrel(Sub(o) o.Listen(address, port, Sub(l) l.UseHttps(certificate)))
        Dim app = builder.Build()
        RunExtensions.Run(app, AddressOf Dispatch)
        System.Console.WriteLine($"{Now:s} security service stand-in listening on https://{listen}")
        app.Run()
        Return 0
    End Function

    ''' <summary>One call: the last segment of the path names it (the client posts relative to its base URL).</summary>
    Private Async Function Dispatch(ctx As HttpContext) As Task
        Dim name = ctx.Request.Path.Value.TrimEnd("/"c).Split("/"c).Last().ToLowerInvariant()
        Dim body As String
        Using reader As New StreamReader(ctx.Request.Body)
            body = Await reader.ReadToEndAsync()
        End Using
        Dim status = 200
        Dim answer As Object
        Try
            If ctx.Request.Method <> "POST" Then Throw New ServiceError("Only POST is served", 405)
            Select Case name
                Case "verifylogin" : answer = Service.VerifyLogin(Read(Of VerifyLoginModel)(body))
                Case "twofactoraccesscoderequest" : answer = Service.TwoFactorAccessCodeRequest(Read(Of DBUserIDModel)(body))
                Case "twofactorauthenticatorrequest" : answer = Service.TwoFactorAuthenticatorRequest(Read(Of DBUserIDModel)(body))
                Case "passwordreset" : answer = Service.PasswordReset(Read(Of PasswordResetModel)(body))
                Case "passwordchange"
                    If Not String.IsNullOrEmpty(ApiKey) AndAlso ctx.Request.Headers("authorization").ToString() <> ApiKey Then Throw New ServiceError("Not authorised", 401)
                    answer = Service.PasswordChange(Read(Of PasswordChangeModel)(body))
                Case Else : Throw New ServiceError($"Unknown call '{name}'", 404)
            End Select
        Catch ex As ServiceError
            status = ex.Status
            answer = New ErrorResult With {.ErrorMessage = ex.Message}
        Catch ex As Exception
            System.Console.Error.WriteLine($"{Now:s} {name}: {ex}")
            status = 500
            answer = New ErrorResult With {.ErrorMessage = ex.Message}
        End Try
        System.Console.WriteLine($"{Now:s} {name} {status}")
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = "application/json; charset=utf-8"
        Await ctx.Response.WriteAsync(JsonSerializer.Serialize(answer))
    End Function

    Private Function Read(Of T As New)(body As String) As T
        If String.IsNullOrWhiteSpace(body) Then Return New T()
        Try
            Return JsonSerializer.Deserialize(Of T)(body, JsonIn)
        Catch ex As JsonException
            Throw New ServiceError("The request is not valid JSON")
        End Try
    End Function

End Module

''' <summary>A failure the caller shows to the user, answered as ErrorResult with its HTTP status.</summary>
Friend Class ServiceError
    Inherits Exception
    Public ReadOnly Property Status As Integer
    Public Sub New(message As String, Optional status As Integer = 400)
        MyBase.New(message)
        Me.Status = status
    End Sub
End Class
