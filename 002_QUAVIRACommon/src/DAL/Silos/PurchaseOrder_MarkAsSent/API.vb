' Runs the stored procedure usp_ProcessPurchaseOrder_MarkAsSent for one optional purchase order ID
' and returns a ProcResult holding the outcome, elapsed time and any informational messages the
' server raised. Execute builds the parameter, opens a connection of its own, and attaches
' Proc_InfoMessage so messages collect in _infoMessage while the procedure runs. In its Finally
' block it detaches the handler, clears the related caches through CacheExpiry and closes the
' connection. Errors are caught and recorded in the result, not thrown, so callers must check the
' returned ProcResult.
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Constants.Enums

Namespace DAL.Silos.PurchaseOrder_MarkAsSent
Public Class API

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' The outer Try exists so HideDALHourGlass runs on every exit, including an exception raised
    ''' while the parameter is being built.
    ''' </summary>
    Public Function Execute(Optional PurchaseOrderID As Integer? = Nothing) As ProcResult
        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing

        LastActivityDateTime = Date.Now
        Try
            ' initialise the parameters
            parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))

            Dim result = New ProcResult With {.ProcName = "usp_ProcessPurchaseOrder_MarkAsSent", .RootName = "PurchaseOrder_MarkAsSent", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.PROCESS}
            ShowDALHourGlass?.Invoke()

            ' open a connection ... don't use a transaction as SPs will create their own
            Dim conn As New Framework.Connection
            Dim cmd As New SqlClient.SqlCommand
            ' The ticks are taken before the connection opens, so the time passed to Finalise
            ' covers connecting as well as running the procedure.
            Dim startTicks As Long = Date.Now.Ticks
            Try
                _infoMessage = New Text.StringBuilder
                ' The exception thrown here is caught by the general Catch below, so a failed
                ' connection is recorded in the result like any other error.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessPurchaseOrder_MarkAsSent)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(parameters.ToArray)

                ' Collects the informational messages the procedure raises. They are returned in
                ' result.Information.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                cmd.ExecuteNonQuery()
                result.Finalise(webUserName, startTicks)

            Catch ex As SqlClient.SqlException
                ' A SqlException and any other exception go into different argument slots of
                ' Finalise.
                result.Finalise(webUserName, startTicks, , , ex)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, , ex)
            Finally
                result.Information = _infoMessage
                ' The guard matters when OpenConn failed: cmd.Connection was never assigned and no
                ' handler was attached.
                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' This runs in Finally, so the caches are cleared even when the procedure failed
                ' or never ran.
                CacheExpiry.ExpireProcessRelatedCache()
                conn?.CloseConn()
                conn.Dispose()
            End Try
            Return result
        Finally
            HideDALHourGlass?.Invoke()
        End Try
    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "PurchaseOrder_MarkAsSent"

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Private _infoMessage As Text.StringBuilder

End Class
End Namespace
