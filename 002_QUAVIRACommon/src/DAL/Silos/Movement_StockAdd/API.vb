' Runs the usp_ProcessMovement_StockAdd stored procedure with up to six optional values and wraps
' the outcome in a ProcResult. Execute builds the parameter list and opens a connection with the
' credentials kept from the constructor. It then runs the procedure and reads ProductID back as
' the return value. Server info messages reach the shared _infoMessage builder through
' Proc_InfoMessage, and Execute renews that builder on each call and attaches it to the result.
' Once the procedure has been attempted, whether it succeeded or failed, the related caches are
' cleared and the connection is closed.
Imports System.Collections.Concurrent
Imports System.Text
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Movement_StockAdd
Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	Private _infoMessage As StringBuilder
	Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "Movement_StockAdd"

	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True when at least one cached item has this ID, so a duplicated ID also gives True.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
		End Get
	End Property

	Public Sub New(ByVal appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' Errors from opening the connection or running the procedure are recorded in the result
	''' rather than thrown, and each argument left out goes to the helper as Nothing.
	''' </summary>
	Public Function Execute(Optional ByVal ClientID As Nullable(Of Integer) = Nothing, Optional ByVal Notes As String = Nothing, Optional ByVal ProductID As Nullable(Of Integer) = Nothing, Optional ByVal StockLocationID As Nullable(Of Integer) = Nothing, Optional ByVal StockQty As Nullable(Of Decimal) = Nothing, Optional ByVal StockTypeID As Nullable(Of Integer) = Nothing) As ProcResult

		Dim Parameters As New List(Of SqlClient.SqlParameter)
		Dim webUserName As String = Nothing
		RENNONOR.LastActivityDateTime = DateTime.Now
		Try
			Parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
			Parameters.Add(Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
			' InputOutput, so the value the procedure writes back here becomes the result's
			' ReturnValue.
			Parameters.Add(Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.InputOutput, ProductID))
			Parameters.Add(Helpers.ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))
			Parameters.Add(Helpers.ParameterHelper.CreateParameter("StockQty", SqlDbType.Decimal, ParameterDirection.Input, StockQty))
			Parameters.Add(Helpers.ParameterHelper.CreateParameter("StockTypeID", SqlDbType.Int, ParameterDirection.Input, StockTypeID))

			Dim Result As New ProcResult With {.ProcName = "usp_ProcessMovement_StockAdd", .RootName = "Movement_StockAdd", .Parameters = Parameters, .ProcType = Enums.ProcType.PROCESS}

			RENNONOR.ShowDALHourGlass?.Invoke

			Dim conn As New Framework.Connection
			Dim cmd As New SqlClient.SqlCommand
			' Taken before the connection opens, so the time passed to Finalise includes
			' connecting.
			Dim startTicks As Long = DateTime.Now.Ticks
			_infoMessage = New StringBuilder
			Try
				' A failed open becomes an exception so that the generic Catch below records the
				' connection error in the result.
				If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)
				cmd.Connection = conn.Conn
				cmd.CommandType = CommandType.StoredProcedure
				cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessMovement_StockAdd)
				cmd.CommandText = Result.ProcName
				cmd.Parameters.AddRange(Parameters.ToArray)
				AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				cmd.ExecuteNonQuery

				' Read back by the name @ProductID, which must match the name the helper gave the
				' parameter; a database NULL gives a ReturnValue of Nothing.
				If cmd.Parameters("@ProductID").Value Is DBNull.Value Then
					Result.ReturnValue = Nothing
				Else
					Result.ReturnValue = DirectCast(cmd.Parameters("@ProductID").Value, Integer?)
				End If

				Result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

			Catch ex As SqlClient.SqlException
				' SQL errors and other errors go to different arguments of Finalise.
				Result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
			Catch ex As Exception
				Result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
			Finally
				Result.Information = _infoMessage
				If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				' Sits in the Finally, so the caches are cleared even when the procedure failed or
				' never ran.
				CacheExpiry.ExpireProcessRelatedCache
				If conn IsNot Nothing Then conn.CloseConn()
				conn.Dispose()
			End Try

			Return Result

		Finally
			' Hides the hourglass even when building the parameters throws; that exception is not
			' caught here and reaches the caller.
			RENNONOR.HideDALHourGlass?.Invoke
		End Try

	End Function

	Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
		_infoMessage.AppendLine(e.Message)
	End Sub

End Class
End Namespace
