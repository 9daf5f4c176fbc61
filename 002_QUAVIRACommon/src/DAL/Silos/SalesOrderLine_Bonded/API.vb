' Saves one bonded sales order line through the stored procedure usp_SaveSalesOrderLine_Bonded and
' reports the outcome in a ProcResult instead of throwing. Save turns its arguments into typed SQL
' parameters and opens a connection with the credentials given to the constructor. It then runs
' the procedure and reads the SalesOrderLineID output back as the return value. Whatever happens
' inside, it clears related caches through CacheExpiry and closes the connection, and the
' hourglass callbacks bracket the whole call. The class also keeps a cache list that the default
' property searches by ID.
Imports System.Collections.Concurrent
imports QUAVIRA.Common.DAL.Constants.Enums
imports QUAVIRA.Common.DAL.Framework
imports QUAVIRA.Common.DAL.Silos.SalesOrderLine_Bonded
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SalesOrderLine_Bonded 
Public Class API

	''' <summary>
	''' Set once by the constructor; Save reads its server, database, user name and password on
	''' every call.
	''' </summary>
	Private ReadOnly _appDbCredentials As AppDBCredentials

	''' <summary>
	''' Thread-safe collection that the default property scans; it is Friend so other code in the
	''' assembly can fill or clear it.
	''' </summary>
	Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem) = New BlockingCollection(Of Framework.CacheItem)
	Friend Property CacheName As String = "SalesOrderLine_Bonded"

	Public Sub New(ByVal appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' Only SalesOrderLineID is passed both ways. SQL and connection errors are recorded in the
	''' result through Finalise rather than thrown.
	''' </summary>
	Public Function Save(
						ByVal BatchSize As Integer?,
						ByVal DeliveryRotationNo As String,
						ByVal DispatchRotationNo As String,
						ByVal ItemListPrice As Decimal?,
						ByVal ItemPrice As Decimal?,
						ByVal ItemQty As Decimal?,
						ByVal Notes As String,
						ByVal ProductID As Integer?,
						ByVal RelatedPurchaseOrderLineID As Integer?,
						ByVal SalesOrderID As Integer?,
						ByVal SalesOrderLineID As Integer?,
						ByVal RequestedQty As Decimal?,
						ByVal WooCommerceID As Integer?
			)As ProcResult

		Dim cmd As SqlClient.SqlCommand
		Dim List As New List(Of SqlClient.SqlParameter)
		' Never assigned, so every Finalise call below gets Nothing as the user name.
		Dim webUserName As String = Nothing
		' rennonor and RENNONOR are the same name because Visual Basic ignores case. The activity
		' time is stamped before anything can fail.
		rennonor.LastActivityDateTime = Date.Now

		Try

			With List
				.Add(parameterhelper.CreateParameter("BatchSize",System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input ,BatchSize))
				.Add(parameterhelper.CreateParameter("DeliveryRotationNo",System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input ,DeliveryRotationNo))
				.Add(parameterhelper.CreateParameter("DispatchRotationNo",System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input ,DispatchRotationNo))
				.Add(parameterhelper.CreateParameter("ItemListPrice",System.Data.SqlDbType.Money, System.Data.ParameterDirection.Input ,ItemListPrice))
				.Add(parameterhelper.CreateParameter("ItemPrice",System.Data.SqlDbType.Money, System.Data.ParameterDirection.Input ,ItemPrice))
				.Add(parameterhelper.CreateParameter("ItemQty",System.Data.SqlDbType.Decimal, System.Data.ParameterDirection.Input ,ItemQty))
				.Add(parameterhelper.CreateParameter("Notes",System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input ,Notes))
				.Add(parameterhelper.CreateParameter("ProductID",System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input ,ProductID))
				.Add(parameterhelper.CreateParameter("RelatedPurchaseOrderLineID",System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input ,RelatedPurchaseOrderLineID))
				.Add(parameterhelper.CreateParameter("SalesOrderID",System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input ,SalesOrderID))
				' InputOutput, so the value passed in reaches the procedure and the procedure's
				' value can be read back after execution.
				.Add(parameterhelper.CreateParameter("SalesOrderLineID",System.Data.SqlDbType.Int, System.Data.ParameterDirection.InputOutput ,SalesOrderLineID))
				.Add(parameterhelper.CreateParameter("RequestedQty",System.Data.SqlDbType.Decimal, System.Data.ParameterDirection.Input ,RequestedQty))
				.Add(parameterhelper.CreateParameter("WooCommerceID",System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input ,WooCommerceID))
			End With

			Dim result As New ProcResult With {
				.ProcName = "usp_SaveSalesOrderLine_Bonded",
				.RootName = "SalesOrderLine_Bonded",
				.Parameters = List,
				.ProcType = ProcType.SAVE
			}

	        rennonor.ShowDALHourGlass?.Invoke()

	        Dim Conn As New Connection
			' Taken before the connection opens, so the timing Finalise receives includes
			' connecting.
			Dim startTicks As Long = DateTime.Now.Ticks

			Try

				' A failed open becomes an ordinary exception, so the general Catch records
				' ConnectionError in the result.
				If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)

	            cmd = New SqlClient.SqlCommand With {
					.Connection = Conn.Conn,
					.CommandType = Data.CommandType.StoredProcedure,
	                 .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(ProcType.SAVE),
	                .CommandText = result.ProcName
				}

				cmd.Parameters.AddRange(List.ToArray)
				cmd.ExecuteNonQuery()
				' A DBNull output counts as a failure and is handled by the general Catch below.
				If cmd.Parameters("@" & "SalesOrderLineID").Value Is DBNull.Value Then Throw New Exception("No value was returned for " & "SalesOrderLineID")
				result.ReturnValue = cmd.Parameters("@" & "SalesOrderLineID").Value

				result.Finalise(webUserName, startTicks)

			Catch sqlEx As SqlClient.SqlException
				' SqlException is caught before Exception because it derives from it, and it is
				' passed in a different Finalise argument.
				result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)
			Catch ex As Exception
				result.Finalise(webUserName, startTicks, Nothing, ex)
			Finally
				' Runs even when the save failed or the connection never opened, so related caches
				' are cleared in every case.
				Call CacheExpiry.ExpireSaveRelatedCache()
				If Conn IsNot Nothing Then Conn.CloseConn()
				Conn.Dispose()
			End Try

	        Return result

		Finally
	        ' Sits in the outer Finally, so the hourglass is hidden even if building the
	        ' parameters throws and the exception leaves Save.
	        rennonor.HideDALHourGlass?.Invoke()
		End Try
	End Function

	''' <summary>
	''' True when at least one cached item has this ID, so a duplicated ID also gives True.
	''' </summary>
	Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			' Scans every item, so an empty list gives False.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
		End Get
	End Property

End Class
End Namespace
