' Saves a duty-paid sales order line by passing twelve values to usp_SaveSalesOrderLine_DutyPaid
' and returns a ProcResult carrying the line ID read back from the procedure. Save builds the
' parameters, runs the procedure on a new connection, records success or failure on the result
' through Finalise, and clears related caches whether or not the save worked.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SalesOrderLine_DutyPaid
Public Class API

	Private ReadOnly _appDbCredentials As AppDBCredentials
	Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
	Friend Property CacheName As String = "SalesOrderLine_DutyPaid"
	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
		End Get
	End Property

	Public Sub New(ByVal appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

#Region " Save "

	''' <summary>
	''' SalesOrderLineID is the only parameter sent in both directions; the value the procedure
	''' leaves in it becomes ReturnValue. An error while building parameters happens before the
	''' inner Try, so it reaches the caller instead of being recorded on a ProcResult.
	''' </summary>
	Public Function Save(ByVal BatchSize As Integer?, ByVal ItemListPrice As Decimal?, ByVal ItemPrice As Decimal?, ByVal ItemQty As Decimal?, ByVal Notes As String,
	ByVal ProductID As Integer?, ByVal SalesOrderID As Integer?, ByVal SalesOrderLineID As Integer?, ByVal RequestedQty As Decimal?, ByVal WooCommerceID As Integer?, ByVal DispatchRotationNo As String, ByVal RelatedPurchaseOrderLineID As Integer?) As ProcResult
		Dim webUserName As String = Nothing
		Dim parameters As New List(Of SqlParameter)

		RENNONOR.LastActivityDateTime = DateTime.Now
		Try
			parameters.Add(ParameterHelper.CreateParameter("BatchSize", SqlDbType.Int, ParameterDirection.Input, BatchSize))
			parameters.Add(ParameterHelper.CreateParameter("ItemListPrice", SqlDbType.Money, ParameterDirection.Input, ItemListPrice))
			parameters.Add(ParameterHelper.CreateParameter("ItemPrice", SqlDbType.Money, ParameterDirection.Input, ItemPrice))
			parameters.Add(ParameterHelper.CreateParameter("ItemQty", SqlDbType.Decimal, ParameterDirection.Input, ItemQty))
			parameters.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
			parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
			parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
			parameters.Add(ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderLineID))
			parameters.Add(ParameterHelper.CreateParameter("RequestedQty", SqlDbType.Decimal, ParameterDirection.Input, RequestedQty))
			parameters.Add(ParameterHelper.CreateParameter("WooCommerceID", SqlDbType.Int, ParameterDirection.Input, WooCommerceID))
			parameters.Add(ParameterHelper.CreateParameter("DispatchRotationNo", SqlDbType.VarChar, ParameterDirection.Input, DispatchRotationNo))
			parameters.Add(ParameterHelper.CreateParameter("RelatedPurchaseOrderLineID", SqlDbType.Int, ParameterDirection.Input, RelatedPurchaseOrderLineID))

			' Created before the connection opens, so that connection and execution errors can be
			' recorded on it by Finalise.
			Dim result As New ProcResult With {.ProcName = "usp_SaveSalesOrderLine_DutyPaid", .RootName = "SalesOrderLine_DutyPaid", .Parameters = parameters, .ProcType = Enums.ProcType.SAVE}

			RENNONOR.ShowDALHourGlass?.Invoke()
			Dim conn As New Connection
			Dim startTicks As Long = Date.Now.Ticks

			Try
				' Open connection...
				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

				Dim cmd As New SqlCommand With {
					.Connection = conn.Conn,
					.CommandType = CommandType.StoredProcedure,
					.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveSalesOrderLine_DutyPaid),
					.CommandText = result.ProcName
				}
				cmd.Parameters.AddRange(parameters.ToArray)
				' ExecuteNonQuery is enough because only the output parameter is read, not any
				' result set.
				cmd.ExecuteNonQuery()

				' A null id counts as a failure. The exception is caught below and recorded on
				' result, so ReturnValue stays unset.
				If cmd.Parameters("@SalesOrderLineID").Value Is DBNull.Value Then Throw New Exception("No value was returned for SalesOrderLineID")
				result.ReturnValue = CType(cmd.Parameters("@SalesOrderLineID").Value, Integer?)

				' After this, the Finally block expires the save-related caches on success and
				' failure alike, before the connection closes, so readers reload instead of
				' keeping rows the procedure may have changed.
				result.Finalise(webUserName, startTicks)

			Catch ex As SqlException
				result.Finalise(webUserName, startTicks, , , ex)
			Catch ex As Exception
				result.Finalise(webUserName, startTicks, , ex)
			Finally
				' Expire cache...
				CacheExpiry.ExpireSaveRelatedCache()
				' Close connection...
				If conn IsNot Nothing Then conn.CloseConn()
				conn.Dispose()
			End Try

			Return result

		Finally
			' Hides the hourglass on every exit, including when building the parameters threw
			' before ShowDALHourGlass ran.
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try
	End Function
#End Region ' Save

End Class

End Namespace
