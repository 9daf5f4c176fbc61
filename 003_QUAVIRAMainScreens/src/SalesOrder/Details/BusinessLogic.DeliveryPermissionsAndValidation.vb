' Tracks whether the sales order screen is in a modal edit state, checks the main header fields
' and the order-line grid, and builds a State snapshot from the screen's fields. When the data
' binder turns dirty, DeliveryDetails_RefreshControlPermissions disables other windows and menus,
' and through SetScreenTabModalPermissionType it locks every tab except DeliveryDetails along with
' the tab's action buttons. When the binder turns clean it makes them editable again. The
' validation functions stop at the first failed rule. SalesOrderLineGrid_IsValid uses
' SalesOrderLineGrid_RowIsValid for the row being edited. Every member works through the same
' _cfg.Fields object.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.ExtensionMethods
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Data.SqlData
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Main.Common
Imports QUAVIRA.Main.Common.Helpers
Imports QUAVIRA.Main.Common.Security
Imports QUAVIRA.Main.DAO
Imports QUAVIRA.Main.Enums.CloudStreetEnums
Imports QUAVIRA.Main.ExtensionMethods
Imports QUAVIRA.Main.Screens.SalesOrder.Details.Import
Imports QUAVIRA.Main.Screens.SalesOrder.Details.Import.Enums
Imports CloudStreet.Reporting
Imports CloudStreet.WinForms.Controls.Grids

Namespace SalesOrder.Details
    Partial Public Class BusinessLogic
#Region "State"
        ''' <summary>
        ''' The screen-wide permission changes run only when the dirty state differs from the last
        ''' applied one. The save and cancel buttons are recalculated on every call.
        ''' </summary>
        Public Sub DeliveryDetails_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
            Dim pt As PermissionType
            Dim gridPt As PermissionType

            Dim screenFields As Fields = _cfg.Fields
            ' A Static local keeps its value between calls on the same instance. It starts False,
            ' so a first call while the binder is clean leaves windows, menus and tabs as they are
            ' and only sets the save and cancel buttons.
            Static isModal As Boolean
            Dim newIsModal As Boolean = _cfg.DataBinder.IsDirty  'Only dirty when data change detected
            ' This flag is always True here, so the save-button decision below depends only on
            ' newIsModal.
            Dim newGridSaveStyle As Boolean = True  'Even if DataBinder.IsDirty, then may still not be in main save mode

            ' Example: the user edits a field, so IsDirty is True and isModal is False. The values
            ' differ, so isModal becomes True and everything below gets Disabled or Locked. A
            ' second call while still dirty skips this block. After a save or cancel clears the
            ' binder, the next call flips back and restores Editable.
            If newIsModal <> isModal Then
                isModal = newIsModal
                App.MainForm.IsModal = newIsModal 'We have to set this, used in IsDirty checks
                If newIsModal Then
                    ' While dirty, outside controls are disabled and this tab's action buttons are
                    ' locked, so the save and cancel buttons set below are the ones left usable.
                    pt = PermissionType.Disabled
                    gridPt = PermissionType.Locked
                Else
                    pt = PermissionType.Editable
                    gridPt = PermissionType.Editable
                End If

                'Modal those not in current tab
                App.MainForm.SetNonActiveWindows(pt)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = pt
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = pt
                ' Passing "DeliveryDetails" as the excluded tab leaves this tab's own modal
                ' permission unchanged while every other tab receives pt.
                SetScreenTabModalPermissionType("DeliveryDetails", pt)

                'Other controls on this tab
                screenFields.AddSalesOrderButton.ControlPermissions.ModalPermissionType = gridPt
                screenFields.CancelSalesOrderButton.ControlPermissions.ModalPermissionType = gridPt
                screenFields.ConfirmSalesOrderButton.ControlPermissions.ModalPermissionType = gridPt
                screenFields.EditSalesOrder_ProcessButton.ControlPermissions.ModalPermissionType = gridPt
                screenFields.AddBondedPickListButton.ControlPermissions.ModalPermissionType = gridPt
                screenFields.DeliveryDetails_AddContactButton.ControlPermissions.ModalPermissionType = gridPt
                screenFields.DeliveryDetails_EditAddressButton.ControlPermissions.ModalPermissionType = gridPt
                screenFields.DeliveryDetails_EditContactButton.ControlPermissions.ModalPermissionType = gridPt
                screenFields.DeliveryDetails_AddAddressButton.ControlPermissions.ModalPermissionType = gridPt
            End If

            'Not to be method, as required to exclude current screen from SetScreenTabModalPermissionType when necessary
            If newIsModal AndAlso newGridSaveStyle Then
                ' The save button is usable only while there are unsaved changes. Otherwise it is
                ' locked, even for a new order.
                screenFields.DeliveryDetailsSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
            Else
                screenFields.DeliveryDetailsSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Locked
            End If
            ' Cancel stays usable when there are pending changes or when no SalesOrderID exists
            ' yet. So an order that has never been saved can always be cancelled, even before any
            ' edit.
            If newIsModal OrElse Not screenFields.SalesOrderID.HasValue Then
                screenFields.DeliveryDetailsCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
            Else
                screenFields.DeliveryDetailsCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Locked
            End If

            screenFields = Nothing
        End Sub

        ''' <summary>
        ''' Compares excludeScreenTab with fixed tab names and sets every other tab's modal
        ''' permission. A name that matches none of them applies permissionType to all sixteen tabs.
        ''' A new tab on the screen needs its own block here, or it will not follow the modal state.
        ''' </summary>
        Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As PermissionType)
            Dim screenFields As Fields = _cfg.Fields

            If excludeScreenTab <> "Main" Then
                screenFields.MainTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "WooCommerceError" Then
                screenFields.WooCommerceErrorTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "SalesOrderLine" Then
                screenFields.SalesOrderLineTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "SalesOrderCreditLine" Then
                screenFields.SalesOrderCreditLineTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "DeliveryDetails" Then
                screenFields.DeliveryDetailsTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "SalesOrderLine_VCIS" Then
                screenFields.SalesOrderLine_VCISTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "ClientReceiptReconciliation" Then
                screenFields.ClientReceiptReconciliationTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "SalesOrderLine_Dispatch" Then
                screenFields.SalesOrderLine_DispatchTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "SalesOrder_DispatchReport" Then
                screenFields.SalesOrder_DispatchReportTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "SalesOrder_PickListReport" Then
                screenFields.SalesOrder_PickListReportTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "SalesOrder_VCISOrderReport" Then
                screenFields.SalesOrder_VCISOrderReportTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "SalesOrder_TastingNotesGiftReport" Then
                screenFields.SalesOrder_TastingNotesGiftReportTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "SalesOrder_TastingNotesReport" Then
                screenFields.SalesOrder_TastingNotesReportTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "SalesOrderReport" Then
                screenFields.SalesOrderReportTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "SalesOrder_BrokingReport" Then
                screenFields.SalesOrder_BrokingReportTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "History" Then
                screenFields.HistoryTab.ControlPermissions.ModalPermissionType = permissionType
            End If

            screenFields = Nothing
        End Sub
#End Region

#Region "Validation"
        ''' <summary>
        ''' Requires sale-by user, sale location, stock type, both delivery price boxes, client and
        ''' dispatch location. The first missing value returns False. Because every check only
        ''' returns False, their order does not change the result.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            Dim screenFields As Fields = _cfg.Fields
            If Not screenFields.SaleByUID.HasValue Then
                Return False
            ElseIf Not screenFields.SaleLocationID.HasValue Then
                Return False
            ElseIf Not screenFields.StockTypeID.HasValue Then
                Return False
            ElseIf screenFields.DeliveryExcVatTextBox.Value Is Nothing Then
                Return False
            ElseIf screenFields.DeliveryIncVATTextBox.Value Is Nothing Then
                Return False
            ElseIf Not screenFields.ClientID.HasValue Then
                Return False
            ElseIf Not screenFields.DispatchLocationIDComboBox.SelectedValue.HasValue Then
                Return False
            End If

            Return True
        End Function
        Public Function SalesOrderLineGrid_IsValid() As Boolean
            Dim screenFields As Fields = _cfg.Fields

            ' A locked grid or one with no data table is treated as valid, so there is nothing to
            ' block a save.
            If screenFields.SalesOrderLineGrid.ControlPermissions.CurrentPermissionType = PermissionType.Locked OrElse screenFields.SalesOrderLineGrid.Data Is Nothing Then
                Return True
            Else
                ' Fails if any row has its validity column set to False. This relies on that
                ' column already holding each row's result.
                Dim isValid As Boolean = Not screenFields.SalesOrderLineGrid.Data.AsEnumerable().Any(Function(row As DataRow) (Not row.Field(Of Boolean?)(Fields.SalesOrderLineGrid_Columns.COLUMN_ISVALID.ColumnName)))
                ' Stored row flags are checked first. When the grid has pending edits, the current
                ' row is also run through the row rules, so an edit not yet reflected in the flag
                ' column is still caught.
                If isValid AndAlso screenFields.SalesOrderLineGrid.IsDirty Then
                    isValid = SalesOrderLineGrid_RowIsValid(screenFields.SalesOrderLineGrid.CurrentRow(True))
                End If
                Return isValid
            End If
        End Function
        ''' <summary>
        ''' Row rules: a missing row fails. A row marked deleted passes whatever it contains.
        ''' Otherwise the row needs a product and a non-negative quantity.
        ''' </summary>
        Public Function SalesOrderLineGrid_RowIsValid(row As GridRow) As Boolean
            Dim screenFields As Fields = _cfg.Fields

            If row Is Nothing Then
                Return False
            ElseIf CBool(row.ValidationValue(Fields.SalesOrderLineGrid_Columns.COLUMN_ISDELETED)) Then
                Return True
            ElseIf row.ValidationValue(Fields.SalesOrderLineGrid_Columns.ProductID) Is Nothing Then
                Return False
            ElseIf row.ValidationValue(Fields.SalesOrderLineGrid_Columns.ItemQty) Is Nothing Then
                Return False
            ElseIf row.ValidationValue(Fields.SalesOrderLineGrid_Columns.ItemQty) < 0 Then
                Return False
            End If

            Return True
        End Function
#End Region

        ''' <summary>
        ''' Builds the State from screen fields, mostly as flag values. Each argument is matched to
        ''' the State constructor by position only, so the order here must follow that constructor's
        ''' parameter order. Swapping two same-typed arguments would still compile but would feed
        ''' the wrong flag. Several fields appear twice, once with ExactMatch(True) and once with
        ''' ExactMatch(False), or as a value and its negation, because State takes both forms as
        ''' separate arguments.
        ''' </summary>
        Protected Function GetState() As State
            Dim screenFields As Fields = _cfg.Fields
            Return New State(Not screenFields.SalesOrderID.HasValue, screenFields.ClientID.ExactMatch(1) AndAlso screenFields.IsNotFullyPaid,
                             screenFields.ClientID.ExactMatch(1),
                             screenFields.SalesOrderID.HasValue, screenFields.HasGiftVoucher.ExactMatch(True), screenFields.HasLineItem.ExactMatch(True),
                             Not screenFields.ClientID.HasValue, Not screenFields.ClientInvoiceSummaryID.HasValue,
                             Not screenFields.DeliveryAddressIDComboBox.SelectedValue.HasValue, Not screenFields.DeliveryContactIDComboBox.SelectedValue.HasValue,
                             screenFields.HasDispatchNote.ExactMatch(False), screenFields.HasGiftVoucher.ExactMatch(False), Not screenFields.InvoiceAddressIDComboBox.SelectedValue.HasValue,
                             screenFields.HasLineItem.ExactMatch(False), screenFields.HasLineItem.ExactMatch(False) AndAlso screenFields.HasDeliveryPrice.ExactMatch(False), GreaterThan(screenFields.TotalItemQtyTextBox.Value, 0) AndAlso Not screenFields.HasGiftVoucher,
                             Not screenFields.OrderContactIDComboBox.SelectedValue.HasValue, screenFields.HasRelatedBondedPickList.ExactMatch(False),
                             screenFields.WooCommerceErrorMessageTextBox.Value Is Nothing, Not screenFields.WooCommerceID.HasValue,
                             screenFields.HasStockReturnCreditLineItem.ExactMatch(True),
                             screenFields.WooCommerceID.HasValue, screenFields.IsAllDispatched.ExactMatch(True), screenFields.IsCancelled.ExactMatch(True), screenFields.IsConfirmed.ExactMatch(True), screenFields.IsDispatched.ExactMatch(True), screenFields.IsDispatchTilburyDutyPaid.ExactMatch(True),
                             screenFields.IsDutyOnly.ExactMatch(True), screenFields.IsDutyOnly.ExactMatch(True) AndAlso screenFields.IsConfirmed.ExactMatch(True), screenFields.IsDutyOnlyOrBrokingDutyPaid.ExactMatch(True), screenFields.IsDutyPaidDispatchFromBond.ExactMatch(True), screenFields.IsIncomplete.ExactMatch(True), screenFields.IsConfirmedDutyOnly.ExactMatch(False), screenFields.IsDispatchTilburyDutyPaid.ExactMatch(False) AndAlso Not screenFields.IsDutyPaidDispatchFromBond, screenFields.IsTilburyDispatch.ExactMatch(False), Not screenFields.OrderStatusID.ExactMatch(1),
                             Not screenFields.ParentClientTypeID.ExactMatch(1), screenFields.SellingClientID.ExactMatch(1), screenFields.StockTypeID.ExactMatch(2), Not screenFields.StockTypeID.ExactMatch(2), Not screenFields.StockTypeID.ExactMatch(1),
                             screenFields.ClientBalanceTextBox.Value.ExactMatch(0))
        End Function
    End Class
End Namespace
