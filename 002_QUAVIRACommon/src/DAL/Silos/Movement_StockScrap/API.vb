Imports System.Collections.Concurrent
Imports System.Text
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Movement_StockScrap
''' <summary>
''' Runs usp_ProcessMovement_StockScrap to write stock off at one location. Failures from opening
''' the connection onward go into the returned ProcResult and are not thrown.
''' </summary>
Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	Private _infoMessage As StringBuilder
	Friend Property CacheItemList() As New BlockingCollection(Of CacheItem)
	Friend Property CacheName() As String
	''' <summary>
	''' True when at least one cached item has this ID, so a duplicated ID also gives True.
	''' </summary>
	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
		End Get
	End Property

	Public Sub New(ByVal appDbCredentials As AppDBCredentials)
		CacheName = "Movement_StockScrap"
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' Every argument is optional and unchecked here; the stored procedure decides which must be
	''' set.
	''' </summary>
	Public Function Execute(Optional ByVal ClientID As Integer? = Nothing, _
	 Optional ByVal Notes As String = Nothing, _
	 Optional ByVal ProductID As Integer? = Nothing, _
	 Optional ByVal StockLocationID As Integer? = Nothing, _
	 Optional ByVal StockQty As Decimal? = Nothing, _
	 Optional ByVal StockTypeID As Integer? = Nothing) As ProcResult

		Dim Parameters As New List(Of SqlClient.SqlParameter)
		' Never assigned after this, so every Finalise receives Nothing.
		Dim webUserName As String = Nothing
		RENNONOR.LastActivityDateTime = Date.Now

		Try

			'Set the parameters...
			Parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
			Parameters.Add(Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
			' InputOutput so the procedure can return the product id, which becomes ReturnValue.
			Parameters.Add(Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.InputOutput, ProductID))
			Parameters.Add(Helpers.ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))
			Parameters.Add(Helpers.ParameterHelper.CreateParameter("StockQty", SqlDbType.Decimal, ParameterDirection.Input, StockQty))
			Parameters.Add(Helpers.ParameterHelper.CreateParameter("StockTypeID", SqlDbType.Int, ParameterDirection.Input, StockTypeID))

			'Set the return object...
			Dim result As New ProcResult With { _
				.ProcName = "usp_ProcessMovement_StockScrap", _
				.RootName = "Movement_StockScrap", _
				.Parameters = Parameters, _
				.ProcType = DAL.Constants.Enums.ProcType.PROCESS _
			}

			'Show the global hour glass whilst in the data layer...
			If RENNONOR.ShowDALHourGlass IsNot Nothing Then RENNONOR.ShowDALHourGlass.Invoke()

			'Create a new connection and an instance of a command object...
			Dim conn As New Connection
			Dim cmd As New SqlClient.SqlCommand

			'Get ticks in order to start a stopwatch for timing the process...
			Dim startTicks As Long = Date.Now.Ticks

			Try

				_infoMessage = New StringBuilder
				'Try opening the connection...
				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
					' Throwing sends an open failure to the general catch, which records it in the
					' result.
					Throw New Exception(conn.ConnectionError)
				End If

				'Set the command for execution...
				cmd.Connection = conn.Conn
				cmd.CommandType = CommandType.StoredProcedure
				cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessMovement_StockScrap)
				cmd.CommandText = result.ProcName

				'Add the parameter collection...
				cmd.Parameters.AddRange(Parameters.ToArray())

				'Add the info message delegate...
				' Messages go into an instance field, so one instance must not run two calls at
				' once.
				AddHandler cmd.Connection.InfoMessage, New System.Data.SqlClient.SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)

				'Execute the stored procedure...
				cmd.ExecuteNonQuery()

				'GET THE OUTPUT PARAMETER VALUE(S)...
				If cmd.Parameters("@ProductID").Value Is DBNull.Value Then
					' A NULL output is returned as Nothing.
					result.ReturnValue = Nothing
				Else
					result.ReturnValue = CType(cmd.Parameters("@ProductID").Value, Integer?)
				End If

				'Finalise the result...
				result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

			Catch ex As SqlClient.SqlException

				'Finalise the result with any error...
				result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)

			Catch ex As Exception

				'Finalise the result with any error...
				result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

			Finally

				'Set the proc info message...
				result.Information = _infoMessage

				'Remove the info message delegate (if we have a connection)
				If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

				'Expire the cache irrespective of what happens with the SP...
				CacheExpiry.ExpireProcessRelatedCache()

				'Safely close and dispose of the connection...
				If conn IsNot Nothing Then conn.CloseConn()
				conn.Dispose()

			End Try

			' Returned after failures in the inner block too, so callers must check the result. An
			' exception while building the parameters still escapes.
			Return result

		Finally

			'Hide the global hiurglass...
			If RENNONOR.HideDALHourGlass IsNot Nothing Then RENNONOR.HideDALHourGlass.Invoke()

		End Try

	End Function

	Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlInfoMessageEventArgs)

		_infoMessage.AppendLine(e.Message)

	End Sub

End Class

End Namespace
