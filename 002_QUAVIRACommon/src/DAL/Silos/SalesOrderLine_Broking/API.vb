' Saves one broking sales order line by running the usp_SaveSalesOrderLine_Broking stored
' procedure and returns a ProcResult that records timing, the line ID the procedure hands back, or
' the error. Save turns its arguments into typed SQL parameters. It then opens a Connection with
' the credentials held by the instance, runs the procedure and reads the line ID back from its
' in-out parameter. Whatever the outcome, it then empties related silo caches through CacheExpiry
' and closes the connection. The hourglass callbacks on RENNONOR bracket the whole call.
Imports System.Data.SqlClient
Imports System.Linq
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SalesOrderLine_Broking
Public Class API
    ''' <summary>
    ''' Set once in the constructor and used for every connection this instance opens.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
	Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "SalesOrderLine_Broking"

	''' <summary>
	''' Being the Default property, it lets callers test a cached ID by writing api(id).
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True when at least one cached item has this ID, so a duplicated ID also gives True.
			Return (From item In CacheItemList
				Where item.CacheItemID = id).Any()
		End Get
	End Property

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

    Public Function Save(BatchSize As Integer?, BrokingItemPrice As Decimal?, ItemPrice As Decimal?, ItemQty As Decimal?, Notes As String, ProductID As Integer?, SalesOrderID As Integer?, SalesOrderLineID As Integer?) As ProcResult
		Dim parameters As New List(Of SqlClient.SqlParameter)
		Dim webUserName As String = Nothing
		' Recorded before any work, so a call that later fails still counts as activity.
		RENNONOR.LastActivityDateTime = Date.Now
		Try
			parameters.Add(ParameterHelper.CreateParameter("BatchSize", SqlDbType.Int, ParameterDirection.Input, BatchSize))
			parameters.Add(ParameterHelper.CreateParameter("BrokingItemPrice", SqlDbType.Money, ParameterDirection.Input, BrokingItemPrice))
			parameters.Add(ParameterHelper.CreateParameter("ItemPrice", SqlDbType.Money, ParameterDirection.Input, ItemPrice))
			parameters.Add(ParameterHelper.CreateParameter("ItemQty", SqlDbType.Decimal, ParameterDirection.Input, ItemQty))
			parameters.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
			parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
			parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
			' In-out parameter: the supplied ID goes in, and the value the procedure leaves here
			' is read back after execution.
			parameters.Add(ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderLineID))

			Dim result = New ProcResult With{.ProcName = "usp_SaveSalesOrderLine_Broking", .RootName = "SalesOrderLine_Broking", .Parameters = parameters, .ProcType = Enums.ProcType.SAVE}
			' Shown inside the outer Try so its matching Hide runs even if anything below throws.
			RENNONOR.ShowDALHourGlass?.Invoke()

			Using conn As New Connection
				Dim cmd As SqlCommand
				Dim startTicks As Long = Date.Now.Ticks
				Try
					' A failed open is turned into an exception, so it is finalised through the
					' general Catch like any other error.
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
					cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveSalesOrderLine_Broking), .CommandText = result.ProcName}
					cmd.Parameters.AddRange(parameters.ToArray)
					cmd.ExecuteNonQuery()

					' A missing output ID counts as a failure: the thrown exception lands in the
					' Catch below and ReturnValue is never set.
					If cmd.Parameters("@SalesOrderLineID").Value Is DBNull.Value Then
						Throw New Exception("No value was returned for SalesOrderLineID")
					End If

					result.ReturnValue = CType(cmd.Parameters("@SalesOrderLineID").Value, Integer?)
					result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
				Catch SqlEx As SqlException
					' Errors are recorded on the result instead of rethrown, so callers must
					' inspect the ProcResult rather than rely on catching exceptions.
					result.Finalise(webUserName, startTicks, Nothing, Nothing, SqlEx, False)
				Catch ex As Exception
					result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
				Finally
					' Runs in Finally, so the caches are emptied even when the save failed; an
					' exception raised here would escape Save instead of being recorded on the
					' result.
					CacheExpiry.ExpireSaveRelatedCache()
					conn?.CloseConn()
				End Try
				Return result
			End Using
		Finally
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function
End Class
End Namespace
