' Runs a parameterless processing procedure and returns its outcome together with the
' informational messages the server sent while it ran. Execute attaches Proc_InfoMessage to the
' connection's InfoMessage event, which appends each message to a StringBuilder field. In Finally
' it copies that builder onto the result, removes the handler and clears the
' SalesOrderLine_TradingComparison cache list.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SalesOrderLineTotal_Populate
Public Class API
	Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
	''' <summary>
	''' Shared by all calls on this instance; Execute replaces it at the start of each run.
	''' </summary>
	Private _infoMessage As System.Text.StringBuilder

	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
	Friend Property CacheName As String = "SalesOrderLineTotal_Populate"
	Public Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
		End Get
	End Property


	Public Sub New(appDbCredentials As Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public Function Execute() As Framework.ProcResult
		' Stays empty, because the procedure is called with no parameters.
		Dim parameters As New List(Of SqlClient.SqlParameter)
		Dim webUserName As String = Nothing

		RENNONOR.LastActivityDateTime = System.DateTime.Now

		Try
			Dim result As New Framework.ProcResult With {.ProcName = "usp_ProcessSalesOrderLineTotal_Populate", .RootName = "SalesOrderLineTotal_Populate", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.PROCESS}
			RENNONOR.ShowDALHourGlass?.Invoke()

			Dim conn As New Framework.Connection
			Dim cmd As New SqlClient.SqlCommand
			Dim startTicks As Long = System.DateTime.Now.Ticks

			Try

				' Created before the connection opens, so the Finally block has a builder to
				' attach even when opening fails.
				_infoMessage = New System.Text.StringBuilder
				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

				cmd.Connection = conn.Conn
				cmd.CommandType = CommandType.StoredProcedure
				cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLineTotal_Populate)
				cmd.CommandText = result.ProcName
				cmd.Parameters.AddRange(parameters.ToArray)

				AddHandler cmd.Connection.InfoMessage, New SqlClient.SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)

				cmd.ExecuteNonQuery()

				result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
			Catch ex As SqlClient.SqlException
				result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
			Catch ex As Exception
				result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
			Finally
				' Set on failure too, so messages sent before an error still reach the caller.
				result.Information = _infoMessage

				' The connection is Nothing only when opening failed before it was assigned, and
				' then no handler was ever added.
				If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, New SqlClient.SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)
				CacheExpiry.ExpireProcessRelatedCache()

				conn?.CloseConn()
				conn.Dispose()
			End Try

			Return result
		Finally
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function

	Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
		_infoMessage.AppendLine(e.Message)
	End Sub


End Class

Public Class CacheExpiry

	''' <summary>
	''' Empties the item list of the SalesOrderLine_TradingComparison data layer. Execute calls it
	''' whether or not the procedure succeeded.
	''' </summary>
	Public Shared Sub ExpireProcessRelatedCache()
		RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear()
	End Sub
End Class

End Namespace
