' Runs the usp_ProcessSalesOrderLine_CalcTotals stored procedure, optionally for one sales order,
' and returns a ProcResult carrying timing, any error and the server's informational messages. For
' the duration of the run, Execute subscribes Proc_InfoMessage to the connection's InfoMessage
' event, which collects each message into an instance StringBuilder. Execute then copies that text
' onto the result and unsubscribes. Finally it empties the process-related caches and closes the
' connection.
Imports System.Data.SqlClient
Imports System.Linq
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SalesOrderLine_CalcTotals
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' One buffer per instance, replaced at each Execute, so calls on one instance must not overlap
    ''' or their messages would mix.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

	Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "SalesOrderLine_CalcTotals"

	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return (From item In CacheItemList
				Where item.CacheItemID = id).Any()
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

    Public Function Execute(Optional SalesOrderID As Integer? = Nothing) As ProcResult
		Dim parameters As New List(Of SqlClient.SqlParameter)
		Dim webUserName As String = Nothing
		RENNONOR.LastActivityDateTime = Date.Now
		Try
			parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

			Dim result = New ProcResult With{.ProcName = "usp_ProcessSalesOrderLine_CalcTotals", .RootName = "SalesOrderLine_CalcTotals", .Parameters = parameters, .ProcType = Enums.ProcType.PROCESS}
			RENNONOR.ShowDALHourGlass?.Invoke()

			Using conn As New Connection
				' Created before the Try so the Finally can test cmd.Connection, which stays
				' Nothing when opening fails.
				Dim cmd As New SqlCommand
				Dim startTicks As Long = Date.Now.Ticks
				Try
					_infoMessage = New Text.StringBuilder()
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
					cmd.Connection = conn.Conn
					cmd.CommandType = CommandType.StoredProcedure
					cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_CalcTotals)
					cmd.CommandText = result.ProcName
					cmd.Parameters.AddRange(parameters.ToArray)

					' Attached after the open and just before execution, so messages raised while
					' the procedure runs are collected.
					AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

					cmd.ExecuteNonQuery()

					result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
				Catch SqlEx As SqlException
					result.Finalise(webUserName, startTicks, Nothing, Nothing, SqlEx, False)
				Catch ex As Exception
					result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
				Finally
					' Set on success and failure alike, so a failed run still reports messages
					' raised before the error; the builder is empty when none were raised.
					result.Information = _infoMessage
					' Skipped when the open failed, because the handler was never attached in that
					' case.
					If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

					CacheExpiry.ExpireProcessRelatedCache()

					conn?.CloseConn()
				End Try
				Return result
			End Using
		Finally
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function

    ''' <summary>
    ''' Each event's message text goes onto its own line of the buffer.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class
End Namespace
