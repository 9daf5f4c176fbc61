' Provides the custom handlers for a client payment editor form, all of them working on the field
' set of the Configuration given to the constructor. PostInitialise prepares the form. For a
' stored receipt it flips the amount's sign; for a new one it fills the location from the current
' user, falling back to a single Unit location. It then refreshes the client balance through
' SetClientBalance. Main_PostSave runs after a save: for a linked sales order it confirms the
' order, recalculates totals and posts stock returns, then recalculates the client balance. Every
' step returns an error result at its first failure, so the later steps do not run.
Namespace ClientPayment.Editor
	Public Class CustomMethods : Inherits CloudStreet.WinForms.Base.CustomMethods
		''' <summary>
		''' Set once by the constructor; every handler reads and writes its Fields, so it must not
		''' be Nothing.
		''' </summary>
		Private _cfg As Configuration

#Region "CONSTRUCTOR"
		Friend Sub New(config As Configuration)
			_cfg = config
		End Sub
#End Region

#Region "POST-EVENTS"
		Friend Function PostInitialise() As QUAVIRA.Common.Structures.ICustomMethodResult
			With _cfg.Fields
				' A receipt ID means an existing receipt is being edited; without one the form is
				' for a new receipt.
				If .ClientReceiptID.HasValue Then
					'for existing Receipts -> reverse the ReceiptAmt-sign in the UI
					.ReceiptAmtTextBox.Value *= -1
				Else
					'get the CurrentLocation from user
					Dim ci As QUAVIRA.Common.DAL.Framework.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser.Get(CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserID, False)
					' Rows(0) is read only after the lookup succeeds and returns exactly one row;
					' otherwise the matching error result ends initialisation before the balance
					' refresh.
					If Not ci.Success Then
						Return New QUAVIRA.Common.Structures.CustomMethodError(ci)
					ElseIf Not ci.IsSingleRow Then
						Return New QUAVIRA.Common.Structures.CustomMethodSingleRowDataError(ci)
					Else
						.LocationID = ci.Data.Rows(0).Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.DBUser.Fields.CURRENTLOCATIONID)
						.LocationNameTextBox.Value = ci.Data.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.DBUser.Fields.CURRENTLOCATIONNAME)
						' If the user has no current location, the Unit-type location lookup must
						' yield exactly one row to become the default; for example, two Unit
						' locations give a single-row error.
						If Not .LocationID.HasValue Then
							Dim siloLocation As QUAVIRA.Common.DAL.Framework.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location.Get(False, False, QUAVIRA.Common.DAL.Constants.Enums.Location.Unit, False)
							If Not siloLocation.Success Then
								Return New QUAVIRA.Common.Structures.CustomMethodError(siloLocation)
							ElseIf Not siloLocation.IsSingleRow Then
								Return New QUAVIRA.Common.Structures.CustomMethodSingleRowDataError(siloLocation)
							Else
								.LocationID = siloLocation.Data.Rows(0).Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.Location.Fields.LOCATIONID)
								.LocationNameTextBox.Value = siloLocation.Data.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Location.Fields.LOCATIONNAME)
							End If
						End If
					End If
				End If

				' The balance is refreshed for new and existing receipts alike; Nothing is passed
				' because the handler does not use sender or e.
				Dim roResult As QUAVIRA.Common.Structures.ICustomMethodResult = SetClientBalance(Nothing, Nothing)
				If Not roResult.Success Then Return roResult
			End With

			Return New QUAVIRA.Common.Structures.CustomMethodSuccess
		End Function
#End Region

#Region "FIELD-EVENTS: MAIN"
		Friend Function Main_PostSave(sender As System.Object, e As System.EventArgs, ByVal isTabSuccess As Boolean) As QUAVIRA.Common.Structures.ICustomMethodResult
			With _cfg.Fields
				' A failed tab save returns Cancel, so none of the recalculations run.
				If Not isTabSuccess Then Return New QUAVIRA.Common.Structures.CustomMethodCancel

				Dim roProcResult As QUAVIRA.Common.DAL.Framework.ProcResult

				If .SalesOrderID.HasValue Then
					Dim ci As QUAVIRA.Common.DAL.Framework.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID)
					If Not ci.Success Then
						Return New QUAVIRA.Common.Structures.CustomMethodError(ci)
					ElseIf Not ci.IsSingleRow Then
						Return New QUAVIRA.Common.Structures.CustomMethodSingleRowDataError(ci)
					ElseIf IsNothing(ci.Data.Rows(0).Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrder.Fields.WOOCOMMERCEID)) Then
						roProcResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_Confirm.Execute(.SalesOrderID)
						If Not roProcResult.Success Then Return New QUAVIRA.Common.Structures.CustomMethodError(roProcResult)
					End If

					' Line totals are recomputed first, then order totals.
					roProcResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderLine_CalcTotals.Execute(.SalesOrderID)
					If Not roProcResult.Success Then Return New QUAVIRA.Common.Structures.CustomMethodError(roProcResult)

					roProcResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
					If Not roProcResult.Success Then Return New QUAVIRA.Common.Structures.CustomMethodError(roProcResult)

					' A stock-return movement is posted only if the order has at least one
					' StockReturn credit line; an empty result skips it without error.
					Dim ci2 As QUAVIRA.Common.DAL.Framework.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrderCreditLine.Get(, QUAVIRA.Common.DAL.Constants.Enums.CreditType.StockReturn, , .SalesOrderID)
					If Not ci2.Success Then
						Return New QUAVIRA.Common.Structures.CustomMethodError(ci2)
					ElseIf Not ci2.IsEmpty Then
						roProcResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_SaleStockReturn.Execute(.SalesOrderID)
						If Not roProcResult.Success Then Return New QUAVIRA.Common.Structures.CustomMethodError(roProcResult)
					End If
				End If

				' Runs on every successful save, with or without a sales order.
				roProcResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_CalcBalance.Execute(.ClientID)
				If Not roProcResult.Success Then Return New QUAVIRA.Common.Structures.CustomMethodError(roProcResult)

				Return New QUAVIRA.Common.Structures.CustomMethodSuccess
			End With
		End Function

		Friend Function SetClientBalance(sender As System.Object, e As System.EventArgs) As QUAVIRA.Common.Structures.ICustomMethodResult
			With _cfg.Fields
				' With no client, or the anonymous client, or an empty balance result, the textbox
				' keeps its value and success is still returned; only the first row is read.
				If .ClientID.HasValue AndAlso .ClientID <> QUAVIRA.Common.DAL.Constants.Enums.Client.Anonymous Then
					Dim ci As QUAVIRA.Common.DAL.Framework.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceipt_Balance.Get(.ClientID)
					If Not ci.Success Then
						Return New QUAVIRA.Common.Structures.CustomMethodError(ci)
					ElseIf Not ci.IsEmpty Then
						.Client_BalanceTextBox.Value = ci.Data.Rows(0).Field(Of Decimal?)(QUAVIRA.Common.DAL.Silos.ClientReceipt_Balance.Fields.CLIENTBALANCE)
					End If
				End If

				Return New QUAVIRA.Common.Structures.CustomMethodSuccess
			End With
		End Function
#End Region

	End Class
End Namespace
