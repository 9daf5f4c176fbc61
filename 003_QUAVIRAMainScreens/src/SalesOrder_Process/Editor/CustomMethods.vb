' Drives a sales order processing screen: it sets defaults when the order loads, decides whether
' the save button asks for confirmation, and performs the chosen actions on save. All members
' share the field set in _cfg.Fields, so a check box ticked by PostInitialise or by the payment
' method handler becomes an instruction that Main_Save later carries out. Main_Save validates,
' confirms the order, takes a receipt, adds the order to an invoice summary, returns and
' dispatches stock, recalculates totals and the client balance, then emails and prints reports.
' Each data-layer step returns at its first failure, and any steps already run stay applied. The
' two email helpers follow one pattern: server check, config lookup, recipients, PDF attachment,
' send.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.Reporting.Interfaces
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Namespace SalesOrder_Process.Editor
Public Class CustomMethods
	Inherits CloudStreet.WinForms.Base.CustomMethods

	''' <summary>
	''' Set once by the constructor; every method reads and writes the screen's values and controls
	''' through this configuration's Fields.
	''' </summary>
	Private _cfg As Configuration
	Friend Sub New(ByVal config As Configuration)
		_cfg = config
	End Sub

#Region " PostInitialise "

	''' <summary>
	''' Runs once the order has loaded, before the user edits anything; later steps read check boxes
	''' ticked by earlier ones, so the order of the blocks matters.
	''' </summary>
	Friend Function PostInitialise() As ICustomMethodResult

		With _cfg.Fields

			'If we are a Broking Stock Type
			If .StockTypeID = 2 Then
				' vbCrLf splits the caption over two lines.
				.IsAddToClientInvoiceSummaryCheckBox_Label.Caption = "Add to Selling Client" & vbCrLf & "Invoice Summary?"
				.IsPrintEmailInvoiceCheckBox_Label.Caption = "Print/Email Broking Receipt?"
			Else
				.IsAddToClientInvoiceSummaryCheckBox_Label.Caption = "Add to Client Invoice Summary?"
				.IsPrintEmailInvoiceCheckBox_Label.Caption = "Print/Email Invoice?"
			End If

			'If this order is fully paid, set the Receipt Amount = Total
			If .IsFullyPaid = True Then
				.OutstandingReceiptAmtTextBox.Value = .TotalReceiptAmt
			End If

			'If already added to an invoice then mark is as added
			If Not .ClientInvoiceSummaryID Is Nothing Then
				.IsAddToClientInvoiceSummaryCheckBox.IsChecked = True
			End If

			' True only for ClientID 1 with an unpaid order and no payment method chosen; here it
			' only stops the dispatch box being ticked by default below.
			Dim blnEnableSave As Boolean

			If .ClientID = 1 AndAlso .IsFullyPaid = False AndAlso .PaymentMethodComboBox.SelectedValue Is Nothing Then
				blnEnableSave = True
			Else
				blnEnableSave = False
			End If

			' With no line items the dispatch box is cleared; with items it is ticked when fully
			' dispatched or SaleLocationTypeID is 1, unless blnEnableSave holds; in any other case
			' it keeps its loaded value.
			If .HasLineItem <> True Then
				.IsMarkAllItemsAsDispatchedCheckBox.IsChecked = False
			ElseIf .IsFullyDispatched = True OrElse .SaleLocationTypeID = 1 Then
				If blnEnableSave = False Then
					.IsMarkAllItemsAsDispatchedCheckBox.IsChecked = True
				End If
			End If

			If Not .TastingNotesContactIDComboBox.SelectedValue Is Nothing Then
				' Needs exactly one contact row; a failed lookup or any other row count ends
				' initialisation with an error result. The stored email and name feed the comm
				' type default below and SendTastingNotesEmail.
				Dim contactItem As CacheItem = RENNONOR.DataLayer.Contact.Get(Nothing, .TastingNotesContactIDComboBox.SelectedValue, False, Nothing)
				If Not contactItem.Success Then
					Return New CustomMethodError(contactItem)
				ElseIf Not contactItem.IsSingleRow Then
					Return New CustomMethodSingleRowDataError(contactItem)
				End If
				.TastingNotesContactEmailAddress = contactItem.Data.Rows(0).Field(Of String)(Silos.Contact.Fields.EMAILADDRESS)
				.TastingNotesContactName = contactItem.Data.Rows(0).Field(Of String)(Silos.Contact.Fields.CONTACTSHORTNAME)
			End If

			If .ClientTypeID = 3 Then
				'For any client company
				.IsPrintEmailInvoiceCheckBox.IsChecked = True
			End If

			' Reads the dispatch box after the block above has set it, so the dispatch note
			' default follows that decision.
			If .ClientTypeID = 3 Then
				'For any fully dispatched client company orders
				If .IsMarkAllItemsAsDispatchedCheckBox.IsChecked = True Then
					.IsPrintDispatchNoteCheckBox.IsChecked = True
				End If
			End If

			'If this is a normal client with sales lines and no gift voucher then default printing tasting notes
			If .ParentClientTypeID = 1 AndAlso _
				.HasSalesOrderLineItem = True AndAlso .HasGiftVoucher = False AndAlso (.IsDutyOnly <> True) Then

				.IsPrintEmailTastingNotesCheckBox.IsChecked = True

			End If

			'Clear the print/email options for client 1
			If .ClientID = 1 Then
				.IsPrintEmailInvoiceCheckBox.IsChecked = False
				.IsPrintEmailTastingNotesCheckBox.IsChecked = False
				.IsPrintDispatchNoteCheckBox.IsChecked = False
			End If

			'Default Comm Type based on the contact selected based on comm type
			If Not .TastingNotesContactEmailAddress Is Nothing Then
				' Main_Save treats comm type 1 as email only, 2 as print only and 3 as both, so a
				' contact with an email address defaults to emailing and anything else to
				' printing.
				.CommTypeIDComboBox.SelectedValue = 1
			Else
				.CommTypeIDComboBox.SelectedValue = 2
			End If

			'Set the save button enabled state
			SetSaveButtonState(Nothing, Nothing)

			Return New CustomMethodSuccess

		End With

	End Function

#End Region

	''' <summary>
	''' For ClientID 1, choosing a payment method on an order with line items ticks the dispatch
	''' box. Clearing the method does not untick it here; SetSaveButtonState does that.
	''' </summary>
	Friend Function PaymentMethodComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) As ICustomMethodResult
		With _cfg.Fields
			If .ClientID = 1 AndAlso .PaymentMethodComboBox.SelectedValue IsNot Nothing AndAlso .HasLineItem = True Then
				.IsMarkAllItemsAsDispatchedCheckBox.IsChecked = True
			End If
			Return New CustomMethodSuccess
		End With
	End Function

#Region " Main Save "

	''' <summary>
	''' Steps run in a fixed order: prompts and validation, confirm, receipt, invoice summary, stock
	''' return and dispatch, totals and balance, then emails and printing. A failure returns at once
	''' without undoing earlier steps.
	''' </summary>
	Friend Function Main_Save() As ICustomMethodResult

		With _cfg.Fields
			'Validation - Cancel if there are No Sales Lines but there is a Composite Delivery Cost
			If .HasSalesOrderLineItem <> True AndAlso .CompositeDeliveryCost > 0 AndAlso .IsConfirmed <> True Then
				' Any answer other than Yes cancels the whole save before anything is written.
				If MessageBoxHelper.ShowYesNo("Are you sure you want to confirm this Sales Order? There are no Sales Lines but there is a Delivery Cost.", False) <> Windows.Forms.DialogResult.Yes Then
					Return New CustomMethodCancel
				End If
			End If
		End With


		With _cfg.Fields

			'Validation - You can not take payment unless you dispatch
			If .IsFullyPaid <> True AndAlso .PaymentMethodComboBox.SelectedValue IsNot Nothing AndAlso _
				.IsMarkAllItemsAsDispatchedCheckBox.IsChecked <> True AndAlso .IsMarkAllItemsAsDispatchedCheckBox.ControlPermissions.CurrentPermissionType = Security.PermissionType.Editor AndAlso _
				.IsFullyDispatched <> True AndAlso .IsDutyOnly <> True Then
				' Raised only when the dispatch box is editable but unticked and the order is not
				' already fully dispatched or duty only; a read-only dispatch box never triggers
				' it.
				Return New CustomMethodValidation("Payment cannot be taken here without dispatching the Sales Order. You may enter a Client Receipt via the Client Receipts/Payments screen")
			End If

			'If we are dispatching then do a credit check to ensure there is enough credit
			If .IsMarkAllItemsAsDispatchedCheckBox.IsChecked = True AndAlso .IsMarkAllItemsAsDispatchedCheckBox.ControlPermissions.CurrentPermissionType = Security.PermissionType.Editor Then
				' An empty balance result skips the credit check. A null remaining credit makes
				' the comparison Nothing, which If treats as False, so no prompt appears. Example:
				' limit 1000 and balance 1200 give remaining -200, so the user is asked.
				Dim balance As CacheItem = RENNONOR.DataLayer.ClientReceipt_Balance.Get(.ClientID)
				If Not balance.Success Then
					Return New CustomMethodError(balance)
				ElseIf Not balance.IsEmpty Then
					Dim strClientName = balance.Data.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.ClientReceipt_Balance.Fields.CLIENTNAME)
					Dim CreditLimit = balance.Data.Rows(0).Field(Of Decimal?)(QUAVIRA.Common.DAL.Silos.ClientReceipt_Balance.Fields.CREDITLIMIT)
					Dim CreditOutstanding = balance.Data.Rows(0).Field(Of Decimal?)(QUAVIRA.Common.DAL.Silos.ClientReceipt_Balance.Fields.CLIENTBALANCE)
					Dim CreditRemaining = balance.Data.Rows(0).Field(Of Decimal?)(QUAVIRA.Common.DAL.Silos.ClientReceipt_Balance.Fields.CREDITLIMITREMAINING)

					If CreditRemaining < 0 Then
						' {0:C2} formats as currency with two decimals in the current culture; a
						' null credit limit shows as zero through GetValueOrDefault.
						Dim strMessage = strClientName & vbCrLf & vbCrLf & _
						String.Format("Credit Limit: {0}", String.Format("{0:C2}", CreditLimit.GetValueOrDefault) & vbCrLf) & _
						String.Format("Credit Outstanding: {0}", String.Format("{0:C2}", CreditOutstanding) & vbCrLf) & _
						String.Format("Credit Remaining: {0}", String.Format("{0:C2}", CreditRemaining) & vbCrLf & vbCrLf) & _
						"Are you sure you want to continue?"
						If MessageBoxHelper.ShowYesNo(strMessage, False) <> Windows.Forms.DialogResult.Yes Then
							Return New CustomMethodCancel
						End If
					End If
				End If
			End If

			Dim blnIsStockDispatch_PrintDispatchNote As Boolean = False

			' A receipt is taken only when the order is unpaid and a payment method is chosen; the
			' dispatch flag also requires Editor permission, so a read-only ticked box dispatches
			' nothing.
			Dim blnSaveReceipt As Boolean = (.IsFullyPaid <> True AndAlso .PaymentMethodComboBox.SelectedValue IsNot Nothing)
			Dim blnDispatchAll As Boolean = (.IsMarkAllItemsAsDispatchedCheckBox.IsChecked = True AndAlso .IsMarkAllItemsAsDispatchedCheckBox.ControlPermissions.CurrentPermissionType = Security.PermissionType.Editor)
			Dim Result As ProcResult

			' Confirmation runs at most once: it is skipped when the order is already confirmed,
			' even if a receipt, credit line or dispatch follows.
			If (blnSaveReceipt = True OrElse .HasCreditLineItem = True OrElse blnDispatchAll = True) AndAlso .IsConfirmed <> True Then
				Result = RENNONOR.DataLayer.SalesOrder_Confirm.Execute(.SalesOrderID)
				If Not Result.Success Then
					Return New CustomMethodError(Result)
				End If
			End If

			' The receipt is for the outstanding amount; the third argument is True when the
			' amount entered is below zero.
			If blnSaveReceipt Then

				'Save a receipt for the outstanding amount
				Result = RENNONOR.DataLayer.ClientReceipt.Save(Nothing, Nothing, .OutstandingReceiptAmtTextBox.Value < 0, Nothing, .PaymentMethodComboBox.SelectedValue, Nothing, Nothing, .SalesOrderID, Nothing, Nothing)
				If Not Result.Success Then
					Return New CustomMethodError(Result)
				End If
				' The order is now paid in full: a Process tried again after a later step failed takes no second receipt.
				.IsFullyPaid = True

			End If

			'Add to Client Invoice Summary if required
			If .IsAddToClientInvoiceSummaryCheckBox.IsChecked = True AndAlso .IsAddToClientInvoiceSummaryCheckBox.ControlPermissions.CurrentPermissionType = Security.PermissionType.Editor Then
				' Runs only when the box is ticked and editable, so an order loaded with an
				' existing summary and a read-only box is not added again.
				Result = RENNONOR.DataLayer.SalesOrder_AddToClientInvoiceSummary.Execute(.SalesOrderID)
				If Not Result.Success Then
					Return New CustomMethodError(Result)
				End If
			End If

			' Sale stock is returned first; the optional dispatch then runs on refreshed totals;
			' stock is repopulated and line totals recalculated afterwards, whether or not a
			' dispatch happened.
			If .HasLineItem = True Then

				'Return Sale Stock
				Result = RENNONOR.DataLayer.Movement_SaleStockReturn.Execute(.SalesOrderID)
				If Not Result.Success Then
					Return New CustomMethodError(Result)
				End If

				' Duty-only orders skip the whole dispatch block, even when dispatch was
				' requested.
				If blnDispatchAll = True AndAlso .IsDutyOnly <> True Then
					'If we are dispatching all recalc the order totals so there is no chance of them being wrong
					Result = RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
					If Not Result.Success Then
						Return New CustomMethodError(Result)
					End If
					'Dispatch all stock (This is so that correct Tax Methods can be applied)
					Result = RENNONOR.DataLayer.Movement_SaleStockDispatch.Execute(Nothing, Nothing, True, Nothing, .SalesOrderID, Nothing)
					If Not Result.Success Then
						Return New CustomMethodError(Result)
					End If
					'Add to Payable Orders
					blnIsStockDispatch_PrintDispatchNote = True
					'Purchase Order Line Calc Totals
					Result = RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(Nothing, .SalesOrderID)
					If Not Result.Success Then
						Return New CustomMethodError(Result)
					End If
					Result = RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(Nothing, .SalesOrderID)
					If Not Result.Success Then
						Return New CustomMethodError(Result)
					End If
				End If

				'Now Populate the stock again
				Result = RENNONOR.DataLayer.Movement_PopulateSalesOrderStock.Execute(.SalesOrderID)
				If Not Result.Success Then
					Return New CustomMethodError(Result)
				End If

				Result = RENNONOR.DataLayer.SalesOrderLine_CalcTotals.Execute(.SalesOrderID)
				If Not Result.Success Then
					Return New CustomMethodError(Result)
				End If

			End If

			'To handle Full Payments for Orders with No Charges or where the charges are equal to the granted credit
			'Now set the Sales Order Totals
			Result = RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
			' Runs for every save, including orders with no line items, so order totals and then
			' the client balance always reflect the receipt and dispatch above.
			If Not Result.Success Then
				Return New CustomMethodError(Result)
			End If
			'Recalculate Client Balance
			Result = RENNONOR.DataLayer.Client_CalcBalance.Execute(.ClientID)
			If Not Result.Success Then
				Return New CustomMethodError(Result)
			End If

			'See if we are sending a report
			Dim blnIsEmailCopy As Boolean = (.CommTypeIDComboBox.SelectedValue = 1 OrElse .CommTypeIDComboBox.SelectedValue = 3)
			' Comm type 3 sets both flags, so a report can be added to the print list and emailed
			' in the same save.
			Dim blnIsPrintCopy As Boolean = (.CommTypeIDComboBox.SelectedValue = 2 OrElse .CommTypeIDComboBox.SelectedValue = 3)
			Dim lstReports As New List(Of IReport)

			' The same dispatch note report is added twice, so two copies print.
			If .IsPrintDispatchNoteCheckBox.IsChecked = True Then
				Dim rptDispatchNote As New Reports.SalesOrder_Dispatch.Custom.Report(.SalesOrderID)
				lstReports.Add(rptDispatchNote)
				lstReports.Add(rptDispatchNote)
			End If

			' Holds the result of the last email sent. Because both email blocks return on failure
			' before the print list is used, a failed email means nothing prints.
			Dim Results As ICustomMethodResult

			If .IsPrintEmailInvoiceCheckBox.IsChecked = True AndAlso .IsPrintEmailInvoiceCheckBox.ControlPermissions.CurrentPermissionType = Security.PermissionType.Editor AndAlso (blnIsEmailCopy Or blnIsPrintCopy) Then
				' StockTypeID 2 uses the broking report; every other value uses the standard sales
				' order report.
				If .StockTypeID = 2 Then
					Dim rptSalesOrderCDIS As New Reports.SalesOrder_Broking.Custom.Report(.SalesOrderID)
					If blnIsPrintCopy = True Then
						lstReports.Add(rptSalesOrderCDIS)
					End If
					If blnIsEmailCopy = True Then
						Results = SendInvoiceEmail(rptSalesOrderCDIS)
					End If
				Else
					Dim rptSalesOrderCDIS As New Reports.SalesOrder.Custom.Report(.SalesOrderID)
					If blnIsPrintCopy = True Then
						lstReports.Add(rptSalesOrderCDIS)
					End If
					If blnIsEmailCopy = True Then
						Results = SendInvoiceEmail(rptSalesOrderCDIS)
					End If
				End If
				If Not Results Is Nothing AndAlso Not Results.Success Then
					Return Results
				End If
			End If

			If .IsPrintEmailTastingNotesCheckBox.IsChecked = True AndAlso .IsPrintEmailTastingNotesCheckBox.ControlPermissions.CurrentPermissionType = Security.PermissionType.Editor AndAlso (blnIsEmailCopy Or blnIsPrintCopy) Then
				' The gift format box only chooses the flag passed to the tasting notes report;
				' both branches print and email it the same way.
				If .IsGiftFormatCheckBox.IsChecked = True Then
					Dim rptSalesOrderTastingNotes As New Reports.SalesOrder_TastingNotes.Custom.Report(.SalesOrderID, True)
					If blnIsPrintCopy = True Then
						lstReports.Add(rptSalesOrderTastingNotes)
					End If
					If blnIsEmailCopy = True Then
						Results = SendTastingNotesEmail(rptSalesOrderTastingNotes)
					End If
				Else
					Dim rptSalesOrderTastingNotes As New Reports.SalesOrder_TastingNotes.Custom.Report(.SalesOrderID, False)
					If blnIsPrintCopy = True Then
						lstReports.Add(rptSalesOrderTastingNotes)
					End If
					If blnIsEmailCopy = True Then
						Results = SendTastingNotesEmail(rptSalesOrderTastingNotes)
					End If
				End If

				If Not Results Is Nothing AndAlso Not Results.Success Then
					Return Results
				End If


			End If

			If lstReports.Count > 0 Then
				' All collected reports print in one call, and only after every email has
				' succeeded.
				PrintHelper.PrintReportList(lstReports, Nothing)
			End If

			' Shown only when this save dispatched stock, the order was not marked fully
			' dispatched when loaded, and the duty-paid-from-bond flag is set.
			If blnIsStockDispatch_PrintDispatchNote AndAlso Not .IsFullyDispatched AndAlso .IsDutyPaidDispatchFromBond Then
				MessageBoxHelper.ShowOK("A Purchase Order has been created for the duty payment on this Sales Order dispatch", False)
			End If

			Return New CustomMethodSuccess

		End With

	End Function

#End Region


	''' <summary>
	''' Also wired as an event handler, so it runs again as the user changes options; it sets the
	''' runtime permission, not Enabled. Confirmation is chosen when nothing would be done, or for
	''' ClientID 1 with an unpaid order and no payment method.
	''' </summary>
	Friend Function SetSaveButtonState(ByVal sender As Object, ByVal e As System.EventArgs) As ICustomMethodResult

		'This will change the state of the save button if there are no items selected
		With _cfg.Fields

			' Undoes the tick that the payment method handler gives ClientID 1 once the method is
			' cleared again.
			If .ClientID = 1 AndAlso .IsFullyPaid = False AndAlso .PaymentMethodComboBox.SelectedValue Is Nothing Then
				.IsMarkAllItemsAsDispatchedCheckBox.IsChecked = False
			End If

			If (.IsMarkAllItemsAsDispatchedCheckBox.IsChecked <> True AndAlso .IsPrintEmailInvoiceCheckBox.IsChecked <> True AndAlso .IsPrintDispatchNoteCheckBox.IsChecked <> True AndAlso _
				.IsPrintEmailTastingNotesCheckBox.IsChecked <> True AndAlso .IsGiftFormatCheckBox.IsChecked <> True AndAlso .IsAddToClientInvoiceSummaryCheckBox.IsChecked <> True AndAlso _
				(.IsFullyPaid = True OrElse .PaymentMethodComboBox.SelectedValue Is Nothing)) OrElse _
				(.IsFullyPaid = False AndAlso .ClientID = 1 AndAlso .PaymentMethodComboBox.SelectedValue Is Nothing) Then

				' The first half of the condition needs the tasting notes box unticked, so this
				' branch is reached with it ticked only through the ClientID 1 case. Example:
				' ClientID 1, unpaid, no method, tasting notes ticked gives Editor; unticked gives
				' Confirmation.
				If .IsPrintEmailTastingNotesCheckBox.IsChecked = True Then
					.MainSaveButton.ControlPermissions.RuntimePermissionType = Security.PermissionType.Editor
				Else
					.MainSaveButton.ControlPermissions.RuntimePermissionType = Security.PermissionType.Confirmation
				End If

			Else
				' Any ticked action, or an unpaid order with a payment method for a client other
				' than 1, makes the save button a plain Editor.
				.MainSaveButton.ControlPermissions.RuntimePermissionType = Security.PermissionType.Editor
			End If

			Return New CustomMethodSuccess

		End With

	End Function

#Region " Send Emails "

	''' <summary>
	''' SendTastingNotesEmail
	''' </summary>
	Private Function SendTastingNotesEmail(ByVal tastingNotesReport As IReport) As ICustomMethodResult

		' Checks run in order: remote server, one config row, a chosen contact, then that
		' contact's email address; each failure returns before an email is built.
		With _cfg.Fields

			'Validate we have an Email Remote Server
			If .RemoteServerID Is Nothing Then
				Return New CustomMethodValidation("An Email Remote Server is required to send an email")
			End If

			Dim config As CacheItem = RENNONOR.DataLayer.Config.Get(Nothing)
			If Not config.Success Then
				Return New CustomMethodError(config)
			ElseIf Not config.IsSingleRow Then
				Return New CustomMethodSingleRowDataError(config)
			End If

			'Check we have a Connection
			If .TastingNotesContactIDComboBox.SelectedValue Is Nothing Then
				Return New CustomMethodValidation("A Tasting Notes Contact has not been selected")
			ElseIf .TastingNotesContactEmailAddress Is Nothing Then
				Return New CustomMethodValidation(String.Format("Contact {0} does not have an email address", .TastingNotesContactName))
			End If

			Dim eml As New EmailHelper(.RemoteServerID, Nothing)

			'Compose the Email Subject and Body Text
			eml.Subject = String.Format("Your Tasting Notes for Order {0} with {1}", .SalesOrderNoText, config.Data.Rows(0).Field(Of String)(Silos.Config.Fields.COMPANYNAME))
			eml.Body = "Please see the attached Tasting Notes relating to your recent Order."

			'Add the Contact email address
			eml.AddRecipient(.TastingNotesContactEmailAddress, .TastingNotesContactName)

			'Attach a Tasting Notes report to this email, whether we are using the gift or industry version
			Dim Results = eml.AttachPDFReport(tastingNotesReport)

			'Check for errors
			If Results.IsCriticalError Then
				Return New CustomMethodError(Results)
			End If

			'Send the Email
			Results = eml.Send(True, Nothing, 2)

			'Check for errors
			If Results.IsCriticalError Then
				Return New CustomMethodError(Results)
			End If

			Return New CustomMethodSuccess

		End With

	End Function

	''' <summary>
	''' SendInvoiceEmail
	''' </summary>
	Private Function SendInvoiceEmail(ByVal invoiceReport As IReport) As ICustomMethodResult

		' Follows the tasting notes pattern, but sends to the client's invoice contact list
		' instead of one chosen contact, so it reads ClientID rather than the tasting notes
		' fields.
		With _cfg.Fields

			'Validate we have an Email Remote Server
			If .RemoteServerID Is Nothing Then
				Return New CustomMethodValidation("An Email Remote Server is required to send an email")
			End If

			Dim config As CacheItem = RENNONOR.DataLayer.Config.Get(Nothing)
			If Not config.Success Then
				Return New CustomMethodError(config)
			ElseIf Not config.IsSingleRow Then
				Return New CustomMethodSingleRowDataError(config)
			End If

			' An empty contact list returns a validation result, which stops Main_Save before
			' anything prints.
			Dim invoiceContacts = RENNONOR.DataLayer.Contact_SimpleList.Get(.ClientID, True, True)
			If Not invoiceContacts.Success Then
				Return New CustomMethodError(invoiceContacts)
			ElseIf invoiceContacts.IsEmpty Then
				Return New CustomMethodValidation("No Invoice Contacts where found for this Client")
			End If

			Dim eml As New EmailHelper(.RemoteServerID, Nothing)

			'Compose the Email Subject and Body Text
			eml.Subject = String.Format("Your Invoice for Order {0} with {1}", .SalesOrderNoText, config.Data.Rows(0).Field(Of String)(Silos.Config.Fields.COMPANYNAME))
			eml.Body = "Please see the attached Invoice relating to your recent Order."

			'Add the Contact email address
			Dim Results = eml.AddRecipientData(invoiceContacts, Contact_SimpleList.Fields.EMAILADDRESS, Contact_SimpleList.Fields.CONTACTSHORTNAME, Nothing, Nothing, Nothing)
			If Results.IsCriticalError Then
				Return New CustomMethodError(Results)
			End If

			'Attach the Invoice report to this email
			Results = eml.AttachPDFReport(invoiceReport)

			'Check for errors
			If Results.IsCriticalError Then
				Return New CustomMethodError(Results)
			End If

			'Send the Email
			Results = eml.Send(True, Nothing, 2)

			'Check for errors
			If Results.IsCriticalError Then
				Return New CustomMethodError(Results)
			End If

			Return New CustomMethodSuccess

		End With

	End Function

#End Region

End Class
End Namespace
