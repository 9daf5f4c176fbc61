' Screen-specific hooks for the sales order details screen: they relabel captions after
' initialisation, decide whether the order-line grid accepts new rows, and ask for confirmation
' before certain saves and navigations. They also fill line prices from a product lookup, keep the
' three delivery VAT fields in step, and map function keys to screen actions. Every method reads
' and writes the field set of the Configuration passed to the constructor, and several go back
' through its BusinessLogic to trigger saves or button clicks. Data-layer calls return a CacheItem
' that is checked for success and then for exactly one row before row 0 is read; either failure
' becomes an error result. A cancel result stops the pending save or navigation, and a success
' result lets it continue.
Option Explicit On

Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Structures

Namespace SalesOrder.Details
  Public Class CustomMethods
    Inherits CloudStreet.WinForms.Base.CustomMethods

    ''' <summary>
    ''' Shared state for every method, set once by the constructor; all members dereference it, so
    ''' it must not be Nothing.
    ''' </summary>
    Private _cfg As Configuration

    Friend Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Runs once fields are loaded, so the captions can depend on the order's stock and client
    ''' types.
    ''' </summary>
    Friend Function PostInitialise() As ICustomMethodResult
      With _cfg.Fields
        ' Broking stock relabels the report tab as a commission invoice; every other stock type
        ' gets the plain invoice caption.
        If .StockTypeID = CInt(Global.QUAVIRA.Common.DAL.Constants.StockType.Broking) Then
          .SalesOrderReportTab.Caption = "Commission Invoice"
        Else
          .SalesOrderReportTab.Caption = "Invoice"
        End If

        ' Private clients see the discount total labelled as including VAT; any other client type
        ' sees it labelled as excluding VAT.
        If .ClientTypeID = CInt(Global.QUAVIRA.Common.DAL.Constants.ClientType.Private) Then
          .TotalDiscAmtTextBox_Label.Caption = "Discount Inc VAT"
        Else
          .TotalDiscAmtTextBox_Label.Caption = "Discount Exc VAT"
        End If
      End With

      Return New CustomMethodSuccess()
    End Function

    ''' <summary>
    ''' Rows can be inserted directly into the grid only for duty-paid stock with no gift voucher
    ''' that is not dispatched from bond; any one of the three blocking conditions returns False.
    ''' </summary>
    Friend Function SalesOrderLineGrid_IsInsertable() As Boolean
      With _cfg.Fields
        If .StockTypeID <> Global.QUAVIRA.Common.DAL.Constants.StockType.DutyPaid OrElse .HasGiftVoucher = True OrElse .IsDutyPaidDispatchFromBond = True Then
          Return False
        Else
          Return True
        End If
      End With
    End Function

    ''' <summary>
    ''' Gate run before delivery details are saved; each Yes/No prompt that is not answered Yes
    ''' cancels the save.
    ''' </summary>
    Friend Function DeliveryDetails_PreSave(ByVal sender As Object, ByVal e As System.EventArgs) As ICustomMethodResult

      With _cfg.Fields
        ' Reads the configuration row that supplies the scheduled-dispatch warning threshold in
        ' days.
        Dim warningDaysResult As CacheItem = RENNONOR.DataLayer.Config.Get(Nothing)
        If warningDaysResult.Success = False Then
          Return New CustomMethodError(warningDaysResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\SalesOrder.Details\CustomMethods.vb", "DeliveryDetails_PreSave")
        ElseIf warningDaysResult.IsSingleRow = False Then
          Return New CustomMethodSingleRowDataError(warningDaysResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\SalesOrder.Details\CustomMethods.vb", "DeliveryDetails_PreSave")
        End If
        ' A null threshold turns off the scheduled-date prompt entirely, because the condition
        ' below starts with a null check.
        Dim warningDays As Int32? = warningDaysResult.Data.Rows(0).Field(Of Int32?)(Silos.Config.Fields.SCHEDULEDISPATCHWARNINGDAYS)

        ' The prompt shows only when a date is picked, it differs from the previously saved date,
        ' and it lies beyond SysDate plus the threshold. For example, a threshold of 10 days and a
        ' date 12 days after SysDate prompts, while 9 days does not. If SysDate is Nothing, the
        ' comparison yields Nothing, which If treats as False, so no prompt appears. Because
        ' AndAlso short-circuits, the message box is the last check evaluated.
        If Not warningDays Is Nothing AndAlso Not .ScheduledDispatchDateDatePicker.Value Is Nothing AndAlso
           (
           .PrevScheduledDispatchDate Is Nothing OrElse .PrevScheduledDispatchDate <> .ScheduledDispatchDateDatePicker.Value
           ) AndAlso
           .ScheduledDispatchDateDatePicker.Value > RENNONOR.SysDate?.AddDays(warningDays.Value) AndAlso
           MessageBoxHelper.ShowYesNo("Are you sure you want to save this Scheduled Dispatch Date? It is more than 28 days in the future.", False) <> Windows.Forms.DialogResult.Yes Then
          Return New CustomMethodCancel
        End If

        ' For dispatched orders, a change of delivery method or override cost asks before delivery
        ' costs are recalculated. Nulls map to -1, so null on both sides counts as unchanged. A
        ' previous null against a new value of 5 compares -1 with 5 and counts as changed.
        If .IsDispatched = True AndAlso
           (.PrevDeliveryMethodID.GetValueOrDefault(-1) <> .DeliveryMethodIDComboBox.SelectedValue.GetValueOrDefault(-1) OrElse .PrevOverrideDeliveryCost.GetValueOrDefault(-1) <> If(.OverrideDeliveryCostTextBox.Value, -1)) AndAlso
           MessageBoxHelper.ShowYesNo("This Sales Order has already been dispatched. Are you sure want to re-calculate the delivery costs?", False) <> Windows.Forms.DialogResult.Yes Then
          Return New CustomMethodCancel
        End If
      End With

      Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Runs before navigating to process the order; the margin warnings apply only while the order
    ''' is not yet confirmed.
    ''' </summary>
    Friend Function EDITSALESORDER_PROCESSBUTTON_PreNav(ByVal sender As Object, ByVal e As System.EventArgs) As ICustomMethodResult
      With _cfg.Fields
        If .IsNotConfirmed = True Then
          Dim warnings As New List(Of String)

          If .HasNegativeMarginLine = True Then
            warnings.Add("One or more Sales Order Lines has a negative margin.")
          End If

          ' Margins are held as fractions and multiplied by 100 for display, so 0.125 is shown as
          ' "12.50%".
          If .MarginInclDeliveryPercent < .MarginInclDeliveryFloorPercent Then
            warnings.Add(String.Format("Margin Incl Delivery ({0:n2}%) is below Margin Floor ({1:n2}%).", .MarginInclDeliveryPercent * 100, .MarginInclDeliveryFloorPercent * 100))
          End If

          ' The format string supplies the first bullet and the join adds one per further warning.
          ' With no warnings, no prompt is shown and navigation proceeds.
          If warnings.Count > 0 AndAlso MessageBoxHelper.ShowYesNo(String.Format("Are you sure you want to process this Sales Order?{0}{1}* {2}", vbNewLine, vbNewLine, String.Join(vbNewLine & "* ", warnings)), False) <> Windows.Forms.DialogResult.Yes Then
            Return New CustomMethodCancel()
          End If
        End If
      End With

      Return New CustomMethodSuccess()
    End Function

    ''' <summary>
    ''' Same margin checks as the process navigation, worded for confirming the sale.
    ''' </summary>
    Friend Function CONFIRMSALESORDERBUTTON_PreNav(ByVal sender As Object, ByVal e As System.EventArgs) As ICustomMethodResult
      With _cfg.Fields
        If .IsNotConfirmed = True Then
          Dim warnings As New List(Of String)

          If .HasNegativeMarginLine = True Then
            warnings.Add("One Or more Sales Order Lines has a negative margin.")
          End If

          If .MarginInclDeliveryPercent < .MarginInclDeliveryFloorPercent Then
            warnings.Add(String.Format("Margin Incl Delivery ({0:n2}%) is below Margin Floor ({1:n2}%).", .MarginInclDeliveryPercent * 100, .MarginInclDeliveryFloorPercent * 100))
          End If

          If warnings.Count > 0 AndAlso MessageBoxHelper.ShowYesNo(String.Format("Are you sure you want to confirm this Sale?{0}{1}* {2}", vbNewLine, vbNewLine, String.Join(vbNewLine & "* ", warnings)), False) <> Windows.Forms.DialogResult.Yes Then
            Return New CustomMethodCancel()
          End If
        End If
      End With

      Return New CustomMethodSuccess()
    End Function

    ''' <summary>
    ''' When the client selector text changes, the order is saved if a client is set. Private
    ''' duty-paid orders with no client fall back to a fixed client first.
    ''' </summary>
    Friend Function ClientIDSelector_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) As ICustomMethodResult
      With _cfg.Fields
        If .ClientID Is Nothing Then
          ' A failed lookup or one that does not return exactly one row ends the handler with an
          ' error before any fallback or save.
          Dim clientListResult As CacheItem = RENNONOR.DataLayer.Client_List.Get(Nothing, Nothing, 1, Nothing, Nothing, False, False, Nothing, False, False, False, False)
          If clientListResult.Success = False Then
            Return New CustomMethodError(clientListResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\SalesOrder.Details\CustomMethods.vb", "ClientIDSelector_TextChanged")
          ElseIf clientListResult.IsSingleRow = False Then
            Return New CustomMethodSingleRowDataError(clientListResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\SalesOrder.Details\CustomMethods.vb", "ClientIDSelector_TextChanged")
          End If

          ' The fallback assigns ClientID 1 and shows "ANONYMOUS" in the selector, but only for
          ' the private client type combined with duty-paid stock.
          If .ClientTypeID = Global.QUAVIRA.Common.DAL.Constants.ClientType.Private AndAlso _
             .StockTypeID = Global.QUAVIRA.Common.DAL.Constants.StockType.DutyPaid Then
            .ClientID = 1
            .ClientIDSelector.Value = "ANONYMOUS"
          End If
        End If

        ' Checked again after the fallback, so an anonymous assignment is saved straight away,
        ' while a still-empty client leaves the order unsaved.
        If Not .ClientID Is Nothing Then
          _cfg.BusinessLogic.MainSaveButton_Click(sender, e)
        End If
      End With

      Return New CustomMethodSuccess()
    End Function

    ''' <summary>
    ''' Every change of the selling client saves the order immediately through the main save
    ''' handler.
    ''' </summary>
    Friend Function SellingClientIDSelector_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) As ICustomMethodResult
      With _cfg.Fields
        _cfg.BusinessLogic.MainSaveButton_Click(sender, e)
      End With

      Return New CustomMethodSuccess()
    End Function

    ' 1. If Product selector is changed, look up the Price and Batch Size for the selected Product, and populate the grid with
    Friend Function SalesOrderLineGrid_CellValueChanged(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow) As ICustomMethodResult
      ' Only a ProductID change triggers a lookup; any other column skips straight to the line
      ' price recalculation.
      With _cfg.Fields
        Select Case column.ColumnName
          Case Fields.SalesOrderLineGrid_Columns.ProductID.ColumnName
            If Not row.Value(Fields.SalesOrderLineGrid_Columns.ProductID) Is Nothing Then
              ' The lookup takes the product and the current order, and the list price, price and
              ' batch size are copied from its single row.
              Dim lookupResult As CacheItem = RENNONOR.DataLayer.SalesOrderLine_LookUpInfo.Get(CType(row.Value(Fields.SalesOrderLineGrid_Columns.ProductID), Int32?), .SalesOrderID)
              If lookupResult.Success = False Then
                Return New CustomMethodError(lookupResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\SalesOrder.Details\CustomMethods.vb", "SalesOrderLineGrid_CellValueChanged")
              ElseIf lookupResult.IsSingleRow = False Then
                Return New CustomMethodSingleRowDataError(lookupResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\SalesOrder.Details\CustomMethods.vb", "SalesOrderLineGrid_CellValueChanged")
              End If

              row.Value(Fields.SalesOrderLineGrid_Columns.ItemListPrice) = lookupResult.Data.Rows(0).Field(Of Decimal?)(Silos.SalesOrderLine_LookUpInfo.Fields.ITEMLISTPRICE)
              row.Value(Fields.SalesOrderLineGrid_Columns.ItemPrice) = lookupResult.Data.Rows(0).Field(Of Decimal?)(Silos.SalesOrderLine_LookUpInfo.Fields.ITEMPRICE)
              row.Value(Fields.SalesOrderLineGrid_Columns.BatchSize) = lookupResult.Data.Rows(0).Field(Of Int32?)(Silos.SalesOrderLine_LookUpInfo.Fields.BATCHSIZE)
            Else
              ' Clearing the product clears all three derived values, which then also clears the
              ' line price below.
              row.Value(Fields.SalesOrderLineGrid_Columns.ItemListPrice) = Nothing
              row.Value(Fields.SalesOrderLineGrid_Columns.ItemPrice) = Nothing
              row.Value(Fields.SalesOrderLineGrid_Columns.BatchSize) = Nothing
            End If
        End Select

        ' Recomputed after every cell change so the line price follows quantity edits too. For
        ' example, a price of 12.50 with quantity 6 gives 75.00; a null price gives a null line
        ' price.
        row.Value(Fields.SalesOrderLineGrid_Columns.LinePrice) = If(row.Value(Fields.SalesOrderLineGrid_Columns.ItemPrice) Is Nothing, Nothing, row.Value(Fields.SalesOrderLineGrid_Columns.ItemPrice) * row.Value(Fields.SalesOrderLineGrid_Columns.ItemQty))

        Return New CustomMethodSuccess
      End With
    End Function

    ''' <summary>
    ''' After a client receipt is added, the order is checked to see whether it is now fully paid.
    ''' </summary>
    Friend Function CLIENTRECEIPTRECONCILIATION_ADDCLIENTRECEIPTBUTTON_PostNav(ByVal sender As System.Object, ByVal e As System.EventArgs, ByVal dialogFields As ClientReceipt.Editor.Fields) As ICustomMethodResult
      SpawnProcessEditor_IfFullyPaid()
      Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Same follow-up as adding a receipt, run after an existing receipt is edited in the grid.
    ''' </summary>
    Friend Function CLIENTRECEIPTRECONCILIATIONGRID_EDITCLIENTRECEIPTBUTTON_PostNav(ByVal sender As System.Object, ByVal row As GridRow, ByVal dialogFields As ClientReceipt.Editor.Fields) As ICustomMethodResult
      SpawnProcessEditor_IfFullyPaid()
      Return New CustomMethodSuccess
    End Function

    ''' <summary>
    ''' Function-key shortcuts. Each one checks tab availability or button permission first, so a
    ''' key does nothing where the matching button could not be used.
    ''' </summary>
    Friend Sub KeyDown(e As KeyEventArgs)
      With _cfg.Fields
        Select Case e.KeyCode
          Case Keys.F1
            If .Tabs.IsTabEnabled("Main") Then .Tabs.SelectTab("Main")

          Case Keys.F2
            ' F2, F6 and F9 require the Editable permission type, while the tab-scoped buttons
            ' below check for Write.
            If .AddSalesOrderButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
              _cfg.BusinessLogic.ADDSALESORDERBUTTON_Click(Nothing, Nothing)
            End If

          Case Keys.F3
            If .Tabs.IsTabEnabled("SalesOrderLine") Then
              .Tabs.SelectTab("SalesOrderLine")
              ' For duty-paid stock, F3 inserts a row inline in the grid; for other stock it runs
              ' the add-line button's click handler instead.
              If .SalesOrderLine_AddSalesOrderLine_DutyPaidButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
                If .StockTypeID = Global.QUAVIRA.Common.DAL.Constants.StockType.DutyPaid Then
                  .SalesOrderLineGrid.Focus()
                  .SalesOrderLineGrid.InsertRow()
                Else
                  _cfg.BusinessLogic.SALESORDERLINE_ADDSALESORDERLINE_DUTYPAIDBUTTON_Click(Nothing, Nothing)
                End If
              End If
            End If

          Case Keys.F4
            If .Tabs.IsTabEnabled("SalesOrderCreditLine") Then
              .Tabs.SelectTab("SalesOrderCreditLine")
              ' F4 switches to the credit line tab and then runs the add-credit-line click when
              ' that button is writable.
              If .SalesOrderCreditLine_AddSalesOrderCreditLineButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
                _cfg.BusinessLogic.SALESORDERCREDITLINE_ADDSALESORDERCREDITLINEBUTTON_Click(Nothing, Nothing)
              End If
            End If

          Case Keys.F6
            If .CancelSalesOrderButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
              _cfg.BusinessLogic.CancelSalesOrderButton_Click(Nothing, Nothing)
            End If

          Case Keys.F7
            If .Tabs.IsTabEnabled("ClientReceiptReconciliation") Then
              .Tabs.SelectTab("ClientReceiptReconciliation")
              ' F7 opens the receipt reconciliation tab and starts adding a client receipt when
              ' permitted.
              If .ClientReceiptReconciliation_AddClientReceiptButton.ControlPermissions.CurrentPermissionType = PermissionType.Write Then
                _cfg.BusinessLogic.CLIENTRECEIPTRECONCILIATION_ADDCLIENTRECEIPTBUTTON_Click(Nothing, Nothing)
              End If
            End If

          Case Keys.F9
            If .EditSalesOrder_ProcessButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
              _cfg.BusinessLogic.EDITSALESORDER_PROCESSBUTTON_Click(Nothing, Nothing)
            End If
        End Select
      End With
    End Sub

    Private Sub SpawnProcessEditor_IfFullyPaid()
      With _cfg.Fields
        ' The refresh must come first so IsFullyPaid reflects the receipt just saved in the
        ' dialog; without it the check would read stale values.
        _cfg.Refresh()

        ' Only orders without a WooCommerceID that are fully paid open the process action
        ' automatically.
        If .WooCommerceID Is Nothing AndAlso _
        .IsFullyPaid = True Then
          _cfg.BusinessLogic.EDITSALESORDER_PROCESSBUTTON_Click(Nothing, Nothing)
        End If
      End With
    End Sub

    ''' <summary>
    ''' Keeps delivery excluding-VAT, VAT and including-VAT values consistent. The sender tells
    ''' which box the user edited, the other two are derived from it at 2 decimal places, and the
    ''' current VAT rate is loaded first.
    ''' </summary>
    Friend Function CalcVAT(ByVal sender As Object, ByVal e As System.EventArgs) As ICustomMethodResult
      With _cfg.Fields
        Dim vatRateResult As CacheItem =
          RENNONOR.DataLayer.VATRate.Get(True, Nothing, True)
        If vatRateResult.Success = False Then
          Return New CustomMethodError(vatRateResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\SalesOrder.Details\CustomMethods.vb", "CalcVAT")

        ElseIf vatRateResult.IsSingleRow = False Then
          Return New CustomMethodSingleRowDataError(vatRateResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Custom\SalesOrder.Details\CustomMethods.vb", "CalcVAT")

        Else
          Dim VATAmounts As Helpers.VATAmounts

          Dim vatRate As Decimal? = vatRateResult.Data.Rows(0).Field(Of Decimal?)(Silos.VATRate.Fields.VATRATE)

          ' An edit to the excluding-VAT box derives the VAT and the including-VAT total.
          If sender Is .DeliveryExcVatTextBox Then
            VATAmounts =
              Helpers.VATHelper.CalcVAT(vatRate, CType(.DeliveryExcVatTextBox.Value, Decimal?), Nothing, 2)

            .DeliveryVATTextBox.Value = VATAmounts.VAT
            .DeliveryIncVATTextBox.Value = VATAmounts.IncVAT

          ElseIf sender Is .DeliveryIncVATTextBox Then
            ' An edit to the including-VAT box works backwards to the excluding-VAT amount and the
            ' VAT.
            VATAmounts =
              Helpers.VATHelper.CalcVAT(vatRate, Nothing, CType(.DeliveryIncVATTextBox.Value, Decimal?), 2)

            .DeliveryExcVatTextBox.Value = VATAmounts.ExcVAT
            .DeliveryVATTextBox.Value = VATAmounts.VAT
          End If

          ' Any other sender leaves the fields unchanged and still returns success.
          Return New CustomMethodSuccess()
        End If
      End With
    End Function
  End Class
End Namespace
