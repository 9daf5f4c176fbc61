' Saves a sales order's delivery details through the usp_SaveSalesOrder_Delivery stored procedure
' and reports the outcome as a ProcResult. Save turns each argument into a SqlParameter and opens
' a Framework.Connection with the credentials kept from the constructor. It then runs the
' procedure and reads SalesOrderID back from its InputOutput parameter. Errors from opening or
' running are handed to ProcResult.Finalise instead of being thrown, and
' CacheExpiry.ExpireSaveRelatedCache runs either way. CacheExists searches a separate
' CacheItemList by ID.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SalesOrder_Delivery

Public Class API
	''' <summary>
	''' Set once by the constructor and read on every Save to open the connection.
	''' </summary>
	Private ReadOnly _appDbCredentials As AppDBCredentials

	''' <summary>
	''' Thread-safe store searched by CacheExists; Save neither reads it nor adds to it.
	''' </summary>
	Friend Property CacheItemList As BlockingCollection(Of QUAVIRA.Common.DAL.Framework.CacheItem) = New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "SalesOrder_Delivery"

	''' <summary>
	''' True when at least one cached item has this ID, so a duplicated ID also gives True.
	''' </summary>
	Public ReadOnly Property CacheExists(id As Int64) As Boolean
		Get
			' Scans every item, so an empty list gives False and the cost grows with the list's
			' size.
			Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Any()
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub


	Public Function [Save](
		ByVal DeliveryContactID As Integer?,
		ByVal GiftMsg As String,
		ByVal PersonalMsg As String,
		ByVal PickListMsg As String,
		ByVal SalesOrderID As Integer?,
		ByVal ScheduledDispatchDate As Date?,
		ByVal DeliveryFirstName As String,
		ByVal DeliveryLastName As String,
		ByVal DeliveryMethodID As Integer?,
		ByVal OverrideDeliveryCost As Decimal?,
		ByVal DeliveryAddressID As Integer?
	) As ProcResult
		Dim result As ProcResult
		Dim parameters As New List(Of SqlClient.SqlParameter)
		Dim webUserName As String = Nothing
		' Stamped before any work, so a Save that later fails still updates it.
		QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

		Try

			parameters.Add(ParameterHelper.CreateParameter("DeliveryContactID", SqlDbType.Int, ParameterDirection.Input, DeliveryContactID))
			parameters.Add(ParameterHelper.CreateParameter("GiftMsg", SqlDbType.VarChar, ParameterDirection.Input, GiftMsg))
			parameters.Add(ParameterHelper.CreateParameter("PersonalMsg", SqlDbType.VarChar, ParameterDirection.Input, PersonalMsg))
			parameters.Add(ParameterHelper.CreateParameter("PickListMsg", SqlDbType.VarChar, ParameterDirection.Input, PickListMsg))
			' InputOutput: the caller's value goes in, and the procedure's value is read back
			' after execution.
			parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderID))
			parameters.Add(ParameterHelper.CreateParameter("ScheduledDispatchDate", SqlDbType.Date, ParameterDirection.Input, ScheduledDispatchDate))
			parameters.Add(ParameterHelper.CreateParameter("DeliveryFirstName", SqlDbType.VarChar, ParameterDirection.Input, DeliveryFirstName))
			parameters.Add(ParameterHelper.CreateParameter("DeliveryLastName", SqlDbType.VarChar, ParameterDirection.Input, DeliveryLastName))
			parameters.Add(ParameterHelper.CreateParameter("DeliveryMethodID", SqlDbType.Int, ParameterDirection.Input, DeliveryMethodID))
			parameters.Add(ParameterHelper.CreateParameter("OverrideDeliveryCost", SqlDbType.Money, ParameterDirection.Input, OverrideDeliveryCost))
			parameters.Add(ParameterHelper.CreateParameter("DeliveryAddressID", SqlDbType.Int, ParameterDirection.Input, DeliveryAddressID))

			' Built before the connection opens, so every Catch below has a populated result to
			' finalise.
			result = New ProcResult
			result.ProcName = "usp_SaveSalesOrder_Delivery"
			result.RootName = "SalesOrder_Delivery"
			result.Parameters = parameters
			result.ProcType = ProcType.SAVE

			' Null-conditional, so no handler means no call; the outer Finally hides it even if an
			' exception escapes.
			QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
			Using conn As New Framework.Connection

				Dim cmd As SqlClient.SqlCommand
				Dim startTicks As Long = Date.Now.Ticks

				Try
					' A False from OpenConn becomes an exception carrying ConnectionError, which
					' the general Catch hands to Finalise.
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
					cmd = New System.Data.SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveSalesOrder_Delivery), .CommandText = result.ProcName}
					cmd.Parameters.AddRange(parameters.ToArray)
					cmd.ExecuteNonQuery()

					' A null output is treated as an error, which leaves ReturnValue unset.
					If cmd.Parameters("@SalesOrderID").Value Is DBNull.Value Then Throw New Exception("No value was returned for SalesOrderID")
					' If the procedure sets the output to 1042, ReturnValue becomes an Integer?
					' holding 1042.
					result.ReturnValue = CType(cmd.Parameters("@SalesOrderID").Value, Integer?)

					result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
				Catch sqlEx As SqlClient.SqlException
					' Must stay before the general Catch so SQL errors reach Finalise in their own
					' argument slot.
					result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
				Catch ex As Exception
					result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
				Finally
					' Runs after success and failure alike, before the connection is closed.
					CacheExpiry.ExpireSaveRelatedCache()
					conn?.CloseConn()
				End Try
			End Using
			' Errors raised in the connection block end up inside result rather than thrown, so
			' this line is reached after each of them.
			Return result
		Finally
			QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function
End Class
End Namespace
