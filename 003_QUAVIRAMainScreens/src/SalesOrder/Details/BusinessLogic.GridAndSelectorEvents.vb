' Handles the sales order details screen's grid button clicks, grid row clicks and double-clicks,
' client selector buttons and field-change events. Double-clicking a line or credit line row calls
' the matching grid's button-click handler with its edit button name, gated by that button's
' permissions. Each selector button opens a picker dialog and writes the chosen ID and name while
' WFSV.IsSuppressEvents is on. It then calls the selector's TextChanged handler once, and only if
' the ID changed. The four client filter fields clear the chosen client and enable its selector
' only when all four have values, and SalesOrderID_TextChanged reloads both address combo boxes.
Imports System.ComponentModel
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.MessageQueue
Imports CloudStreet.WinForms.PropertyAndEvent
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.BusinessLogic.VejApplied
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Consts
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Entities
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Objects
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Controls
Imports QUAVIRA.Main.Objects
Imports QUAVIRA.Main.Screens.Base
Imports QUAVIRA.Main.Screens.Cache
Imports QUAVIRA.Main.Screens.ClientReceipt.Editor
Imports QUAVIRA.Main.Screens.SalesOrderAllocation.Allocate
Imports QUAVIRA.Main.Screens.SalesOrderLineCreditLinkedCreditNote
Imports QUAVIRA.Main.Screens.SupplierInvoiceCreditReconciliation
Imports QUAVIRA.Results

Namespace SalesOrder.Details
	Partial Public Class BusinessLogic

		''' <summary>
		''' Dispatches on buttonName, and names not listed are ignored. The receipt editor's
		''' post-navigation custom method runs only when the dialog is not cancelled, and any user
		''' message it returns is shown.
		''' </summary>
		Public Sub ClientReceiptReconciliationGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
			With _cfg.Fields
				Select Case buttonName
					Case "CLIENTRECEIPTRECONCILIATIONGRID_EDITCLIENTRECEIPTBUTTON"
						' val is only a null guard, and the dialog's spawn parameters read the
						' same column again.
						Dim val As Object = row.Value(Fields.ClientReceiptReconciliationGrid_Columns.ClientReceiptID)

						If Not val Is Nothing Then
							Dim ScreenResult As CloudStreet.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(ClientReceipt.Editor.Configuration), New ClientReceipt.Editor.SpawnParameters() With {.ClientReceiptID = row.Value(Fields.ClientReceiptReconciliationGrid_Columns.ClientReceiptID)})
							If ScreenResult.Result <> System.Windows.Forms.DialogResult.Cancel Then
								Try
									' Overwrites _cfg.CustomMethodResult with this call's result,
									' so only the latest custom method outcome is kept there.
									_cfg.CustomMethodResult = _cfg.CustomMethods.CLIENTRECEIPTRECONCILIATIONGRID_EDITCLIENTRECEIPTBUTTON_PostNav(sender, row, CType(ScreenResult.Fields, QUAVIRA.Main.Screens.ClientReceipt.Editor.Fields))
									If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
								Catch ex As Exception
									' Exceptions from the custom method are logged and swallowed,
									' so the screen stays open and no refresh follows.
									Call MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "ClientReceiptReconciliationGrid_ButtonClick")
								End Try
							End If
						End If
					' Reads the row's ClientReceiptID column and passes it as ClientReceiptID to
					' the client payment editor.
					Case "CLIENTRECEIPTRECONCILIATIONGRID_EDITCLIENTPAYMENTBUTTON"
						Dim val As Object = row.Value(Fields.ClientReceiptReconciliationGrid_Columns.ClientReceiptID)

						If Not val Is Nothing Then
							Dim ScreenResult As CloudStreet.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(ClientPayment.Editor.Configuration), New ClientPayment.Editor.SpawnParameters() With {.ClientReceiptID = row.Value(Fields.ClientReceiptReconciliationGrid_Columns.ClientReceiptID)})
							' Refreshes after any non-cancel result, and also after a cancel whose
							' result reports HasRowVersionValidation.
							If ScreenResult.Result <> System.Windows.Forms.DialogResult.Cancel OrElse ScreenResult.HasRowVersionValidation Then
								_cfg.Refresh()
							End If
						End If

				End Select
			End With
		End Sub

		Friend Sub SalesOrderLineGrid_RowClick(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)
			With _cfg.Fields
				' Acts only when the click is in the error button column and the row's error flag
				' is set, so clicks in other columns or on unflagged rows do nothing.
				If (column.Equals(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORFLAG)) Then
					' When the row has no error text, a generic message is shown instead.
					If row.Value(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
						CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(row.Value(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORTEXT), False)
					Else
						CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
					End If
				End If
			End With
		End Sub

		Friend Sub SalesOrderLineGrid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
			With _cfg.Fields
				' AndAlso binds tighter than OrElse, so ReadWrite alone is enough, while ReadOnly
				' also needs the button to be neither a data action nor modal. For example,
				' ReadOnly with IsDataAction True opens nothing.
				If Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite OrElse Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.IsDataAction AndAlso Not Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.IsModal Then SalesOrderLineGrid_ButtonClick(sender, "SALESORDERLINEGRID_EDITSALESORDERLINEBUTTON", row)
			End With
		End Sub

		Friend Sub SalesOrderCreditLineGrid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
			With _cfg.Fields
				' Same permission rule as line rows, applied to the credit line edit button.
				If Fields.SalesOrderCreditLineGrid_Columns.EditSalesOrderCreditLineButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadWrite OrElse Fields.SalesOrderCreditLineGrid_Columns.EditSalesOrderCreditLineButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.SalesOrderCreditLineGrid_Columns.EditSalesOrderCreditLineButton.IsDataAction AndAlso Not Fields.SalesOrderCreditLineGrid_Columns.EditSalesOrderCreditLineButton.ControlPermissions.IsModal Then SalesOrderCreditLineGrid_ButtonClick(sender, "SALESORDERCREDITLINEGRID_EDITSALESORDERCREDITLINEBUTTON", row)
			End With
		End Sub

		Public Sub SellingClientIDSelectorButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			With _cfg.Fields
				' Main_IsActive is True only while SalesOrderID is Nothing, so the active filter
				' applies to unsaved orders. The picker is also always limited to non-anonymous
				' clients.
				Dim ScreenResult As CloudStreet.WinForms.Layout.Screens.ScreenResult = MainForm.OpenDialog(GetType(Client.Selector.Configuration), New Client.Selector.SpawnParameters() With {.Main_IsActive = _cfg.Fields.SalesOrderID Is Nothing, .ClientID = Nothing, .Main_IsNotAnonymous = True})
				If ScreenResult.Result <> System.Windows.Forms.DialogResult.Cancel Then
					' Keeps the previous ID so the change test below can decide whether dependent
					' logic must run.
					Dim tmpOrigID As Integer? = .SellingClientID

					' Suppresses events while both the ID and its display text are written, so
					' change handlers don't fire on a half-updated pair. The single explicit call
					' below replaces them.
					WFSV.IsSuppressEvents = True
					.SellingClientID = CType(ScreenResult.Fields, QUAVIRA.Main.Screens.Client.Selector.Fields).ClientID
					.SellingClientIDSelector.Value = (CType(ScreenResult.Fields, QUAVIRA.Main.Screens.Client.Selector.Fields).ClientName)
					WFSV.IsSuppressEvents = False

					' tmpOrigID = .SellingClientID is Nothing when either side is Nothing, and If
					' treats that as not true, so the null checks cover that case. For example, 5
					' and 7 fires, 5 and 5 does not, Nothing and 7 fires, and Nothing and Nothing
					' does not.
					If (tmpOrigID = .SellingClientID) = False OrElse ((tmpOrigID Is Nothing AndAlso .SellingClientID IsNot Nothing) OrElse (tmpOrigID IsNot Nothing AndAlso .SellingClientID Is Nothing)) Then
						_cfg.BusinessLogic.SellingClientIDSelector_TextChanged(sender, e)
					End If
				End If
			End With
		End Sub

		Public Sub ClientIDSelectorButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			With _cfg.Fields
				' Passes the four client filter fields and the order ID to the picker, so its list
				' depends on their current values.
				Dim ScreenResult As CloudStreet.WinForms.Layout.Screens.ScreenResult = MainForm.OpenDialog(GetType(Client_WithAdd.Selector.Configuration), New Client_WithAdd.Selector.SpawnParameters() With {.Main_IsActive = _cfg.Fields.SalesOrderID Is Nothing, .Main_IsNotAnonymous = _cfg.Fields.IsNotAnonymous, .Main_IsNotWWAgency = _cfg.Fields.IsNotWWAgency, .Main_IsWWAgency = _cfg.Fields.IsWWAgency, .Main_ParentClientTypeID = _cfg.Fields.ParentClientTypeID, .ClientID = Nothing, .SalesOrderID = _cfg.Fields.SalesOrderID})
				If ScreenResult.Result <> System.Windows.Forms.DialogResult.Cancel Then
					Dim tmpOrigID As Integer? = .ClientID

					WFSV.IsSuppressEvents = True
					.ClientID = CType(ScreenResult.Fields, QUAVIRA.Main.Screens.Client_WithAdd.Selector.Fields).ClientID
					.ClientIDSelector.Value = (CType(ScreenResult.Fields, QUAVIRA.Main.Screens.Client_WithAdd.Selector.Fields).ClientName)
					WFSV.IsSuppressEvents = False

					' Same nullable change test as the selling client, so
					' ClientIDSelector_TextChanged runs only when the ID actually changed.
					If (tmpOrigID = .ClientID) = False OrElse ((tmpOrigID Is Nothing AndAlso .ClientID IsNot Nothing) OrElse (tmpOrigID IsNot Nothing AndAlso .ClientID Is Nothing)) Then
						_cfg.BusinessLogic.ClientIDSelector_TextChanged(sender, e)
					End If
				End If
			End With
		End Sub

		''' <summary>
		''' Once the screen is initialised, any change to this filter discards the chosen client.
		''' During initialisation the loaded client is kept.
		''' </summary>
		Public Sub IsNotAnonymous_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields
					If _cfg.IsInitialised Then
						.ClientID = Nothing
						.ClientIDSelector.Value = Nothing
					End If
					' Uses And, which does not short-circuit, so all four checks are evaluated.
					' The selector button becomes ReadWrite only when every filter has a value, so
					' if ParentClientTypeID is Nothing it stays ReadOnly.
					If .IsNotAnonymous IsNot Nothing And .IsNotWWAgency IsNot Nothing And .IsWWAgency IsNot Nothing And .ParentClientTypeID IsNot Nothing Then
						.ClientIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.ReadWrite
					Else
						.ClientIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
					End If
				End With
			Catch ex As ScreenDataException
				' A ScreenDataException supplies its own error type and messages. Any other
				' exception is recorded as error type 19 with the exception attached.
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				' Runs after either catch and raises the critical error only when the abort flag
				' is set.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "IsNotAnonymous_TextChanged")
			End Try
		End Sub

		''' <summary>
		''' Same clear-and-enable rule as IsNotAnonymous_TextChanged, triggered by the IsNotWWAgency
		''' filter.
		''' </summary>
		Public Sub IsNotWWAgency_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields
					If _cfg.IsInitialised Then
						.ClientID = Nothing
						.ClientIDSelector.Value = Nothing
					End If
					If .IsNotAnonymous IsNot Nothing And .IsNotWWAgency IsNot Nothing And .IsWWAgency IsNot Nothing And .ParentClientTypeID IsNot Nothing Then
						.ClientIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.ReadWrite
					Else
						.ClientIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
					End If
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "IsNotWWAgency_TextChanged")
			End Try
		End Sub

		''' <summary>
		''' Same clear-and-enable rule as IsNotAnonymous_TextChanged, triggered by the IsWWAgency
		''' filter.
		''' </summary>
		Public Sub IsWWAgency_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields
					If _cfg.IsInitialised Then
						.ClientID = Nothing
						.ClientIDSelector.Value = Nothing
					End If
					If .IsNotAnonymous IsNot Nothing And .IsNotWWAgency IsNot Nothing And .IsWWAgency IsNot Nothing And .ParentClientTypeID IsNot Nothing Then
						.ClientIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.ReadWrite
					Else
						.ClientIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
					End If
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "IsWWAgency_TextChanged")
			End Try
		End Sub

		''' <summary>
		''' Same clear-and-enable rule as IsNotAnonymous_TextChanged, triggered by the
		''' ParentClientTypeID filter.
		''' </summary>
		Public Sub ParentClientTypeID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields
					If _cfg.IsInitialised Then
						.ClientID = Nothing
						.ClientIDSelector.Value = Nothing
					End If
					If .IsNotAnonymous IsNot Nothing And .IsNotWWAgency IsNot Nothing And .IsWWAgency IsNot Nothing And .ParentClientTypeID IsNot Nothing Then
						.ClientIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.ReadWrite
					Else
						.ClientIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
					End If
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "ParentClientTypeID_TextChanged")
			End Try
		End Sub

		''' <summary>
		''' Both address selections are cleared on every change. Only when an order ID exists are
		''' that order's delivery and invoice address lists fetched into SCREENDATA and the combos
		''' made editable. Without an ID the combos become ReadOnly and their item lists are not
		''' reloaded.
		''' </summary>
		Public Sub SalesOrderID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields
					.DeliveryAddressIDComboBox.SelectedValue = Nothing
					If .SalesOrderID IsNot Nothing Then
						.DeliveryAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadWrite
						' The fetched result is kept in SCREENDATA as well as bound to the combo.
						' A failed fetch throws ScreenDataException, which aborts and closes the
						' screen before the invoice combo is touched.
						SCREENDATA.DeliveryAddressIDComboBox_CACHEITEM = RENNONOR.DataLayer.Address_SalesOrderDeliveryList.Get(.SalesOrderID)
						If Not SCREENDATA.DeliveryAddressIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DeliveryAddressIDComboBox_CACHEITEM, False, False)
						' Suppresses events while the combo is rebound, so filling its items
						' raises no selection-change handling.
						WFSV.IsSuppressEvents = True
						.DeliveryAddressIDComboBox.Initialize(SCREENDATA.DeliveryAddressIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Address_SalesOrderDeliveryList.Fields.ADDRESSID, QUAVIRA.Common.DAL.Silos.Address_SalesOrderDeliveryList.Fields.SHORTADDRESS)
						WFSV.IsSuppressEvents = False
					Else
						.DeliveryAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
					End If

					' The invoice address combo follows the same clear, fetch, check and bind
					' steps as the delivery combo.
					.InvoiceAddressIDComboBox.SelectedValue = Nothing
					If .SalesOrderID IsNot Nothing Then
						.InvoiceAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadWrite
						SCREENDATA.InvoiceAddressIDComboBox_CACHEITEM = RENNONOR.DataLayer.Address_SalesOrderInvoiceList.Get(.SalesOrderID)
						If Not SCREENDATA.InvoiceAddressIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.InvoiceAddressIDComboBox_CACHEITEM, False, False)
						WFSV.IsSuppressEvents = True
						.InvoiceAddressIDComboBox.Initialize(SCREENDATA.InvoiceAddressIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Address_SalesOrderInvoiceList.Fields.ADDRESSID, QUAVIRA.Common.DAL.Silos.Address_SalesOrderInvoiceList.Fields.SHORTADDRESS)
						WFSV.IsSuppressEvents = False
					Else
						.InvoiceAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
					End If
				End With
			Catch ex As ScreenDataException
				' Load failures carry their own error type and messages into the abort, while
				' unexpected exceptions use error type 19.
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "SalesOrderID_TextChanged")
			End Try
		End Sub

	End Class
End Namespace
