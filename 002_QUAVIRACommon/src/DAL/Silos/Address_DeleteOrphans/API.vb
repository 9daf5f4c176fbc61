' Runs usp_ProcessAddress_DeleteOrphans, which takes no inputs, and returns a ProcResult holding
' the outcome, timing, any error and the server's messages. Execute opens a connection with the
' stored credentials, attaches Proc_InfoMessage and runs the procedure. It then records the result
' and, in a Finally, detaches the handler, expires process-related cache and closes the
' connection. _infoMessage is shared by Execute and Proc_InfoMessage and is recreated on each call
' before the handler is attached.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.Helpers
Imports System.Text
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Collections.Concurrent

Namespace DAL.Silos.Address_DeleteOrphans

Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Address_DeleteOrphans"

#Region "Cache"
    ''' <summary>
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Returns True if any item in CacheItemList has this CacheItemID; an empty collection
            ' gives False.
            Return (Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Any())
        End Get
    End Property
#End Region

#Region "Constructor"
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region "EXECUTE PROC"
    Public Function Execute() As ProcResult
        ' Stays empty because the procedure takes no inputs, but it is still stored in
        ' result.Parameters and added to the command.
        Dim parameters As New List(Of SqlClient.SqlParameter)()
        Dim webUserName As String = Nothing

        'Ensures that the last activity date/time is initiated before each procedure call execution (class level tracking not procedure level tracking)
        RENNONOR.LastActivityDateTime = Date.Now

        Try
            Dim result As New ProcResult With {
                .ProcName = "usp_ProcessAddress_DeleteOrphans",
                .RootName = "Address_DeleteOrphans",
                .Parameters = parameters,
                .ProcType = Enums.ProcType.PROCESS
            }

            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Framework.Connection()
            Dim cmd As New SqlClient.SqlCommand()
            Dim startTicks As Long = DateTime.Now.Ticks

            ' Created before the inner Try, so result.Information is set to a real buffer in
            ' Finally even if opening the connection fails.
            _infoMessage = New StringBuilder

            Try
                ' A failed open becomes an exception that the general catch records, so the caller
                ' gets a ProcResult rather than an error.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                With cmd
                    .Connection = conn.Conn
                    .CommandType = CommandType.StoredProcedure
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessAddress_DeleteOrphans)
                    .CommandText = result.ProcName
                    .Parameters.AddRange(parameters.ToArray)

                    AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage

                    .ExecuteNonQuery()
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                End With
            Catch ex As SqlClient.SqlException
                result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
            Finally
                result.Information = _infoMessage

                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return result
        Finally
            ' Runs on every exit from the method, including after Return, so the hourglass shown
            ' earlier is hidden again.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
#End Region

#Region "Log ADO InfoMessage"
    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
#End Region


End Class
End Namespace
