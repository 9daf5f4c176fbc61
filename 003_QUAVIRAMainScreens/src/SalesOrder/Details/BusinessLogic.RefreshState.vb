' Recomputes which controls and tabs on the sales order details screen are editable, read-only or
' hidden, from a state snapshot returned by GetState. RefreshState runs in four phases that depend
' on their order: take a fresh snapshot, reset every control's permission state, let the rules
' assign Read or Hidden, then apply the result to each control. The snapshot is kept in
' _currentState, a field shared with the rest of the partial BusinessLogic class. Any exception is
' handed to _cfg.SetAbortAndClose, and the Finally block reports a critical screen error whenever
' _cfg ends up flagged to abort.
Namespace SalesOrder.Details
Partial Public Class BusinessLogic


  ''' <summary>
  ''' Rebuilds the permission state of every managed control and tab from the current order state.
  ''' Call it after anything that could change the state flags, such as loading, saving, confirming
  ''' or cancelling. The rules only ever assign values and never clear them, so a rule that fired on
  ''' an earlier refresh stops applying only because ResetState runs first. For that reason, every
  ''' control that a rule targets must also appear in both the reset list and the apply list.
  ''' Otherwise its old state carries over, or its new state never reaches the screen.
  ''' </summary>
  Public Sub RefreshState()
    ' The whole refresh runs inside one Try, so a failure at any step skips the remaining resets,
    ' rules and applies. Control passes to the Catch blocks, which mark the screen to abort and
    ' close.
    Try
      ' C is the field set from _cfg, held in a short local name because nearly every statement
      ' below goes through it.
      Dim C As Fields = _cfg.Fields

      ' The snapshot is taken before anything is reset. If GetState throws, _currentState keeps
      ' its previous value and no control's permission state is touched before the Catch blocks
      ' run. Every later condition reads only from this one snapshot, so the rules all see the
      ' same state.
      _currentState = GetState()
      ' Resets all tab permissions first, so that the Hidden assignments further down start from a
      ' clean state on each refresh. MainTab is reset and applied here, but no rule in this method
      ' targets it, so it only ever carries whatever ResetState leaves.
      C.MainTab.ControlPermissions.ResetState()
      C.WooCommerceErrorTab.ControlPermissions.ResetState()
      C.SalesOrderLineTab.ControlPermissions.ResetState()
      C.SalesOrderCreditLineTab.ControlPermissions.ResetState()
      C.DeliveryDetailsTab.ControlPermissions.ResetState()
      C.SalesOrderLine_VCISTab.ControlPermissions.ResetState()
      C.ClientReceiptReconciliationTab.ControlPermissions.ResetState()
      C.SalesOrderLine_DispatchTab.ControlPermissions.ResetState()

      ' The report tabs follow the same reset pattern as the data tabs above them. Rules below
      ' hide them by order state, for example when the order is cancelled, duty-only or has no
      ' line items.
      C.SalesOrder_DispatchReportTab.ControlPermissions.ResetState()
      C.SalesOrder_PickListReportTab.ControlPermissions.ResetState()
      C.SalesOrder_VCISOrderReportTab.ControlPermissions.ResetState()
      C.SalesOrder_TastingNotesGiftReportTab.ControlPermissions.ResetState()
      C.SalesOrder_TastingNotesReportTab.ControlPermissions.ResetState()
      C.SalesOrderReportTab.ControlPermissions.ResetState()
      C.SalesOrder_BrokingReportTab.ControlPermissions.ResetState()
      ' HistoryTab is hidden by exactly one rule below, the Add rule. This reset is what makes the
      ' tab visible again once the order is no longer being added.
      C.HistoryTab.ControlPermissions.ResetState()

      ' A second reset runs only for the tab that is selected at this moment. Each line compares
      ' C.Tabs.SelectedTab with a tab's Name, so only a tab whose Name matches the selection is
      ' reset again here.
      If C.Tabs.SelectedTab = C.WooCommerceErrorTab.Name Then C.WooCommerceErrorTab.ControlPermissions.ResetState()
      If C.Tabs.SelectedTab = C.SalesOrderLineTab.Name Then C.SalesOrderLineTab.ControlPermissions.ResetState()
      ' The line tab's save button is reset only while its tab is selected, so its state is not
      ' refreshed when another tab is showing. It is not in the general reset or apply lists.
      If C.Tabs.SelectedTab = C.SalesOrderLineTab.Name Then C.SalesOrderLineSaveButton.ControlPermissions.ResetState()
      If C.Tabs.SelectedTab = C.SalesOrderCreditLineTab.Name Then C.SalesOrderCreditLineTab.ControlPermissions.ResetState()
      If C.Tabs.SelectedTab = C.DeliveryDetailsTab.Name Then C.DeliveryDetailsTab.ControlPermissions.ResetState()
      ' The delivery details save button gets the same treatment as the line tab's save button: it
      ' is reset only while its own tab is selected.
      If C.Tabs.SelectedTab = C.DeliveryDetailsTab.Name Then C.DeliveryDetailsSaveButton.ControlPermissions.ResetState()
      If C.Tabs.SelectedTab = C.SalesOrderLine_VCISTab.Name Then C.SalesOrderLine_VCISTab.ControlPermissions.ResetState()
      If C.Tabs.SelectedTab = C.ClientReceiptReconciliationTab.Name Then C.ClientReceiptReconciliationTab.ControlPermissions.ResetState()
      If C.Tabs.SelectedTab = C.SalesOrderLine_DispatchTab.Name Then C.SalesOrderLine_DispatchTab.ControlPermissions.ResetState()

      ' This is the selection-dependent reset for the report tabs. Only the one tab whose Name
      ' equals the current selection matches here.
      If C.Tabs.SelectedTab = C.SalesOrder_DispatchReportTab.Name Then C.SalesOrder_DispatchReportTab.ControlPermissions.ResetState()
      If C.Tabs.SelectedTab = C.SalesOrder_PickListReportTab.Name Then C.SalesOrder_PickListReportTab.ControlPermissions.ResetState()
      If C.Tabs.SelectedTab = C.SalesOrder_VCISOrderReportTab.Name Then C.SalesOrder_VCISOrderReportTab.ControlPermissions.ResetState()
      If C.Tabs.SelectedTab = C.SalesOrder_TastingNotesGiftReportTab.Name Then C.SalesOrder_TastingNotesGiftReportTab.ControlPermissions.ResetState()
      If C.Tabs.SelectedTab = C.SalesOrder_TastingNotesReportTab.Name Then C.SalesOrder_TastingNotesReportTab.ControlPermissions.ResetState()
      If C.Tabs.SelectedTab = C.SalesOrderReportTab.Name Then C.SalesOrderReportTab.ControlPermissions.ResetState()
      If C.Tabs.SelectedTab = C.SalesOrder_BrokingReportTab.Name Then C.SalesOrder_BrokingReportTab.ControlPermissions.ResetState()
      If C.Tabs.SelectedTab = C.HistoryTab.Name Then C.HistoryTab.ControlPermissions.ResetState()

      ' These are the input controls on the main and delivery areas. Each one is reset before the
      ' Read rules below may lock it.
      C.ClientPORefTextBox.ControlPermissions.ResetState()
      C.DefaultDiscPercentTextBox.ControlPermissions.ResetState()
      C.DeliveryExcVatTextBox.ControlPermissions.ResetState()
      C.DeliveryIncVATTextBox.ControlPermissions.ResetState()
      C.InvoiceDueDateDatePicker.ControlPermissions.ResetState()
      C.SellingClientIDSelector.ControlPermissions.ResetState()
      C.SellingClientIDSelector_Button.ControlPermissions.ResetState()
      C.WooCommerceNoTextBox.ControlPermissions.ResetState()
      C.WooCommerceNoTextBox_Label.ControlPermissions.ResetState()
      C.ClientIDSelector.ControlPermissions.ResetState()
      C.ClientIDSelector_Button.ControlPermissions.ResetState()
      C.DispatchLocationIDComboBox.ControlPermissions.ResetState()
      C.InvoiceAddressIDComboBox.ControlPermissions.ResetState()
      C.OrderContactIDComboBox.ControlPermissions.ResetState()
      C.DeliveryFirstNameTextBox.ControlPermissions.ResetState()
      C.DeliveryLastNameTextBox.ControlPermissions.ResetState()
      C.DeliveryMethodIDComboBox.ControlPermissions.ResetState()
      C.GiftMsgTextBox.ControlPermissions.ResetState()
      C.OverrideDeliveryCostTextBox.ControlPermissions.ResetState()
      C.PersonalMsgTextBox.ControlPermissions.ResetState()
      C.PickListMsgTextBox.ControlPermissions.ResetState()
      C.ScheduledDispatchDateDatePicker.ControlPermissions.ResetState()
      C.DeliveryAddressIDComboBox.ControlPermissions.ResetState()
      C.DeliveryContactIDComboBox.ControlPermissions.ResetState()
      ' These are the action buttons. Each one is reset before the Hidden rules below may remove
      ' it. Every button listed here has at least one rule and a matching ApplyPermissionType call
      ' further down.
      C.AddSalesOrderButton.ControlPermissions.ResetState()
      C.CancelSalesOrderButton.ControlPermissions.ResetState()
      C.ConfirmSalesOrderButton.ControlPermissions.ResetState()
      C.EditSalesOrder_ProcessButton.ControlPermissions.ResetState()
      C.AddBondedPickListButton.ControlPermissions.ResetState()
      C.Main_ViewClientInvoiceSummaryButton.ControlPermissions.ResetState()
      C.Main_EditSellingClientButton.ControlPermissions.ResetState()
      C.Main_EditClientButton.ControlPermissions.ResetState()
      C.Main_EditContactButton.ControlPermissions.ResetState()
      C.Main_EditAddressButton.ControlPermissions.ResetState()
      C.Main_EditClientReceipt_BalanceButton.ControlPermissions.ResetState()
      C.Main_EditBondedPickListButton.ControlPermissions.ResetState()
      C.Main_AddAddressButton.ControlPermissions.ResetState()
      ' These buttons live on the line, credit line, delivery details and receipt reconciliation
      ' tabs. Their own permission is handled separately from the permission of the tab that
      ' contains them.
      C.SalesOrderLine_AddSalesOrderLine_DutyPaidButton.ControlPermissions.ResetState()
      C.SalesOrderLine_AddSalesOrderLine_GiftVoucherButton.ControlPermissions.ResetState()
      C.SalesOrderCreditLine_AddSalesOrderCreditLineButton.ControlPermissions.ResetState()
      C.DeliveryDetails_AddContactButton.ControlPermissions.ResetState()
      C.DeliveryDetails_EditAddressButton.ControlPermissions.ResetState()
      C.DeliveryDetails_EditContactButton.ControlPermissions.ResetState()
      C.DeliveryDetails_AddAddressButton.ControlPermissions.ResetState()
      C.ClientReceiptReconciliation_AddClientReceiptButton.ControlPermissions.ResetState()
      C.ClientReceiptReconciliation_AddClientPaymentButton.ControlPermissions.ResetState()

      ' The field rules start here. Each statement sets StatePermissionType to Read when its flag
      ' is true. Every rule aimed at a given input control assigns the same value, so the order of
      ' the statements does not matter and the result is the logical OR of the flags. A rule that
      ' assigned a different value to the same control would make the last true statement win.
      If _currentState.HasWooCommerceID Then C.ClientIDSelector.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.HasWooCommerceID Then C.ClientIDSelector_Button.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      ' Worked example: take an order with HasWooCommerceID False, IsCancelled True and
      ' IsConfirmed False. The first two ClientIDSelector rules do nothing, this one sets Read,
      ' and the IsConfirmed rule does nothing. The selector ends as Read, and its button follows
      ' the same three flags.
      If _currentState.IsCancelled Then C.ClientIDSelector.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsCancelled Then C.ClientIDSelector_Button.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsConfirmed Then C.ClientIDSelector.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsConfirmed Then C.ClientIDSelector_Button.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      ' ClientPORefTextBox is locked only by IsCancelled, so it stays editable on a confirmed
      ' order. That differs from most main-area fields, which also lock on IsConfirmed.
      If _currentState.IsCancelled Then C.ClientPORefTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      ' DefaultDiscPercentTextBox locks on either a cancelled or a confirmed order. These two
      ' flags appear together on many controls below.
      If _currentState.IsCancelled Then C.DefaultDiscPercentTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsConfirmed Then C.DefaultDiscPercentTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      ' Both delivery charge boxes, excluding and including VAT, share three conditions:
      ' cancelled, confirmed, or StockTypeID_Broking. A broking order therefore shows its delivery
      ' charge as read-only even while it is still open.
      If _currentState.IsCancelled Then C.DeliveryExcVatTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsConfirmed Then C.DeliveryExcVatTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.StockTypeID_Broking Then C.DeliveryExcVatTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsCancelled Then C.DeliveryIncVATTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsConfirmed Then C.DeliveryIncVATTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.StockTypeID_Broking Then C.DeliveryIncVATTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      ' DispatchLocationIDComboBox has the most locking conditions of the input controls: five
      ' flags, namely cancelled, confirmed, IsDispatchTilburyDutyPaid, IsDutyPaidDispatchFromBond
      ' and StockTypeID_NotDutyPaid. If any one of them is true, the combo becomes Read.
      If _currentState.IsCancelled Then C.DispatchLocationIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsConfirmed Then C.DispatchLocationIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsDispatchTilburyDutyPaid Then C.DispatchLocationIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsDutyPaidDispatchFromBond Then C.DispatchLocationIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.StockTypeID_NotDutyPaid Then C.DispatchLocationIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      ' InvoiceAddressIDComboBox locks for an anonymous client or a cancelled order. IsConfirmed
      ' does not lock it.
      If _currentState.ClientID_Anonymous Then C.InvoiceAddressIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsCancelled Then C.InvoiceAddressIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      ' InvoiceDueDateDatePicker locks only on a cancelled order, so the due date stays editable
      ' after confirmation.
      If _currentState.IsCancelled Then C.InvoiceDueDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      ' OrderContactIDComboBox locks on any of four flags: ClientID_Anonymous, HasNoClientID,
      ' HasWooCommerceID or IsCancelled.
      If _currentState.ClientID_Anonymous Then C.OrderContactIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.HasNoClientID Then C.OrderContactIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.HasWooCommerceID Then C.OrderContactIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsCancelled Then C.OrderContactIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      ' The selling client selector and its button always receive identical rules. HasLineItem
      ' locks them, so the selling client can only be changed before any line exists.
      ' StockTypeID_NotBroking also locks them, which leaves them editable only on open broking
      ' orders that have no lines.
      If _currentState.HasLineItem Then C.SellingClientIDSelector.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.HasLineItem Then C.SellingClientIDSelector_Button.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsCancelled Then C.SellingClientIDSelector.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsCancelled Then C.SellingClientIDSelector_Button.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsConfirmed Then C.SellingClientIDSelector.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsConfirmed Then C.SellingClientIDSelector_Button.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.StockTypeID_NotBroking Then C.SellingClientIDSelector.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.StockTypeID_NotBroking Then C.SellingClientIDSelector_Button.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      ' These two statements assign Hidden rather than Read. When the order has no WooCommerce ID,
      ' the number box and its label disappear together instead of showing an empty read-only
      ' field.
      If _currentState.HasNoWooCommerceID Then C.WooCommerceNoTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.HasNoWooCommerceID Then C.WooCommerceNoTextBox_Label.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      ' DeliveryAddressIDComboBox locks when the client is anonymous, or the order is cancelled or
      ' confirmed.
      If _currentState.ClientID_Anonymous Then C.DeliveryAddressIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsCancelled Then C.DeliveryAddressIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsConfirmed Then C.DeliveryAddressIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      ' DeliveryContactIDComboBox has the same locks as the delivery address combo, plus
      ' HasWooCommerceID.
      If _currentState.ClientID_Anonymous Then C.DeliveryContactIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.HasWooCommerceID Then C.DeliveryContactIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsCancelled Then C.DeliveryContactIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsConfirmed Then C.DeliveryContactIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      ' The delivery first and last name boxes lock only on a cancelled order, so they stay
      ' editable after confirmation.
      If _currentState.IsCancelled Then C.DeliveryFirstNameTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsCancelled Then C.DeliveryLastNameTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      ' DeliveryMethodIDComboBox locks on a cancelled order or on IsDutyOnlyOrBrokingDutyPaid.
      ' Confirmation alone does not lock it.
      If _currentState.IsCancelled Then C.DeliveryMethodIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsDutyOnlyOrBrokingDutyPaid Then C.DeliveryMethodIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      ' The gift message locks once the order is cancelled or confirmed. The personal message
      ' further down follows the same pair of flags.
      If _currentState.IsCancelled Then C.GiftMsgTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsConfirmed Then C.GiftMsgTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      ' OverrideDeliveryCostTextBox shares its conditions with the delivery method combo: a
      ' cancelled order or IsDutyOnlyOrBrokingDutyPaid.
      If _currentState.IsCancelled Then C.OverrideDeliveryCostTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsDutyOnlyOrBrokingDutyPaid Then C.OverrideDeliveryCostTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsCancelled Then C.PersonalMsgTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsConfirmed Then C.PersonalMsgTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      ' PickListMsgTextBox locks only on a cancelled order, so it can still be edited on a
      ' confirmed or dispatched order.
      If _currentState.IsCancelled Then C.PickListMsgTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      ' ScheduledDispatchDateDatePicker locks once IsAllDispatched is true or the order is
      ' cancelled. Partial dispatch, or plain confirmation, leaves the date editable.
      If _currentState.IsAllDispatched Then C.ScheduledDispatchDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      If _currentState.IsCancelled Then C.ScheduledDispatchDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Read
      ' The tab rules start here. Each block sets a tab to Hidden when its flag is true, then
      ' checks whether that tab is the one currently selected. If it is, the block calls
      ' SelectDefaultTab so the selection moves off it. Because the check runs right after each
      ' hide, the selection is moved before the next block compares against it.
      If _currentState.Add Then
        C.WooCommerceErrorTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        ' This repeats for every hidden tab. A selection that SelectDefaultTab lands on can itself
        ' be hidden by a later block, and that block then calls SelectDefaultTab again.
        If C.Tabs.SelectedTab = C.WooCommerceErrorTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.Add Then
        ' While an order is being added, every tab except MainTab is hidden, one block per tab.
        ' The user is therefore left on the main tab until the order exists.
        C.SalesOrderLineTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrderLineTab.Name Then C.Tabs.SelectDefaultTab(False)
        ' This save-button rule runs only if SalesOrderLineTab is still selected after the
        ' SelectDefaultTab call just above.
        If C.Tabs.SelectedTab = C.SalesOrderLineTab.Name Then C.SalesOrderLineSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      End If
      If _currentState.Add Then
        C.SalesOrderCreditLineTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrderCreditLineTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.Add Then
        C.DeliveryDetailsTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.DeliveryDetailsTab.Name Then C.Tabs.SelectDefaultTab(False)
        ' The delivery details save button follows the same pattern. It becomes Hidden only if
        ' DeliveryDetailsTab is still selected after the default-tab call.
        If C.Tabs.SelectedTab = C.DeliveryDetailsTab.Name Then C.DeliveryDetailsSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      End If
      If _currentState.Add Then
        C.SalesOrderLine_VCISTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrderLine_VCISTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.Add Then
        C.ClientReceiptReconciliationTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.ClientReceiptReconciliationTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.Add Then
        C.SalesOrderLine_DispatchTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrderLine_DispatchTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.Add Then
        C.SalesOrder_DispatchReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_DispatchReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.Add Then
        C.SalesOrder_PickListReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_PickListReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.Add Then
        C.SalesOrder_VCISOrderReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_VCISOrderReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.Add Then
        C.SalesOrder_TastingNotesGiftReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_TastingNotesGiftReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.Add Then
        C.SalesOrder_TastingNotesReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_TastingNotesReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.Add Then
        C.SalesOrderReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrderReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.Add Then
        C.SalesOrder_BrokingReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_BrokingReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.Add Then
        C.HistoryTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.HistoryTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      ' An order that has a gift voucher hides both tasting notes report tabs, the gift one and
      ' the plain one.
      If _currentState.HasGiftVoucher Then
        C.SalesOrder_TastingNotesGiftReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_TastingNotesGiftReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.HasGiftVoucher Then
        C.SalesOrder_TastingNotesReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_TastingNotesReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      ' The dispatch report tab is hidden when HasNoDispatchNote is true.
      If _currentState.HasNoDispatchNote Then
        C.SalesOrder_DispatchReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_DispatchReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      ' With no line items, six tabs are hidden, one block each: the VCIS line tab, the dispatch
      ' line tab, and the pick list, VCIS order, both tasting notes and broking reports. The line
      ' tab itself stays visible so the first line can be added.
      If _currentState.HasNoLineItem Then
        C.SalesOrderLine_VCISTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrderLine_VCISTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.HasNoLineItem Then
        C.SalesOrderLine_DispatchTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrderLine_DispatchTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.HasNoLineItem Then
        C.SalesOrder_PickListReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_PickListReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.HasNoLineItem Then
        C.SalesOrder_VCISOrderReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_VCISOrderReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.HasNoLineItem Then
        C.SalesOrder_TastingNotesGiftReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_TastingNotesGiftReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.HasNoLineItem Then
        C.SalesOrder_TastingNotesReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_TastingNotesReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.HasNoLineItem Then
        C.SalesOrder_BrokingReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_BrokingReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      ' The main sales order report is hidden only when the order has neither a line item nor a
      ' delivery price. One of the two is enough to keep it visible.
      If _currentState.HasNoLineItemAndNoDeliveryPrice Then
        C.SalesOrderReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrderReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      ' WooCommerceErrorTab is hidden by any of four flags: Add, HasNoWooCommerceErrorMessage,
      ' IsConfirmed and IsDutyOnly. It therefore shows only on an existing, unconfirmed,
      ' non-duty-only order that carries an error message.
      If _currentState.HasNoWooCommerceErrorMessage Then
        C.WooCommerceErrorTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.WooCommerceErrorTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      ' The credit line tab is hidden by five flags: Add, HasWooCommerceID, IsDutyOnly,
      ' IsDutyPaidDispatchFromBond and StockTypeID_Broking.
      If _currentState.HasWooCommerceID Then
        C.SalesOrderCreditLineTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrderCreditLineTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      ' A cancelled order hides the VCIS line tab and all seven report tabs, one block each. The
      ' data tabs and history remain.
      If _currentState.IsCancelled Then
        C.SalesOrderLine_VCISTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrderLine_VCISTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.IsCancelled Then
        C.SalesOrder_DispatchReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_DispatchReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.IsCancelled Then
        C.SalesOrder_PickListReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_PickListReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.IsCancelled Then
        C.SalesOrder_VCISOrderReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_VCISOrderReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.IsCancelled Then
        C.SalesOrder_TastingNotesGiftReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_TastingNotesGiftReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.IsCancelled Then
        C.SalesOrder_TastingNotesReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_TastingNotesReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.IsCancelled Then
        C.SalesOrderReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrderReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.IsCancelled Then
        C.SalesOrder_BrokingReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_BrokingReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      ' Confirmation hides only the WooCommerce error tab. Other confirmed-order restrictions are
      ' applied through Read and Hidden on individual controls.
      If _currentState.IsConfirmed Then
        C.WooCommerceErrorTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.WooCommerceErrorTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      ' The pick list report tab is hidden for IsDispatchTilburyDutyPaid and, further down, for
      ' IsDutyPaidDispatchFromBond. Both join the Add, no-line, cancelled and duty-only conditions
      ' already applied to that tab above.
      If _currentState.IsDispatchTilburyDutyPaid Then
        C.SalesOrder_PickListReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_PickListReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      ' A duty-only order hides nine tabs in the blocks that follow: the WooCommerce error, credit
      ' line, VCIS line and dispatch line tabs, plus every report except the main sales order
      ' report.
      If _currentState.IsDutyOnly Then
        C.WooCommerceErrorTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.WooCommerceErrorTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.IsDutyOnly Then
        C.SalesOrderCreditLineTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrderCreditLineTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.IsDutyOnly Then
        C.SalesOrderLine_VCISTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrderLine_VCISTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.IsDutyOnly Then
        C.SalesOrderLine_DispatchTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrderLine_DispatchTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.IsDutyOnly Then
        C.SalesOrder_DispatchReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_DispatchReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.IsDutyOnly Then
        C.SalesOrder_PickListReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_PickListReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.IsDutyOnly Then
        C.SalesOrder_VCISOrderReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_VCISOrderReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.IsDutyOnly Then
        C.SalesOrder_TastingNotesGiftReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_TastingNotesGiftReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.IsDutyOnly Then
        C.SalesOrder_TastingNotesReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_TastingNotesReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.IsDutyOnly Then
        C.SalesOrder_BrokingReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_BrokingReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      ' IsDutyPaidDispatchFromBond hides the credit line tab and the pick list report tab.
      If _currentState.IsDutyPaidDispatchFromBond Then
        C.SalesOrderCreditLineTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrderCreditLineTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.IsDutyPaidDispatchFromBond Then
        C.SalesOrder_PickListReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_PickListReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      ' The VCIS tabs require Tilbury dispatch: IsNotTilburyDispatch hides both the VCIS line tab
      ' and the VCIS order report.
      If _currentState.IsNotTilburyDispatch Then
        C.SalesOrderLine_VCISTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrderLine_VCISTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.IsNotTilburyDispatch Then
        C.SalesOrder_VCISOrderReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_VCISOrderReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      ' A broking stock type hides the credit line tab. The opposite flag, StockTypeID_NotBroking,
      ' hides the broking report in the next block.
      If _currentState.StockTypeID_Broking Then
        C.SalesOrderCreditLineTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrderCreditLineTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.StockTypeID_NotBroking Then
        C.SalesOrder_BrokingReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_BrokingReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      ' Worked example for the VCIS line tab. It ends up Hidden if any of six flags is true: Add,
      ' HasNoLineItem, IsCancelled, IsDutyOnly, IsNotTilburyDispatch or StockTypeID_NotDutyPaid.
      ' An existing, open, duty-paid, Tilbury-dispatched order with at least one line, where none
      ' of those flags is set, keeps it visible.
      If _currentState.StockTypeID_NotDutyPaid Then
        C.SalesOrderLine_VCISTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrderLine_VCISTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      If _currentState.StockTypeID_NotDutyPaid Then
        C.SalesOrder_VCISOrderReportTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        If C.Tabs.SelectedTab = C.SalesOrder_VCISOrderReportTab.Name Then C.Tabs.SelectDefaultTab(False)
      End If
      ' The button rules start here. Every statement in this part assigns Hidden, so, as with the
      ' input rules, the outcome for each button is the OR of its flags. While adding, most
      ' buttons disappear.
      If _currentState.Add Then C.AddSalesOrderButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.Add Then C.CancelSalesOrderButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsCancelled Then C.CancelSalesOrderButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsConfirmed Then C.CancelSalesOrderButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.Add Then C.ConfirmSalesOrderButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      ' The confirm button has seven hiding flags: Add, AnonymousUnPaid,
      ' HasNoLineItemAndNoDeliveryPrice, HasStockReturnCreditLineItem, IsCancelled, IsDispatched
      ' and IsDutyOnlyAndConfirmed. IsConfirmed by itself is not among them, so a confirmed order
      ' that is not duty-only keeps the button unless another flag applies.
      If _currentState.AnonymousUnPaid Then C.ConfirmSalesOrderButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.HasNoLineItemAndNoDeliveryPrice Then C.ConfirmSalesOrderButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.HasStockReturnCreditLineItem Then C.ConfirmSalesOrderButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsCancelled Then C.ConfirmSalesOrderButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsDispatched Then C.ConfirmSalesOrderButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsDutyOnlyAndConfirmed Then C.ConfirmSalesOrderButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      ' EditSalesOrder_ProcessButton is hidden while adding, with neither lines nor a delivery
      ' price, on a cancelled order, or when IsIncomplete is true.
      If _currentState.Add Then C.EditSalesOrder_ProcessButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.HasNoLineItemAndNoDeliveryPrice Then C.EditSalesOrder_ProcessButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsCancelled Then C.EditSalesOrder_ProcessButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsIncomplete Then C.EditSalesOrder_ProcessButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      ' AddBondedPickListButton is hidden while adding or when IsNotConfirmedDutyOnly is true.
      If _currentState.Add Then C.AddBondedPickListButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsNotConfirmedDutyOnly Then C.AddBondedPickListButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      ' The invoice summary button is hidden while adding or when there is no
      ' ClientInvoiceSummaryID to open.
      If _currentState.Add Then C.Main_ViewClientInvoiceSummaryButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.HasNoClientInvoiceSummaryID Then C.Main_ViewClientInvoiceSummaryButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      ' Main_EditSellingClientButton has six hiding flags. It appears only on an existing, open,
      ' broking order that has no lines and a selling client that is not anonymous. This matches
      ' the conditions that keep the selling client selector editable.
      If _currentState.Add Then C.Main_EditSellingClientButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.HasLineItem Then C.Main_EditSellingClientButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsCancelled Then C.Main_EditSellingClientButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsConfirmed Then C.Main_EditSellingClientButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.SellingClientID_Anonymous Then C.Main_EditSellingClientButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.StockTypeID_NotBroking Then C.Main_EditSellingClientButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      ' Main_EditClientButton is hidden while adding, for an anonymous client, when no client is
      ' set, or when the order is cancelled or confirmed.
      If _currentState.Add Then C.Main_EditClientButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.ClientID_Anonymous Then C.Main_EditClientButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.HasNoClientID Then C.Main_EditClientButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsCancelled Then C.Main_EditClientButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsConfirmed Then C.Main_EditClientButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      ' The edit contact and edit address buttons have no Add rule. They depend on an anonymous
      ' client, a missing ID and the cancelled state.
      If _currentState.ClientID_Anonymous Then C.Main_EditContactButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.HasNoOrderContactID Then C.Main_EditContactButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsCancelled Then C.Main_EditContactButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.ClientID_Anonymous Then C.Main_EditAddressButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.HasNoInvoiceAddressID Then C.Main_EditAddressButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsCancelled Then C.Main_EditAddressButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      ' The receipt balance button is hidden while adding, for an anonymous client, on a cancelled
      ' order, or when ZeroClientBalance is true.
      If _currentState.Add Then C.Main_EditClientReceipt_BalanceButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.ClientID_Anonymous Then C.Main_EditClientReceipt_BalanceButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsCancelled Then C.Main_EditClientReceipt_BalanceButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.ZeroClientBalance Then C.Main_EditClientReceipt_BalanceButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      ' Main_EditBondedPickListButton has a single hiding flag, HasNoRelatedBondedPickList. It can
      ' therefore show even while adding or on a cancelled order if that flag is false.
      If _currentState.HasNoRelatedBondedPickList Then C.Main_EditBondedPickListButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      ' Main_AddAddressButton is hidden for an anonymous client or a cancelled order. Confirmation
      ' alone leaves it visible.
      If _currentState.ClientID_Anonymous Then C.Main_AddAddressButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsCancelled Then C.Main_AddAddressButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      ' The two add-line buttons split on the order's contents. A gift voucher line hides the
      ' duty-paid add button, and a non-gift-voucher line, through HasNonGiftVoucher, hides the
      ' gift voucher add button. Once one kind of line exists, only more of the same kind can be
      ' added.
      If _currentState.HasGiftVoucher Then C.SalesOrderLine_AddSalesOrderLine_DutyPaidButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsCancelled Then C.SalesOrderLine_AddSalesOrderLine_DutyPaidButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsConfirmed Then C.SalesOrderLine_AddSalesOrderLine_DutyPaidButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      ' The gift voucher add button has seven hiding flags. Beyond the line-kind split, it needs
      ' an open order, no Tilbury duty-paid or bond duty-paid dispatch, a retail parent client
      ' type and a duty-paid stock type.
      If _currentState.HasNonGiftVoucher Then C.SalesOrderLine_AddSalesOrderLine_GiftVoucherButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsCancelled Then C.SalesOrderLine_AddSalesOrderLine_GiftVoucherButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsConfirmed Then C.SalesOrderLine_AddSalesOrderLine_GiftVoucherButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsDispatchTilburyDutyPaid Then C.SalesOrderLine_AddSalesOrderLine_GiftVoucherButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsDutyPaidDispatchFromBond Then C.SalesOrderLine_AddSalesOrderLine_GiftVoucherButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.ParentClientTypeID_NotRetail Then C.SalesOrderLine_AddSalesOrderLine_GiftVoucherButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.StockTypeID_NotDutyPaid Then C.SalesOrderLine_AddSalesOrderLine_GiftVoucherButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      ' The credit line add button is hidden once the order is cancelled or confirmed.
      If _currentState.IsCancelled Then C.SalesOrderCreditLine_AddSalesOrderCreditLineButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsConfirmed Then C.SalesOrderCreditLine_AddSalesOrderCreditLineButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      ' DeliveryDetails_AddContactButton has six hiding flags: anonymous client, no client, a
      ' WooCommerce ID, cancelled, confirmed and IsDispatched.
      If _currentState.ClientID_Anonymous Then C.DeliveryDetails_AddContactButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.HasNoClientID Then C.DeliveryDetails_AddContactButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.HasWooCommerceID Then C.DeliveryDetails_AddContactButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsCancelled Then C.DeliveryDetails_AddContactButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsConfirmed Then C.DeliveryDetails_AddContactButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsDispatched Then C.DeliveryDetails_AddContactButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      ' The delivery edit-address button needs a delivery address ID and an open, unconfirmed
      ' order, and the client must not be anonymous.
      If _currentState.ClientID_Anonymous Then C.DeliveryDetails_EditAddressButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.HasNoDeliveryAddressID Then C.DeliveryDetails_EditAddressButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsCancelled Then C.DeliveryDetails_EditAddressButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsConfirmed Then C.DeliveryDetails_EditAddressButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      ' The delivery edit-contact button needs a delivery contact ID, a client that is not
      ' anonymous, and an order that is not cancelled. Confirmation does not hide it.
      If _currentState.ClientID_Anonymous Then C.DeliveryDetails_EditContactButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.HasNoDeliveryContactID Then C.DeliveryDetails_EditContactButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsCancelled Then C.DeliveryDetails_EditContactButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      ' The delivery add-address button is hidden for an anonymous client, no client, or a
      ' cancelled or confirmed order.
      If _currentState.ClientID_Anonymous Then C.DeliveryDetails_AddAddressButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.HasNoClientID Then C.DeliveryDetails_AddAddressButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsCancelled Then C.DeliveryDetails_AddAddressButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsConfirmed Then C.DeliveryDetails_AddAddressButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      ' Both receipt reconciliation add buttons share the same pair of rules. They are hidden when
      ' the order has neither lines nor a delivery price, or when it is cancelled.
      If _currentState.HasNoLineItemAndNoDeliveryPrice Then C.ClientReceiptReconciliation_AddClientReceiptButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsCancelled Then C.ClientReceiptReconciliation_AddClientReceiptButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.HasNoLineItemAndNoDeliveryPrice Then C.ClientReceiptReconciliation_AddClientPaymentButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      If _currentState.IsCancelled Then C.ClientReceiptReconciliation_AddClientPaymentButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      ' The apply phase starts only after every rule has run, so each control's final
      ' StatePermissionType is pushed to the screen once. Applying before the rules finished would
      ' show an intermediate state.
      C.ClientPORefTextBox.ControlPermissions.ApplyPermissionType()
      C.DefaultDiscPercentTextBox.ControlPermissions.ApplyPermissionType()
      C.DeliveryExcVatTextBox.ControlPermissions.ApplyPermissionType()
      C.DeliveryIncVATTextBox.ControlPermissions.ApplyPermissionType()
      C.InvoiceDueDateDatePicker.ControlPermissions.ApplyPermissionType()
      C.SellingClientIDSelector.ControlPermissions.ApplyPermissionType()
      C.SellingClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
      C.WooCommerceNoTextBox.ControlPermissions.ApplyPermissionType()
      C.WooCommerceNoTextBox_Label.ControlPermissions.ApplyPermissionType()
      C.ClientIDSelector.ControlPermissions.ApplyPermissionType()
      C.ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
      C.DispatchLocationIDComboBox.ControlPermissions.ApplyPermissionType()
      C.InvoiceAddressIDComboBox.ControlPermissions.ApplyPermissionType()
      C.OrderContactIDComboBox.ControlPermissions.ApplyPermissionType()
      C.DeliveryFirstNameTextBox.ControlPermissions.ApplyPermissionType()
      C.DeliveryLastNameTextBox.ControlPermissions.ApplyPermissionType()
      C.DeliveryMethodIDComboBox.ControlPermissions.ApplyPermissionType()
      C.GiftMsgTextBox.ControlPermissions.ApplyPermissionType()
      C.OverrideDeliveryCostTextBox.ControlPermissions.ApplyPermissionType()
      C.PersonalMsgTextBox.ControlPermissions.ApplyPermissionType()
      C.PickListMsgTextBox.ControlPermissions.ApplyPermissionType()
      C.ScheduledDispatchDateDatePicker.ControlPermissions.ApplyPermissionType()
      C.DeliveryAddressIDComboBox.ControlPermissions.ApplyPermissionType()
      C.DeliveryContactIDComboBox.ControlPermissions.ApplyPermissionType()
      C.AddSalesOrderButton.ControlPermissions.ApplyPermissionType()
      C.CancelSalesOrderButton.ControlPermissions.ApplyPermissionType()
      C.ConfirmSalesOrderButton.ControlPermissions.ApplyPermissionType()
      C.EditSalesOrder_ProcessButton.ControlPermissions.ApplyPermissionType()
      C.AddBondedPickListButton.ControlPermissions.ApplyPermissionType()
      C.Main_ViewClientInvoiceSummaryButton.ControlPermissions.ApplyPermissionType()
      C.Main_EditSellingClientButton.ControlPermissions.ApplyPermissionType()
      C.Main_EditClientButton.ControlPermissions.ApplyPermissionType()
      C.Main_EditContactButton.ControlPermissions.ApplyPermissionType()
      C.Main_EditAddressButton.ControlPermissions.ApplyPermissionType()
      C.Main_EditClientReceipt_BalanceButton.ControlPermissions.ApplyPermissionType()
      C.Main_EditBondedPickListButton.ControlPermissions.ApplyPermissionType()
      C.Main_AddAddressButton.ControlPermissions.ApplyPermissionType()
      C.SalesOrderLine_AddSalesOrderLine_DutyPaidButton.ControlPermissions.ApplyPermissionType()
      C.SalesOrderLine_AddSalesOrderLine_GiftVoucherButton.ControlPermissions.ApplyPermissionType()
      C.SalesOrderCreditLine_AddSalesOrderCreditLineButton.ControlPermissions.ApplyPermissionType()
      C.DeliveryDetails_AddContactButton.ControlPermissions.ApplyPermissionType()
      C.DeliveryDetails_EditAddressButton.ControlPermissions.ApplyPermissionType()
      C.DeliveryDetails_EditContactButton.ControlPermissions.ApplyPermissionType()
      C.DeliveryDetails_AddAddressButton.ControlPermissions.ApplyPermissionType()
      C.ClientReceiptReconciliation_AddClientReceiptButton.ControlPermissions.ApplyPermissionType()
      C.ClientReceiptReconciliation_AddClientPaymentButton.ControlPermissions.ApplyPermissionType()

      ' Tabs are applied after their controls. Any SelectDefaultTab calls made above have already
      ' settled the selection by the time the tabs' own permissions take effect.
      C.MainTab.ControlPermissions.ApplyPermissionType()
      C.WooCommerceErrorTab.ControlPermissions.ApplyPermissionType()
      C.SalesOrderLineTab.ControlPermissions.ApplyPermissionType()
      C.SalesOrderCreditLineTab.ControlPermissions.ApplyPermissionType()
      C.DeliveryDetailsTab.ControlPermissions.ApplyPermissionType()
      C.SalesOrderLine_VCISTab.ControlPermissions.ApplyPermissionType()
      C.ClientReceiptReconciliationTab.ControlPermissions.ApplyPermissionType()
      C.SalesOrderLine_DispatchTab.ControlPermissions.ApplyPermissionType()

      C.SalesOrder_DispatchReportTab.ControlPermissions.ApplyPermissionType()
      C.SalesOrder_PickListReportTab.ControlPermissions.ApplyPermissionType()
      C.SalesOrder_VCISOrderReportTab.ControlPermissions.ApplyPermissionType()
      C.SalesOrder_TastingNotesGiftReportTab.ControlPermissions.ApplyPermissionType()
      C.SalesOrder_TastingNotesReportTab.ControlPermissions.ApplyPermissionType()
      C.SalesOrderReportTab.ControlPermissions.ApplyPermissionType()
      C.SalesOrder_BrokingReportTab.ControlPermissions.ApplyPermissionType()
      C.HistoryTab.ControlPermissions.ApplyPermissionType()

      ' These calls apply permissions again to whichever tab is selected now. C.Tabs.SelectedTab
      ' is read afresh, so if SelectDefaultTab moved the selection, this targets the new tab
      ' rather than the one that was selected when the refresh started.
      If C.Tabs.SelectedTab = C.WooCommerceErrorTab.Name Then C.WooCommerceErrorTab.ControlPermissions.ApplyPermissionType()
      If C.Tabs.SelectedTab = C.SalesOrderLineTab.Name Then C.SalesOrderLineTab.ControlPermissions.ApplyPermissionType()
      ' Save buttons are applied only here, alongside their own tab. When another tab is selected,
      ' a save button keeps whatever was last applied to it.
      If C.Tabs.SelectedTab = C.SalesOrderLineTab.Name Then C.SalesOrderLineSaveButton.ControlPermissions.ApplyPermissionType()
      If C.Tabs.SelectedTab = C.SalesOrderCreditLineTab.Name Then C.SalesOrderCreditLineTab.ControlPermissions.ApplyPermissionType()
      If C.Tabs.SelectedTab = C.DeliveryDetailsTab.Name Then C.DeliveryDetailsTab.ControlPermissions.ApplyPermissionType()
      If C.Tabs.SelectedTab = C.DeliveryDetailsTab.Name Then C.DeliveryDetailsSaveButton.ControlPermissions.ApplyPermissionType()
      If C.Tabs.SelectedTab = C.SalesOrderLine_VCISTab.Name Then C.SalesOrderLine_VCISTab.ControlPermissions.ApplyPermissionType()
      If C.Tabs.SelectedTab = C.ClientReceiptReconciliationTab.Name Then C.ClientReceiptReconciliationTab.ControlPermissions.ApplyPermissionType()
      If C.Tabs.SelectedTab = C.SalesOrderLine_DispatchTab.Name Then C.SalesOrderLine_DispatchTab.ControlPermissions.ApplyPermissionType()

      If C.Tabs.SelectedTab = C.SalesOrder_DispatchReportTab.Name Then C.SalesOrder_DispatchReportTab.ControlPermissions.ApplyPermissionType()
      If C.Tabs.SelectedTab = C.SalesOrder_PickListReportTab.Name Then C.SalesOrder_PickListReportTab.ControlPermissions.ApplyPermissionType()
      If C.Tabs.SelectedTab = C.SalesOrder_VCISOrderReportTab.Name Then C.SalesOrder_VCISOrderReportTab.ControlPermissions.ApplyPermissionType()
      If C.Tabs.SelectedTab = C.SalesOrder_TastingNotesGiftReportTab.Name Then C.SalesOrder_TastingNotesGiftReportTab.ControlPermissions.ApplyPermissionType()
      If C.Tabs.SelectedTab = C.SalesOrder_TastingNotesReportTab.Name Then C.SalesOrder_TastingNotesReportTab.ControlPermissions.ApplyPermissionType()
      If C.Tabs.SelectedTab = C.SalesOrderReportTab.Name Then C.SalesOrderReportTab.ControlPermissions.ApplyPermissionType()
      If C.Tabs.SelectedTab = C.SalesOrder_BrokingReportTab.Name Then C.SalesOrder_BrokingReportTab.ControlPermissions.ApplyPermissionType()
      If C.Tabs.SelectedTab = C.HistoryTab.Name Then C.HistoryTab.ControlPermissions.ApplyPermissionType()

    Catch ex As QUAVIRA.Common.Structures.ScreenDataException
      ' A ScreenDataException carries its own error type, message, parameter text and user-facing
      ' message, and all of them are passed to SetAbortAndClose. After this, IsAbortAndClose on
      ' _cfg is expected to be set for the Finally block.
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      ' Any other exception is passed whole, with a fixed numeric error type and no message texts,
      ' so the reporting step receives the original exception object.
      _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      ' Finally runs on success as well as failure, so this test also reacts to an abort flag on
      ' _cfg that was set before this method was called.
      If _cfg.IsAbortAndClose Then
        ' The critical-error report is given _cfg, a fixed source-file path string and the method
        ' name RefreshState, which identify where the failure arose.
        MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "RefreshState")
      End If
    End Try
  End Sub


End Class
End Namespace
