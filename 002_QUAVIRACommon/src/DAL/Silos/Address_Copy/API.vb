' Runs the usp_ProcessAddress_Copy stored procedure for one optional address ID and returns a
' ProcResult holding timing, any error and the server's informational messages. Failures while
' connecting or executing are recorded in the result rather than thrown. Execute opens a
' connection from the stored credentials and attaches Proc_InfoMessage so messages collect in the
' shared _infoMessage buffer. It then runs the procedure and, in a Finally, detaches the handler,
' expires process-related cache and closes the connection. The hourglass callbacks bracket the
' call, with the hide in an outer Finally.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.Helpers
Imports System.Text
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Collections.Concurrent

Namespace DAL.Silos.Address_Copy

Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder

    ''' <summary>
    ''' CacheExists matches items by CacheItemID with a linear scan of this collection.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Address_Copy"

#Region "Cache"
    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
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
    ''' <summary>
    ''' AddressID defaults to Nothing, so callers can run the procedure without an address; the
    ''' value goes in as an input Int parameter.
    ''' </summary>
    Public Function Execute(Optional ByVal AddressID As Integer? = Nothing) As ProcResult
        Dim parameters As New List(Of SqlClient.SqlParameter)()
        Dim webUserName As String = Nothing

        'Ensures that the last activity date/time is initiated before each procedure call execution (class level tracking not procedure level tracking)
        RENNONOR.LastActivityDateTime = Date.Now

        Try
            parameters.Add(ParameterHelper.CreateParameter("AddressID", SqlDbType.Int, ParameterDirection.Input, AddressID))

            Dim result As New ProcResult With {
                .ProcName = "usp_ProcessAddress_Copy",
                .RootName = "Address_Copy",
                .Parameters = parameters,
                .ProcType = Enums.ProcType.PROCESS
            }

            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Framework.Connection()
            Dim cmd As New SqlClient.SqlCommand()
            Dim startTicks As Long = DateTime.Now.Ticks

            Try
                _infoMessage = New StringBuilder
                ' A failed open is thrown here so the general catch below records
                ' conn.ConnectionError in the result instead of letting it escape.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                With cmd
                    .Connection = conn.Conn
                    .CommandType = CommandType.StoredProcedure
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessAddress_Copy)
                    .CommandText = result.ProcName
                    .Parameters.AddRange(parameters.ToArray)

                    ' Attached before executing so server messages raised by the procedure end up
                    ' in result.Information.
                    AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage

                    .ExecuteNonQuery()
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                End With
            Catch ex As SqlClient.SqlException
                ' SQL errors go in Finalise's fifth argument and other exceptions in the fourth,
                ' so the result keeps the two kinds apart.
                result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
            Finally
                result.Information = _infoMessage

                ' cmd.Connection is assigned only after a successful open, so it is still Nothing
                ' when the open failed; this check avoids a null reference in Finally.
                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                ' Runs on success and failure alike, so process-related cache is dropped even when
                ' the procedure raised an error.
                CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return result
        Finally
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
