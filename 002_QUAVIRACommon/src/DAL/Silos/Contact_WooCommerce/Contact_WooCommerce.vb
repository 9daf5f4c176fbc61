' Sends one contact, identified by client, contact ID and contact details, to the
' usp_ProcessContact_WooCommerce stored procedure. It returns a ProcResult whose ReturnValue is
' the contact ID the procedure sends back. Execute builds the parameters and opens a connection
' with the credentials given to the constructor. It collects the server's informational messages
' through Proc_InfoMessage into a per-call buffer and records success or failure through Finalise
' instead of throwing. Whatever the outcome, it then calls CacheExpiry.ExpireProcessRelatedCache,
' which empties the cache lists of many other silos so their next reads go back to the database.
Imports System.Text
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Contact_WooCommerce
    Public Class API

		''' <summary>
		''' Used for every connection Execute opens and fixed at construction.
		''' </summary>
		Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
		''' <summary>
		''' Buffer for server messages. It is replaced at the start of each Execute run and handed
		''' to the result in that run's Finally block.
		''' </summary>
		Private _infoMessage As StringBuilder

		Public Sub New(appDbCredentials As Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' Cache entries for this silo, which CacheExists scans.
		''' </summary>
		Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
		Friend Property CacheName As String = "Contact_WooCommerce"

		''' <summary>
		''' True when at least one cached item has this ID, so a duplicated ID also gives True.
		''' </summary>
		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
			End Get
		End Property

		''' <summary>
		''' Every argument is optional. ContactID is both sent and read back, and the value read
		''' back becomes ReturnValue.
		''' </summary>
		Public Function Execute(Optional ClientID As Integer? = Nothing, Optional ContactID As Integer? = Nothing, Optional EmailAddress As String = Nothing, Optional FirstName As String = Nothing, Optional LastName As String = Nothing, Optional MobilePhone As String = Nothing) As Framework.ProcResult

			Dim parameters As New List(Of SqlClient.SqlParameter)
			Dim webUserName As String = Nothing

			' Records the activity time before any work is done, even if the call later fails.
			QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

			' The outer Try ensures the hourglass is hidden on every exit. An exception thrown
			' while the parameters are built is not caught here and reaches the caller.
			Try

				parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
				parameters.Add(Helpers.ParameterHelper.CreateParameter("ContactID", SqlDbType.Int, ParameterDirection.InputOutput, ContactID))
				parameters.Add(Helpers.ParameterHelper.CreateParameter("EmailAddress", SqlDbType.VarChar, ParameterDirection.Input, EmailAddress))
				parameters.Add(Helpers.ParameterHelper.CreateParameter("FirstName", SqlDbType.VarChar, ParameterDirection.Input, FirstName))
				parameters.Add(Helpers.ParameterHelper.CreateParameter("LastName", SqlDbType.VarChar, ParameterDirection.Input, LastName))
				parameters.Add(Helpers.ParameterHelper.CreateParameter("MobilePhone", SqlDbType.VarChar, ParameterDirection.Input, MobilePhone))

				' The parameter list kept on the result holds the same SqlParameter objects added
				' to the command below, so the output value of ContactID is visible through it as
				' well.
				Dim result As New Framework.ProcResult With {
					.ProcName = "usp_ProcessContact_WooCommerce",
					.RootName = "Contact_WooCommerce",
					.Parameters = parameters,
					.ProcType = ProcType.PROCESS
				}

				QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

				Dim conn As New Framework.Connection

				Dim cmd As New SqlClient.SqlCommand

				' Every outcome is finalised against this same start value, which is taken before
				' the connection is opened.
				Dim startTicks = DateTime.Now.Ticks
				' A new builder for each call, so only this run's server messages are collected.
				_infoMessage = New StringBuilder

				Try
					' OpenConn reports failure by returning False. The error text is thrown here
					' so the general Catch below finalises it like any other failure.
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If
					With cmd
						.Connection = conn.Conn
						.CommandType = CommandType.StoredProcedure
						' The timeout is looked up for this specific procedure rather than fixed
						' on the command.
						.CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessContact_WooCommerce)
						.CommandText = result.ProcName
						.Parameters.AddRange(parameters.ToArray)
					End With

					' Attached before execution, so this run's server messages are collected.
					AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

					cmd.ExecuteNonQuery()
					' The name "@ContactID" must match the name the helper gave the ContactID
					' parameter. A DBNull output becomes Nothing; any other value is the boxed
					' Integer, unboxed into Integer?.
					If cmd.Parameters("@ContactID").Value Is DBNull.Value Then
						result.ReturnValue = Nothing
					Else
						result.ReturnValue = DirectCast(cmd.Parameters("@ContactID").Value, Integer?)
					End If

					result.Finalise(webUserName, startTicks)

				Catch sqlEx As SqlClient.SqlException
					' SQL errors go to a different Finalise argument from other exceptions.
					' Neither kind is rethrown, so callers must inspect the returned result.
					result.Finalise(webUserName, startTicks, , , sqlEx)
				Catch ex As Exception
					result.Finalise(webUserName, startTicks, , ex)
				Finally
					result.Information = _infoMessage
					' cmd.Connection is Nothing when opening failed before it was assigned, so the
					' handler is removed only when it could have been added.
					If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					' This also runs on failure, so cached rows in other silos are dropped even if
					' the procedure did not complete.
					CacheExpiry.ExpireProcessRelatedCache()
					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
				End Try

				Return result
			Finally
				QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

		''' <summary>
		''' Appends each server message on its own line to the buffer created for the current run.
		''' </summary>
		Private Sub Proc_InfoMessage(ByVal sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub

	End Class

	''' <summary>
	''' Empties the cache list of each silo named below, so their next request reads from the
	''' database instead of serving rows cached before the contact was processed. A silo missing
	''' from this list keeps its cached rows after a call to Execute.
	''' </summary>
	Public Class CacheExpiry
		Public Shared Sub ExpireProcessRelatedCache()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickList.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedPickList_List.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleDutyDetails.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BondedStockSaleSummary_List.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingBondedStock.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.BrokingStock_CombinedList.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_SimpleList.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientInvoiceSummary.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceiptReconciliation.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.CommType_ByClientInvoiceSummary.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Contact.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Contact_ClientDefault.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Contact_SimpleList.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_BySalesOrder.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_DeliveryCheckInList.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_GRNIAnalysisList.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_List.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_RecipientList.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Search.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_StockReturnList.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_Unallocated.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryReport.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_DispatchList.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Editor.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_InvoiceReport.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_List.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Report.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine_GridLIst.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_DispatchList.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PendingList.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_PickList.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_Search.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_ShortQty.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_VCISList.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier_List.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier_Search.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Supplier_SimpleList.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierInvoice_Balance.CacheItemList.Clear()
			QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceImport_LogRetryList.CacheItemList.Clear()
		End Sub

	End Class

End Namespace
