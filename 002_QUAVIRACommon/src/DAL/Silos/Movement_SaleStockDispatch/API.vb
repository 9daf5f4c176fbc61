' Runs the stored procedure usp_ProcessMovement_SaleStockDispatch with six parameters and wraps
' the outcome in a ProcResult. SalesOrderID goes in as InputOutput, and its value after execution
' becomes ReturnValue. Server info messages are gathered into a StringBuilder through a connection
' event handler and attached to the result. Every call shows the hourglass before the work and
' hides it afterwards, expires process-related cache, and turns exceptions into a finalised result
' instead of rethrowing.
Imports System.Text
Imports QUAVIRA.Common.DAL.Framework
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Models.SysSecurity
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Constants


Namespace DAL.Silos.Movement_SaleStockDispatch
	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Replaced with a new builder on each Execute, filled by Proc_InfoMessage, and handed to
		''' result.Information.
		''' </summary>
		Private _infoMessage As StringBuilder

		Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "Movement_SaleStockDispatch"

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' True when at least one cached item has this ID, so a duplicated ID also gives True.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean

			Get
				Return (From item In CacheItemList Where item.CacheItemID = id).Any()
			End Get
		End Property

		''' <summary>
		''' IsSaleProcess defaults to Nothing, which for a Boolean means False. Left out, it is
		''' therefore sent as False.
		''' </summary>
		Public Function Execute(Optional DispatchQty As Decimal? = Nothing, Optional DispatchStockLocationID As Int32? = Nothing, Optional IsSaleProcess As Boolean = Nothing, Optional Notes As String = Nothing, Optional SalesOrderID As Int32? = Nothing, Optional SalesOrderLineID As Int32? = Nothing) As ProcResult
			Dim parameters As New List(Of SqlParameter)
			Dim webUserName As String = Nothing

			'Update LastActivityDateTime so we know when we last used an API. (May not have asked for any data from the SS).
			RENNONOR.LastActivityDateTime = DateTime.Now
			Try

				parameters.Add(ParameterHelper.CreateParameter("DispatchQty", SqlDbType.Decimal, ParameterDirection.Input, DispatchQty))
				parameters.Add(ParameterHelper.CreateParameter("DispatchStockLocationID", SqlDbType.Int, ParameterDirection.Input, DispatchStockLocationID))
				parameters.Add(ParameterHelper.CreateParameter("IsSaleProcess", SqlDbType.Bit, ParameterDirection.Input, IsSaleProcess))
				parameters.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
				' InputOutput, so the procedure can replace the value sent in. It is read back
				' after execution and becomes ReturnValue.
				parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderID))
				parameters.Add(ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))

				Dim result As New ProcResult With {
					.ProcName = "usp_ProcessMovement_SaleStockDispatch",
					.RootName = "Movement_SaleStockDispatch",
					.Parameters = parameters,
					.ProcType = Enums.ProcType.PROCESS
				}

				' The outer Finally hides the hourglass again, even if an exception escapes the
				' inner block.
				RENNONOR.ShowDALHourGlass?.Invoke()

				Dim conn As New Connection
				Dim cmd As New SqlCommand
				' Passed to every Finalise call below, on success or failure alike.
				Dim startTicks As Long = DateTime.Now.Ticks
				Try
					_infoMessage = New StringBuilder()
					Dim isConnected As Boolean = conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
					' A failed connection becomes an exception that the general Catch below turns
					' into a finalised result.
					If Not isConnected Then
						Throw New Exception(conn.ConnectionError)
					End If
					cmd.Connection = conn.Conn
					cmd.CommandType = CommandType.StoredProcedure
					cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessMovement_SaleStockDispatch)
					cmd.CommandText = result.ProcName
					cmd.Parameters.AddRange(parameters.ToArray)
					' Attached before execution so that messages raised while the procedure runs
					' reach _infoMessage.
					AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

					cmd.ExecuteNonQuery()
					' DBNull cannot be cast to Int32?, so it is mapped to Nothing first.
					If cmd.Parameters("@SalesOrderID").Value Is DBNull.Value Then
						result.ReturnValue = Nothing
					Else
						result.ReturnValue = CType(cmd.Parameters("@SalesOrderID").Value, Int32?)
					End If

					result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
				Catch sqlEx As SqlClient.SqlException
					result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
				Catch ex As Exception
					result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
				Finally
					' Runs whether or not an exception occurred, so the result always carries
					' whatever messages arrived.
					result.Information = _infoMessage
					If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					' Cache is expired after every call, including failed ones.
					CacheExpiry.ExpireProcessRelatedCache()
					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
				End Try
				Return result
			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function

		''' <summary>
		''' Each server message is added on its own line.
		''' </summary>
		Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub

	End Class
End Namespace
