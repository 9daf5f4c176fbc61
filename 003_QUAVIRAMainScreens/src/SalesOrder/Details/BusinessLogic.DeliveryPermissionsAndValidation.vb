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
        Public Sub DeliveryDetails_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
            Dim pt As PermissionType
            Dim gridPt As PermissionType

            Dim cfg As Fields = _cfg.Fields
            ' Holds the last modal state applied. The block below runs only when the binder's
            ' dirty state differs from it, so repeated refreshes during one edit do not reapply
            ' permissions. It starts False, so a first call with a clean binder leaves tabs and
            ' menus as they are.
            Static isModal As Boolean
            Dim newIsModal As Boolean = _cfg.DataBinder.IsDirty  'Only dirty when data change detected
            Dim newGridSaveStyle As Boolean = True  'Even if DataBinder.IsDirty, then may still not be in main save mode

            If newIsModal <> isModal Then
                isModal = newIsModal
                App.MainForm.IsModal = newIsModal 'We have to set this, used in IsDirty checks
                If newIsModal Then
                    ' While editing, navigation elsewhere is Disabled. The action buttons on this
                    ' tab use gridPt and are Locked instead.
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
                ' Passing "DeliveryDetails" keeps this tab usable while its edit is pending. Every
                ' other screen tab gets pt.
                SetScreenTabModalPermissionType("DeliveryDetails", pt)

                'Other controls on this tab
                cfg.AddSalesOrderButton.ControlPermissions.ModalPermissionType = gridPt
                cfg.CancelSalesOrderButton.ControlPermissions.ModalPermissionType = gridPt
                cfg.ConfirmSalesOrderButton.ControlPermissions.ModalPermissionType = gridPt
                cfg.EditSalesOrder_ProcessButton.ControlPermissions.ModalPermissionType = gridPt
                cfg.AddBondedPickListButton.ControlPermissions.ModalPermissionType = gridPt
                cfg.DeliveryDetails_AddContactButton.ControlPermissions.ModalPermissionType = gridPt
                cfg.DeliveryDetails_EditAddressButton.ControlPermissions.ModalPermissionType = gridPt
                cfg.DeliveryDetails_EditContactButton.ControlPermissions.ModalPermissionType = gridPt
                cfg.DeliveryDetails_AddAddressButton.ControlPermissions.ModalPermissionType = gridPt
            End If

            'Not to be method, as required to exclude current screen from SetScreenTabModalPermissionType when necessary
            If newIsModal AndAlso newGridSaveStyle Then
                cfg.DeliveryDetailsSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
            Else
                cfg.DeliveryDetailsSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Locked
            End If
            ' A new order with no SalesOrderID keeps Cancel available even when nothing is dirty,
            ' so the user can always back out of an unsaved order.
            If newIsModal OrElse Not cfg.SalesOrderID.HasValue Then
                cfg.DeliveryDetailsCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
            Else
                cfg.DeliveryDetailsCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Locked
            End If

            cfg = Nothing
        End Sub

        ''' <summary>
        ''' Sets every screen tab except the one named. Names are compared as plain strings, so a
        ''' name that matches no branch excludes nothing and every tab is set. A new tab needs its
        ''' own branch here, or it stays reachable during modal edits.
        ''' </summary>
        Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As PermissionType)
            Dim cfg As Fields = _cfg.Fields

            If excludeScreenTab <> "Main" Then
                cfg.MainTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "WooCommerceError" Then
                cfg.WooCommerceErrorTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "SalesOrderLine" Then
                cfg.SalesOrderLineTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "SalesOrderCreditLine" Then
                cfg.SalesOrderCreditLineTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "DeliveryDetails" Then
                cfg.DeliveryDetailsTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "SalesOrderLine_VCIS" Then
                cfg.SalesOrderLine_VCISTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "ClientReceiptReconciliation" Then
                cfg.ClientReceiptReconciliationTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "SalesOrderLine_Dispatch" Then
                cfg.SalesOrderLine_DispatchTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "SalesOrder_DispatchReport" Then
                cfg.SalesOrder_DispatchReportTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "SalesOrder_PickListReport" Then
                cfg.SalesOrder_PickListReportTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "SalesOrder_VCISOrderReport" Then
                cfg.SalesOrder_VCISOrderReportTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "SalesOrder_TastingNotesGiftReport" Then
                cfg.SalesOrder_TastingNotesGiftReportTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "SalesOrder_TastingNotesReport" Then
                cfg.SalesOrder_TastingNotesReportTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "SalesOrderReport" Then
                cfg.SalesOrderReportTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "SalesOrder_BrokingReport" Then
                cfg.SalesOrder_BrokingReportTab.ControlPermissions.ModalPermissionType = permissionType
            End If
            If excludeScreenTab <> "History" Then
                cfg.HistoryTab.ControlPermissions.ModalPermissionType = permissionType
            End If

            cfg = Nothing
        End Sub
#End Region

#Region "Validation"
        ''' <summary>
        ''' The header is valid only when every required field has a value. The first missing one
        ''' returns False. Delivery amounts fail only when they are Nothing, so a value of 0 passes.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            Dim cfg As Fields = _cfg.Fields
            If Not cfg.SaleByUID.HasValue Then
                Return False
            ElseIf Not cfg.SaleLocationID.HasValue Then
                Return False
            ElseIf Not cfg.StockTypeID.HasValue Then
                Return False
            ElseIf cfg.DeliveryExcVatTextBox.Value Is Nothing Then
                Return False
            ElseIf cfg.DeliveryIncVATTextBox.Value Is Nothing Then
                Return False
            ElseIf Not cfg.ClientID.HasValue Then
                Return False
            ElseIf Not cfg.DispatchLocationIDComboBox.SelectedValue.HasValue Then
                Return False
            End If

            Return True
        End Function
        Public Function SalesOrderLineGrid_IsValid() As Boolean
            Dim cfg As Fields = _cfg.Fields

            ' A locked grid or one with no data never blocks validation.
            If cfg.SalesOrderLineGrid.ControlPermissions.CurrentPermissionType = PermissionType.Locked OrElse cfg.SalesOrderLineGrid.Data Is Nothing Then
                Return True
            Else
                ' Any row whose stored COLUMN_ISVALID flag is False fails the whole grid.
                Dim isValid As Boolean = Not cfg.SalesOrderLineGrid.Data.AsEnumerable().Any(Function(row As DataRow) (Not row.Field(Of Boolean?)(Fields.SalesOrderLineGrid_Columns.COLUMN_ISVALID.ColumnName)))
                ' Stored flags may lag behind the row being edited, so when the grid is dirty the
                ' current row is rechecked with the field rules.
                If isValid AndAlso cfg.SalesOrderLineGrid.IsDirty Then
                    isValid = SalesOrderLineGrid_RowIsValid(cfg.SalesOrderLineGrid.CurrentRow(True))
                End If
                Return isValid
            End If
        End Function
        ''' <summary>
        ''' A missing row is invalid. A row marked deleted is valid whatever its other fields hold,
        ''' so removed lines cannot block a save. A quantity of 0 passes and -1 fails.
        ''' </summary>
        Public Function SalesOrderLineGrid_RowIsValid(row As GridRow) As Boolean
            Dim cfg As Fields = _cfg.Fields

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

        Protected Function GetState() As State
            Dim cfg As Fields = _cfg.Fields
            ' Arguments are positional and many are Boolean, so swapping two of them still
            ' compiles but silently changes which actions the screen allows. Keep this order in
            ' step with the State constructor's parameters.
            Return New State(Not cfg.SalesOrderID.HasValue, cfg.ClientID.ExactMatch(1) AndAlso cfg.IsNotFullyPaid,
                             cfg.ClientID.ExactMatch(1),
                             cfg.SalesOrderID.HasValue, cfg.HasGiftVoucher.ExactMatch(True), cfg.HasLineItem.ExactMatch(True),
                             Not cfg.ClientID.HasValue, Not cfg.ClientInvoiceSummaryID.HasValue,
                             Not cfg.DeliveryAddressIDComboBox.SelectedValue.HasValue, Not cfg.DeliveryContactIDComboBox.SelectedValue.HasValue,
                             cfg.HasDispatchNote.ExactMatch(False), cfg.HasGiftVoucher.ExactMatch(False), Not cfg.InvoiceAddressIDComboBox.SelectedValue.HasValue,
                             cfg.HasLineItem.ExactMatch(False), cfg.HasLineItem.ExactMatch(False) AndAlso cfg.HasDeliveryPrice.ExactMatch(False), GreaterThan(cfg.TotalItemQtyTextBox.Value, 0) AndAlso Not cfg.HasGiftVoucher,
                             Not cfg.OrderContactIDComboBox.SelectedValue.HasValue, cfg.HasRelatedBondedPickList.ExactMatch(False),
                             cfg.WooCommerceErrorMessageTextBox.Value Is Nothing, Not cfg.WooCommerceID.HasValue,
                             cfg.HasStockReturnCreditLineItem.ExactMatch(True),
                             cfg.WooCommerceID.HasValue, cfg.IsAllDispatched.ExactMatch(True), cfg.IsCancelled.ExactMatch(True), cfg.IsConfirmed.ExactMatch(True), cfg.IsDispatched.ExactMatch(True), cfg.IsDispatchTilburyDutyPaid.ExactMatch(True),
                             cfg.IsDutyOnly.ExactMatch(True), cfg.IsDutyOnly.ExactMatch(True) AndAlso cfg.IsConfirmed.ExactMatch(True), cfg.IsDutyOnlyOrBrokingDutyPaid.ExactMatch(True), cfg.IsDutyPaidDispatchFromBond.ExactMatch(True), cfg.IsIncomplete.ExactMatch(True), cfg.IsConfirmedDutyOnly.ExactMatch(False), cfg.IsDispatchTilburyDutyPaid.ExactMatch(False) AndAlso Not cfg.IsDutyPaidDispatchFromBond, cfg.IsTilburyDispatch.ExactMatch(False), Not cfg.OrderStatusID.ExactMatch(1),
                             Not cfg.ParentClientTypeID.ExactMatch(1), cfg.SellingClientID.ExactMatch(1), cfg.StockTypeID.ExactMatch(2), Not cfg.StockTypeID.ExactMatch(2), Not cfg.StockTypeID.ExactMatch(1),
                             cfg.ClientBalanceTextBox.Value.ExactMatch(0))
        End Function
    End Class
End Namespace
