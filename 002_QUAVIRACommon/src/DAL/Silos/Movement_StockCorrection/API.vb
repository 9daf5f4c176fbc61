' Runs usp_ProcessMovement_StockCorrection with an actual quantity, movement type, notes, product
' and stock location, all optional, and returns a ProcResult describing the outcome. Execute turns
' the arguments into SQL parameters and opens a connection with the credentials kept from the
' constructor. It then runs the procedure and reads ProductID back as the return value.
' Proc_InfoMessage appends server messages to _infoMessage, which Execute renews for each call and
' hands to the result. After every attempt the related caches are cleared and the connection is
' closed.
Imports System.Collections.Concurrent
Imports System.Text
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Movement_StockCorrection
Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	Private _infoMessage As StringBuilder
	Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "Movement_StockCorrection"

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
	''' ActualQty is passed to the procedure as given, and no difference from current stock is
	''' worked out here.
	''' </summary>
	Public Function Execute(Optional ByVal ActualQty As Nullable(Of Decimal) = Nothing, Optional ByVal MovementTypeID As Nullable(Of Integer) = Nothing, Optional ByVal Notes As String = Nothing, Optional ByVal ProductID As Nullable(Of Integer) = Nothing, Optional ByVal StockLocationID As Nullable(Of Integer) = Nothing) As ProcResult

		Dim Parameters As New List(Of SqlClient.SqlParameter)
		Dim webUserName As String = Nothing
		RENNONOR.LastActivityDateTime = DateTime.Now
		Try
			Parameters.Add(Helpers.ParameterHelper.CreateParameter("ActualQty", SqlDbType.Decimal, ParameterDirection.Input, ActualQty))
			Parameters.Add(Helpers.ParameterHelper.CreateParameter("MovementTypeID", SqlDbType.Int, ParameterDirection.Input, MovementTypeID))
			Parameters.Add(Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
			' InputOutput, so after the call this parameter holds whatever the procedure set, and
			' that value becomes ReturnValue.
			Parameters.Add(Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.InputOutput, ProductID))
			Parameters.Add(Helpers.ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))

			Dim Result As New ProcResult With {.ProcName = "usp_ProcessMovement_StockCorrection", .RootName = "Movement_StockCorrection", .Parameters = Parameters, .ProcType = Enums.ProcType.PROCESS}

			RENNONOR.ShowDALHourGlass?.Invoke

			Dim conn As New Framework.Connection
			Dim cmd As New SqlClient.SqlCommand
			Dim startTicks As Long = DateTime.Now.Ticks
			Try
				' Renewed inside the Try, so messages from an earlier call on this instance are
				' not carried into this result.
				_infoMessage = New StringBuilder
				' A failed open throws here and is recorded by the generic Catch below instead of
				' reaching the caller.
				If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)
				cmd.Connection = conn.Conn
				cmd.CommandType = CommandType.StoredProcedure
				' The timeout comes from the data layer's setting for this procedure rather than
				' the SqlCommand default.
				cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessMovement_StockCorrection)
				cmd.CommandText = Result.ProcName
				cmd.Parameters.AddRange(Parameters.ToArray)
				AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				cmd.ExecuteNonQuery

				' A database NULL in the returned ProductID gives a ReturnValue of Nothing;
				' otherwise the boxed value is unboxed as a nullable Integer.
				If cmd.Parameters("@ProductID").Value Is DBNull.Value Then
					Result.ReturnValue = Nothing
				Else
					Result.ReturnValue = DirectCast(cmd.Parameters("@ProductID").Value, Integer?)
				End If

				Result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

			Catch ex As SqlClient.SqlException
				Result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
			Catch ex As Exception
				Result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
			Finally
				Result.Information = _infoMessage
				' Skipped when the open failed before a connection was assigned, since there is
				' then no handler to remove.
				If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				' Runs in the Finally, so caches are cleared after failed corrections too.
				CacheExpiry.ExpireProcessRelatedCache
				If conn IsNot Nothing Then conn.CloseConn()
				conn.Dispose()
			End Try

			Return Result

		Finally
			' Runs whatever happened above, including an exception from parameter creation, which
			' then reaches the caller.
			RENNONOR.HideDALHourGlass?.Invoke
		End Try

	End Function

	Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
		_infoMessage.AppendLine(e.Message)
	End Sub

End Class
End Namespace
