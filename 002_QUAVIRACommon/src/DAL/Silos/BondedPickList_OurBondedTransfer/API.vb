' Runs the usp_ProcessBondedPickList_OurBondedTransfer stored procedure for one bonded pick list
' and returns a ProcResult describing the outcome. Execute opens a connection with the stored
' credentials and executes the procedure without reading a result set. Any server info messages
' are gathered through Proc_InfoMessage into the shared _infoMessage buffer, which becomes the
' result's Information. Failures are caught and recorded through Finalise rather than thrown, and
' whether the call succeeds or fails, the process-related cache is expired and the connection is
' closed.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BondedPickList_OurBondedTransfer
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Replaced with a new builder at the start of each Execute call, then filled by
    ''' Proc_InfoMessage while the command runs.
    ''' </summary>
    Private _infoMessage As StringBuilder
    Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "BondedPickList_OurBondedTransfer"
    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    Public Function Execute(
                           Optional ByVal BondedPickListID As Integer? = Nothing
                       ) As ProcResult
        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            parameters.Add(ParameterHelper.CreateParameter("BondedPickListID", SqlDbType.Int, ParameterDirection.Input, BondedPickListID))
            Dim result As New ProcResult With {.ProcName = "usp_ProcessBondedPickList_OurBondedTransfer", .RootName = "BondedPickList_OurBondedTransfer", .Parameters = parameters, .ProcType = Enums.ProcType.PROCESS}
            ' The hourglass hooks are invoked only when they are set, and the outer Finally hides
            ' the hourglass even if the inner cleanup throws.
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection()
            Dim cmd As New SqlClient.SqlCommand
            Dim startTicks As Long = Date.Now.Ticks
            _infoMessage = New StringBuilder
            Try
                If _
                conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                              _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    ' The timeout is looked up per procedure instead of using the command's
                    ' default.
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessBondedPickList_OurBondedTransfer)
                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)
                    ' Attached only after the connection opens; the Finally block detaches it
                    ' again.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()
                    result.Finalise(webUserName, startTicks)
                Else
                    'error
                    Throw New Exception(conn.ConnectionError)
                End If
            Catch sqlEx As SqlException
                result.Finalise(webUserName, startTicks, , , sqlEx)
            Catch ex As Exception
                ' A failed open throws inside the inner Try and is caught here, so the connection
                ' error text is recorded on the result instead of being raised to the caller.
                result.Finalise(webUserName, startTicks, , ex)
            Finally
                result.Information = _infoMessage
                ' cmd.Connection stays Nothing when OpenConn fails, so the handler is removed only
                ' if it could have been added.
                If cmd.Connection IsNot Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Runs whether the procedure succeeded or failed.
                CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            Return result
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class
End Namespace
