' Handles the button clicks and tab changes of the sales order details screen, sending each one to
' another screen or a modal dialog and then deciding whether this screen must be reloaded. All
' state is reached through the Configuration given to the constructor: Fields holds the bound
' values and combo boxes, DataBinder tracks unsaved edits, CustomMethods supplies pre- and
' post-navigation hooks, and BusinessLogic exposes the sibling handlers for selection changes,
' permission refresh and state changes. Dialog handlers follow one of two patterns. Most reload
' the whole screen through Refresh, but only when nothing is unsaved. The address and contact
' pickers instead reload one combo box, select the new item and mark the binder dirty.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports QUAVIRA.Common.Constants
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Layout.Screens
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Dialogs
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL

Namespace SalesOrder.Details
Partial Public Class BusinessLogic

#Region " Properties "

    ''' <summary>
    ''' Read-only view of _currentState for other types in the assembly; there is no setter, so only
    ''' members of this class can change it.
    ''' </summary>
    Friend ReadOnly Property CurrentState() As State
        Get
            Return Me._currentState
        End Get
    End Property

    Private _currentState As State

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Keeps the screen's Configuration, which every handler below reads fields, binder, hooks and
    ''' sibling logic through, so it must be set before any click is routed here.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        Me._cfg = config
    End Sub

    Private ReadOnly _cfg As Configuration

#End Region

#Region " BusinessLogic "

#Region " Custom Methods "

    ''' <summary>
    ''' Reloads the whole screen on every tab switch, without reading DataBinder.IsDirty first.
    ''' </summary>
    Friend Sub TabChanged(sender As Object, e As EventArgs)
        Me._cfg.Refresh()
    End Sub

    Public Sub ADDSALESORDERBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Empty spawn parameters open the sales order editor with no existing order, so the
            ' dialog works on a new record.
            Dim myDialogResult As ScreenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters())
            Dim myFields As Editor.Fields = CType(myDialogResult.Fields, Editor.Fields)

            ' Both conditions must hold: OK with SalesOrderID 42 opens the details screen for
            ' order 42, while a cancel, or an OK that returns no ID, leaves everything as it is.
            If myDialogResult.Result <> Windows.Forms.DialogResult.Cancel AndAlso myFields.SalesOrderID.HasValue Then
                ' If a new record is saved in the dialog then reopen this screen
                MainForm.OpenScreen(GetType(Configuration), New SpawnParameters() With {.SalesOrderID = myFields.SalesOrderID}, False)
            End If
        End With
    End Sub

#Region "SalesOrderList"
    Public Sub EDITSALESORDER_PROCESSBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            Try
                ' The pre-navigation hook decides whether the process editor may open at all; an
                ' unsuccessful result ends the click, with its message shown only when it has one.
                _cfg.CustomMethodResult = _cfg.CustomMethods.EDITSALESORDER_PROCESSBUTTON_PreNav(sender, e)
                If Not _cfg.CustomMethodResult.Success Then
                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                    Exit Sub
                End If
            Catch ex As Exception
                ' An exception from the hook is logged under this handler's name and also stops
                ' the click, so the dialog never opens after a failed hook.
                MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "EDITSALESORDER_PROCESSBUTTON_Click")
                Exit Sub
            End Try

            Dim myDialogResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.SalesOrder_Process.Editor.Configuration), New Screens.SalesOrder_Process.Editor.SpawnParameters() With {.SalesOrderID = _cfg.Fields.SalesOrderID})
            ' A dirty binder blocks the reload whatever the dialog returned, so edits typed on
            ' this screen are never thrown away by Refresh. Because of the OrElse, a cancelled
            ' dialog still causes a reload when its result reports HasRowVersionValidation.
            If Not _cfg.DataBinder.IsDirty Then
                If myDialogResult.Result <> Windows.Forms.DialogResult.Cancel OrElse myDialogResult.HasRowVersionValidation Then
                    ' Only Refresh if the binder ISN'T dirty and the user clicked the Ok button
                    ' In a child/parent screen scenario the user can't click the parent's ok button after cancelling a child, so a refresh is ok here
                    _cfg.Refresh()
                End If
            End If

        End With
    End Sub
#End Region

#Region "BondedPickList"
    Public Sub ADDBONDEDPICKLISTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' A new bonded pick list is started for the order's client, with a fixed
            ' BondedPickListTypeID and the dispatch location combo's current selection as
            ' FromLocationID; an empty selection is passed on as it is.
            Dim myDialogResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.BondedPickList.Editor.Configuration), New Screens.BondedPickList.Editor.SpawnParameters() With {
                                                                               .BondedPickListTypeID = 8,
                                                                               .ClientID = _cfg.Fields.ClientID,
                                                                               .FromLocationID = _cfg.Fields.DispatchLocationIDComboBox.SelectedValue})
            Dim myFields As Screens.BondedPickList.Editor.Fields = CType(myDialogResult.Fields, Screens.BondedPickList.Editor.Fields)

            ' Only a saved pick list that returned its ID is opened in its own details screen;
            ' this screen is not refreshed afterwards.
            If myDialogResult.Result <> Windows.Forms.DialogResult.Cancel AndAlso myFields.BondedPickListID.HasValue Then
                MainForm.OpenScreen(GetType(Screens.BondedPickList.Details.Configuration), New Screens.BondedPickList.Details.SpawnParameters() With {.BondedPickListID = myFields.BondedPickListID}, False)
            End If
        End With
    End Sub
#End Region

#Region "ClientInvoice"
    Public Sub MAIN_VIEWCLIENTINVOICESUMMARYBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Opens the invoice summary as a separate screen, passing this order's SalesOrderNo
            ' with HasInvoiceSummary and IsNotSent both set True; nothing on this screen changes,
            ' so no reload is needed.
            App.MainForm.OpenScreen(GetType(Screens.ClientInvoiceSummary.Details.Configuration), New Screens.ClientInvoiceSummary.Details.SpawnParameters() With {
                                .HasInvoiceSummary = True,
                                .IsNotSent = True,
                                .SalesOrderNo = _cfg.Fields.SalesOrderNo}, False)
        End With
    End Sub
#End Region

#Region "Client"
    ''' <summary>
    ''' Opens the client details screen for SellingClientID; the next handler is the same except
    ''' that it uses ClientID.
    ''' </summary>
    Public Sub MAIN_EDITSELLINGCLIENTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            App.MainForm.OpenScreen(GetType(Screens.Client.Details.Configuration), New Screens.Client.Details.SpawnParameters() With {.ClientID = _cfg.Fields.SellingClientID}, False)
        End With
    End Sub

    Public Sub MAIN_EDITCLIENTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            App.MainForm.OpenScreen(GetType(Screens.Client.Details.Configuration), New Screens.Client.Details.SpawnParameters() With {.ClientID = _cfg.Fields.ClientID}, False)
        End With
    End Sub
#End Region

#Region "Contact"
    Public Sub MAIN_EDITCONTACTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Edits whichever contact is currently selected in the order contact combo, then
            ' follows the same dirty-binder reload rule as the other child dialogs.
            Dim myDialogResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Contact.Editor.Configuration), New Screens.Contact.Editor.SpawnParameters() With {.ContactID = _cfg.Fields.OrderContactIDComboBox.SelectedValue})
            If Not _cfg.DataBinder.IsDirty Then
                If myDialogResult.Result <> Windows.Forms.DialogResult.Cancel OrElse myDialogResult.HasRowVersionValidation Then
                    ' Only Refresh if the binder ISN'T dirty and the user clicked the Ok button
                    ' In a child/parent screen scenario the user can't click the parent's ok button after cancelling a child, so a refresh is ok here
                    _cfg.Refresh()
                End If
            End If
        End With
    End Sub
#End Region

#Region "Address"
    Public Sub MAIN_EDITADDRESSBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Edits the selected invoice address. After a non-cancel result, only the invoice
            ' address list is rebuilt instead of reloading the screen, so other unsaved edits on
            ' the form are kept.
            Dim myDialogResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Address_SalesOrderInvoice.Editor.Configuration),
                                                                          New Screens.Address_SalesOrderInvoice.Editor.SpawnParameters() With {
                                                                          .AddressID = _cfg.Fields.InvoiceAddressIDComboBox.SelectedValue})
            Dim myFields As Screens.Address_SalesOrderInvoice.Editor.Fields = CType(myDialogResult.Fields, Screens.Address_SalesOrderInvoice.Editor.Fields)

            If Not myDialogResult.Result = Windows.Forms.DialogResult.Cancel Then
                ' The address list is loaded per sales order, so it can only be rebuilt once the
                ' order has an ID; otherwise the combo is set to NoAccess.
                If .SalesOrderID.HasValue Then
                    .InvoiceAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ViewAllow

                    ' The fresh list is stored in the screen's cache item first, and the combo is
                    ' then bound to that same data, so the cache and the control stay in step.
                    SCREENDATA.InvoiceAddressIDComboBox_CACHEITEM = RENNONOR.DataLayer.Address_SalesOrderInvoiceList.Get(.SalesOrderID)

                    ' ADDRESSID becomes each item's value and SHORTADDRESS its display text, which
                    ' is why the dialog's AddressID can be selected directly afterwards.
                    .InvoiceAddressIDComboBox.Initialize(SCREENDATA.InvoiceAddressIDComboBox_CACHEITEM.Data, Address_SalesOrderInvoiceList.Fields.ADDRESSID, Address_SalesOrderInvoiceList.Fields.SHORTADDRESS)

                    .InvoiceAddressIDComboBox.SelectedValue = myFields.AddressID
                    ' The selection-changed handler is called explicitly with this click's sender
                    ' and e, so its follow-up logic runs as part of this step.
                    _cfg.BusinessLogic.InvoiceAddressIDComboBox_SelectedValueChanged(sender, e)

                    ' Marking the binder dirty turns the new selection into an unsaved change,
                    ' which also makes the dirty-gated reloads in the other handlers skip Refresh.
                    ' Permissions are then recalculated for the Main interaction against the new
                    ' state.
                    _cfg.DataBinder.IsDirty = True
                    _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Main, Nothing)
                Else
                    .InvoiceAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess
                End If
            End If
        End With
    End Sub
#End Region

#Region "ClientReceipt_Balance"
    Public Sub MAIN_EDITCLIENTRECEIPT_BALANCEBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Opens the client receipt balance screen for the order's ClientID as a separate
            ' screen; this screen is left untouched.
            App.MainForm.OpenScreen(GetType(Screens.ClientReceipt_Balance.Details.Configuration), New Screens.ClientReceipt_Balance.Details.SpawnParameters() With {
                                .ClientID = _cfg.Fields.ClientID}, False)
        End With
    End Sub
#End Region

#Region "BondedPicklist"
    Public Sub MAIN_EDITBONDEDPICKLISTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Opens the pick list recorded as RelatedPickListID in its details screen.
            App.MainForm.OpenScreen(GetType(Screens.BondedPickList.Details.Configuration), New Screens.BondedPickList.Details.SpawnParameters() With {.BondedPickListID = _cfg.Fields.RelatedPickListID}, False)
        End With
    End Sub
#End Region

#Region "INVOICECONTACTBUTTON"
    Public Sub MAIN_ADDADDRESSBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Same sequence as the invoice address edit, but the dialog is spawned with the
            ' order's SalesOrderID and no AddressID, so it creates an address that the rebuilt
            ' list can then select.
            Dim myDialogResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Address_SalesOrderInvoice.Editor.Configuration),
                                                                          New Screens.Address_SalesOrderInvoice.Editor.SpawnParameters() With {
                                                                          .SalesOrderID = _cfg.Fields.SalesOrderID})
            Dim myFields As Screens.Address_SalesOrderInvoice.Editor.Fields = CType(myDialogResult.Fields, Screens.Address_SalesOrderInvoice.Editor.Fields)

            If Not myDialogResult.Result = Windows.Forms.DialogResult.Cancel Then
                ' Without a SalesOrderID the address list cannot be loaded for the order, so the
                ' combo is set to NoAccess instead.
                If .SalesOrderID.HasValue Then
                    .InvoiceAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ViewAllow

                    SCREENDATA.InvoiceAddressIDComboBox_CACHEITEM = RENNONOR.DataLayer.Address_SalesOrderInvoiceList.Get(.SalesOrderID)

                    .InvoiceAddressIDComboBox.Initialize(SCREENDATA.InvoiceAddressIDComboBox_CACHEITEM.Data, Address_SalesOrderInvoiceList.Fields.ADDRESSID, Address_SalesOrderInvoiceList.Fields.SHORTADDRESS)

                    .InvoiceAddressIDComboBox.SelectedValue = myFields.AddressID
                    _cfg.BusinessLogic.InvoiceAddressIDComboBox_SelectedValueChanged(sender, e)

                    _cfg.DataBinder.IsDirty = True
                    _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Main, Nothing)
                Else
                    .InvoiceAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess
                End If
            End If
        End With
    End Sub
#End Region

#Region "SalesOrderLine"
#Region "DutyPaid"
    Public Sub SALESORDERLINE_ADDSALESORDERLINE_DUTYPAIDBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' The line editor is chosen by the order's flags in a fixed priority: IsDutyPaid
            ' first, then IsBroking, then IsBonded. An order flagged both duty paid and bonded
            ' therefore gets the duty-paid editor, and an order with none of the three does
            ' nothing on this click.
            If .IsDutyPaid Then
                Dim myDialogResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.SalesOrderLine_DutyPaid.Editor.Configuration),
                                                       New Screens.SalesOrderLine_DutyPaid.Editor.SpawnParameters() With {
                                                           .SalesOrderID = _cfg.Fields.SalesOrderID})
                If Not _cfg.DataBinder.IsDirty Then
                    If myDialogResult.Result <> Windows.Forms.DialogResult.Cancel OrElse myDialogResult.HasRowVersionValidation Then
                        ' Only Refresh if the binder ISN'T dirty and the user clicked the Ok button
                        ' In a child/parent screen scenario the user can't click the parent's ok button after cancelling a child, so a refresh is ok here
                        _cfg.Refresh()
                    End If
                End If
            ElseIf .IsBroking Then
                ' Broking lines get their own editor, spawned with the same SalesOrderID and
                ' followed by the same dirty-binder reload rule.
                Dim myDialogResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.SalesOrderLine_Broking.Editor.Configuration),
                                                       New Screens.SalesOrderLine_Broking.Editor.SpawnParameters() With {
                                                           .SalesOrderID = _cfg.Fields.SalesOrderID})
                If Not _cfg.DataBinder.IsDirty Then
                    If myDialogResult.Result <> Windows.Forms.DialogResult.Cancel OrElse myDialogResult.HasRowVersionValidation Then
                        ' Only Refresh if the binder ISN'T dirty and the user clicked the Ok button
                        ' In a child/parent screen scenario the user can't click the parent's ok button after cancelling a child, so a refresh is ok here
                        _cfg.Refresh()
                    End If
                End If
            ElseIf .IsBonded Then
                ' Bonded lines come last in the priority, reached only when neither IsDutyPaid nor
                ' IsBroking holds.
                Dim myDialogResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.SalesOrderLine_Bonded.Editor.Configuration),
                                                       New Screens.SalesOrderLine_Bonded.Editor.SpawnParameters() With {
                                                           .SalesOrderID = _cfg.Fields.SalesOrderID})
                If Not _cfg.DataBinder.IsDirty Then
                    If myDialogResult.Result <> Windows.Forms.DialogResult.Cancel OrElse myDialogResult.HasRowVersionValidation Then
                        ' Only Refresh if the binder ISN'T dirty and the user clicked the Ok button
                        ' In a child/parent screen scenario the user can't click the parent's ok button after cancelling a child, so a refresh is ok here
                        _cfg.Refresh()
                    End If
                End If
            End If
        End With
    End Sub
#End Region

#Region "GiftVoucher"
    Public Sub SALESORDERLINE_ADDSALESORDERLINE_GIFTVOUCHERBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Gift voucher lines use their own editor, spawned for the current order, with the
            ' same reload rule as the other line dialogs.
            Dim myDialogResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.SalesOrderLine_GiftVoucher.Editor.Configuration),
                                                   New Screens.SalesOrderLine_GiftVoucher.Editor.SpawnParameters() With {.SalesOrderID = _cfg.Fields.SalesOrderID})

            If Not _cfg.DataBinder.IsDirty Then
                If myDialogResult.Result <> Windows.Forms.DialogResult.Cancel OrElse myDialogResult.HasRowVersionValidation Then
                    ' Only Refresh if the binder ISN'T dirty and the user clicked the Ok button
                    ' In a child/parent screen scenario the user can't click the parent's ok button after cancelling a child, so a refresh is ok here
                    _cfg.Refresh()
                End If
            End If
        End With
    End Sub
#End Region
#End Region

#Region "SalesOrderCreditLineDetails"
    Public Sub SALESORDERCREDITLINE_ADDSALESORDERCREDITLINEBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Credit lines are added through their own editor for the current order, followed by
            ' the usual reload only when the binder is clean.
            Dim myDialogResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.SalesOrderCreditLine.Editor.Configuration),
                                                   New Screens.SalesOrderCreditLine.Editor.SpawnParameters() With {.SalesOrderID = _cfg.Fields.SalesOrderID})

            If Not _cfg.DataBinder.IsDirty Then
                If myDialogResult.Result <> Windows.Forms.DialogResult.Cancel OrElse myDialogResult.HasRowVersionValidation Then
                    ' Only Refresh if the binder ISN'T dirty and the user clicked the Ok button
                    ' In a child/parent screen scenario the user can't click the parent's ok button after cancelling a child, so a refresh is ok here
                    _cfg.Refresh()
                End If
            End If
        End With
    End Sub
#End Region

#Region "DeliveryDetails"
    Public Sub DELIVERYDETAILS_ADDCONTACTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' The new contact is created for the delivery client rather than the order's main
            ' client.
            Dim myDialogResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Contact.Editor.Configuration), New Screens.Contact.Editor.SpawnParameters() With {.ClientID = _cfg.Fields.DeliveryClientID})
            Dim myFields As Screens.Contact.Editor.Fields = CType(myDialogResult.Fields, Screens.Contact.Editor.Fields)

            If Not myDialogResult.Result = Windows.Forms.DialogResult.Cancel Then
                ' This gate uses DeliveryClientID rather than SalesOrderID, and the contact list
                ' is reloaded for the delivery client. The dialog itself was opened with DeliveryClientID,
                ' so a new contact is only offered here when a delivery client is set.
                If .DeliveryClientID.HasValue Then
                    .DeliveryContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ViewAllow

                    ' Passes True as the second argument only while the order has no SalesOrderID
                    ' yet, so the contact list is loaded differently for an unsaved order than for
                    ' a saved one.
                    SCREENDATA.DeliveryContactIDComboBox_CACHEITEM = RENNONOR.DataLayer.Contact_SimpleList.Get(.DeliveryClientID, Not .SalesOrderID.HasValue, False)

                    ' CONTACTID is the value and CONTACTSHORTNAME the display text, matching the
                    ' ContactID returned by the dialog.
                    .DeliveryContactIDComboBox.Initialize(SCREENDATA.DeliveryContactIDComboBox_CACHEITEM.Data, Contact_SimpleList.Fields.CONTACTID, Contact_SimpleList.Fields.CONTACTSHORTNAME)

                    .DeliveryContactIDComboBox.SelectedValue = myFields.ContactID
                    _cfg.BusinessLogic.DeliveryContactIDComboBox_SelectedValueChanged(sender, e)

                    ' Marks the new contact as an unsaved change, then recalculates the delivery
                    ' section's permissions with the Main interaction type.
                    _cfg.DataBinder.IsDirty = True
                    _cfg.BusinessLogic.DeliveryDetails_RefreshControlPermissions(UserInteractionType.Main, Nothing)
                Else
                    .DeliveryContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess
                End If
            End If
        End With
    End Sub

    Public Sub DELIVERYDETAILS_EDITADDRESSBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Mirrors the invoice address edit, but works on the delivery address combo, its
            ' delivery address list and the delivery section's permission refresh.
            Dim myDialogResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Address_SalesOrderDelivery.Editor.Configuration),
                                                                          New Screens.Address_SalesOrderDelivery.Editor.SpawnParameters() With {
                                                                          .AddressID = _cfg.Fields.DeliveryAddressIDComboBox.SelectedValue})
            Dim myFields As Screens.Address_SalesOrderDelivery.Editor.Fields = CType(myDialogResult.Fields, Screens.Address_SalesOrderDelivery.Editor.Fields)

            If Not myDialogResult.Result = Windows.Forms.DialogResult.Cancel Then
                If .SalesOrderID.HasValue Then
                    .DeliveryAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ViewAllow

                    ' The delivery address list is loaded per sales order, in the same way as the
                    ' invoice list.
                    SCREENDATA.DeliveryAddressIDComboBox_CACHEITEM = RENNONOR.DataLayer.Address_SalesOrderDeliveryList.Get(.SalesOrderID)

                    .DeliveryAddressIDComboBox.Initialize(SCREENDATA.DeliveryAddressIDComboBox_CACHEITEM.Data, Address_SalesOrderDeliveryList.Fields.ADDRESSID, Address_SalesOrderDeliveryList.Fields.SHORTADDRESS)

                    .DeliveryAddressIDComboBox.SelectedValue = myFields.AddressID
                    ' The delivery address handler is called directly so that its dependent logic
                    ' runs for the newly selected address.
                    _cfg.BusinessLogic.DeliveryAddressIDComboBox_SelectedValueChanged(sender, e)

                    _cfg.DataBinder.IsDirty = True
                    _cfg.BusinessLogic.DeliveryDetails_RefreshControlPermissions(UserInteractionType.Main, Nothing)
                Else
                    .DeliveryAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess
                End If
            End If
        End With
    End Sub

    Public Sub DELIVERYDETAILS_EDITCONTACTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Edits the contact selected in the delivery contact combo, then applies the usual
            ' rule: reload only when the binder is clean.
            Dim myDialogResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Contact.Editor.Configuration), New Screens.Contact.Editor.SpawnParameters() With {.ContactID = _cfg.Fields.DeliveryContactIDComboBox.SelectedValue})
            If Not _cfg.DataBinder.IsDirty Then
                If myDialogResult.Result <> Windows.Forms.DialogResult.Cancel OrElse myDialogResult.HasRowVersionValidation Then
                    ' Only Refresh if the binder ISN'T dirty and the user clicked the Ok button
                    ' In a child/parent screen scenario the user can't click the parent's ok button after cancelling a child, so a refresh is ok here
                    _cfg.Refresh()
                End If
            End If
        End With
    End Sub
    Public Sub DELIVERYDETAILS_ADDADDRESSBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Spawned with SalesOrderID instead of AddressID, so the dialog adds a delivery
            ' address for this order; the rebuild and selection steps match the edit handler.
            Dim myDialogResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Address_SalesOrderDelivery.Editor.Configuration),
                                                                         New Screens.Address_SalesOrderDelivery.Editor.SpawnParameters() With {
                                                                         .SalesOrderID = _cfg.Fields.SalesOrderID})

            Dim myFields As Screens.Address_SalesOrderDelivery.Editor.Fields = CType(myDialogResult.Fields, Screens.Address_SalesOrderDelivery.Editor.Fields)

            If Not myDialogResult.Result = Windows.Forms.DialogResult.Cancel Then
                ' As with the edit handler, the combo is only reloaded for a saved order and is
                ' otherwise set to NoAccess.
                If .SalesOrderID.HasValue Then
                    .DeliveryAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ViewAllow

                    SCREENDATA.DeliveryAddressIDComboBox_CACHEITEM = RENNONOR.DataLayer.Address_SalesOrderDeliveryList.Get(.SalesOrderID)

                    .DeliveryAddressIDComboBox.Initialize(SCREENDATA.DeliveryAddressIDComboBox_CACHEITEM.Data, Address_SalesOrderDeliveryList.Fields.ADDRESSID, Address_SalesOrderDeliveryList.Fields.SHORTADDRESS)

                    .DeliveryAddressIDComboBox.SelectedValue = myFields.AddressID
                    _cfg.BusinessLogic.DeliveryAddressIDComboBox_SelectedValueChanged(sender, e)

                    _cfg.DataBinder.IsDirty = True
                    _cfg.BusinessLogic.DeliveryDetails_RefreshControlPermissions(UserInteractionType.Main, Nothing)
                Else
                    .DeliveryAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess
                End If
            End If
        End With
    End Sub
#End Region

#Region "ClientReceiptReconciliation"

    Public Sub CLIENTRECEIPTRECONCILIATION_ADDCLIENTRECEIPTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Records a client receipt against both the client and this order. This handler never
            ' calls Refresh; after a non-cancel result, the post-navigation hook receives the
            ' dialog's editor Fields.
            Dim myDialogResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.ClientReceipt.Editor.Configuration), New Screens.ClientReceipt.Editor.SpawnParameters() With {.ClientID = _cfg.Fields.ClientID, .SalesOrderID = _cfg.Fields.SalesOrderID})
            If Not myDialogResult.Result = Windows.Forms.DialogResult.Cancel Then
                Try
                    _cfg.CustomMethodResult = _cfg.CustomMethods.CLIENTRECEIPTRECONCILIATION_ADDCLIENTRECEIPTBUTTON_PostNav(sender, e, CType(myDialogResult.Fields, Screens.ClientReceipt.Editor.Fields))
                    ' The hook's message is shown whether or not the result reports Success, and
                    ' nothing else follows it here.
                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                Catch ex As Exception
                    ' A failing post-navigation hook is logged under this handler's name; the
                    ' saved receipt is not rolled back by this code.
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "CLIENTRECEIPTRECONCILIATION_ADDCLIENTRECEIPTBUTTON_Click")
                    Exit Sub
                End Try
            End If
        End With
    End Sub

    Public Sub CLIENTRECEIPTRECONCILIATION_ADDCLIENTPAYMENTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Same client and order IDs as the receipt button, plus IsPayment set True; the reload
            ' rule is the dirty-binder one rather than a post-navigation hook.
            Dim myDialogResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.ClientPayment.Editor.Configuration), New Screens.ClientPayment.Editor.SpawnParameters() With {.ClientID = _cfg.Fields.ClientID, .IsPayment = True, .SalesOrderID = _cfg.Fields.SalesOrderID})

            If Not _cfg.DataBinder.IsDirty Then
                If myDialogResult.Result <> Windows.Forms.DialogResult.Cancel OrElse myDialogResult.HasRowVersionValidation Then
                    ' Only Refresh if the binder ISN'T dirty and the user clicked the Ok button
                    ' In a child/parent screen scenario the user can't click the parent's ok button after cancelling a child, so a refresh is ok here
                    _cfg.Refresh()
                End If
            End If
        End With
    End Sub
#End Region

#End Region

#End Region

#Region "State Machine"
    ''' <summary>
    ''' Delegates straight to CancelSalesOrder; unlike the confirm button, no pre-navigation hook
    ''' runs in this handler.
    ''' </summary>
    Public Sub CancelSalesOrderButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            _cfg.BusinessLogic.CancelSalesOrder()
        End With
    End Sub

    ''' <summary>
    ''' The button serves two actions, confirm and reopen, and the one to run is chosen from the
    ''' order's state flags after the pre-navigation hook has passed.
    ''' </summary>
    Public Sub ConfirmSalesOrderButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Try
                ' A hook result without Success, or an exception from the hook, ends the click
                ' before any state change is attempted.
                _cfg.CustomMethodResult = _cfg.CustomMethods.CONFIRMSALESORDERBUTTON_PreNav(sender, e)
                If Not _cfg.CustomMethodResult.Success Then
                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                    Exit Sub
                End If
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "ConfirmSalesOrderButton_Click")
                Exit Sub
            End Try

            ' Each flag selects one action: IsNotConfirmed selects confirm and IsConfirmed selects
            ' reopen.
            Dim confirmSalesOrderSelected As Boolean = .IsNotConfirmed.Value
            Dim reOpenSalesOrderSelected As Boolean = .IsConfirmed.Value
            ' selectedCount is treated as the number of candidate actions. For example, an
            ' unconfirmed order gives True and False, a count of 1, and runs ConfirmSalesOrder.
            Dim selectedCount As Int32 = GeneralHelpers.BoolCount(confirmSalesOrderSelected, reOpenSalesOrderSelected)

            ' Exactly one action must be available. A count of 0 or above 1 is logged as a runtime
            ' error and shown to the user, and neither action runs.
            If selectedCount <> 1 Then
                Dim myMessage As String = String.Empty
                If selectedCount = 0 Then myMessage = "There is no valid action for this button"
                If selectedCount > 1 Then myMessage = "There is more than one valid action for this button"

                MainForm.LogScreenRuntimeError(myMessage, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrder\SalesOrder.Details\BusinessLogic.vb", "ConfirmSalesOrderButton_Click")
                MessageBoxHelper.ShowOK(myMessage, False)
                Exit Sub
            End If

            ' Once the count is known to be 1, only one branch can match; the ElseIf never runs
            ' both actions.
            If confirmSalesOrderSelected Then
                _cfg.BusinessLogic.ConfirmSalesOrder()
            ElseIf reOpenSalesOrderSelected Then
                _cfg.BusinessLogic.ReOpenSalesOrder()
            End If
        End With
    End Sub

#End Region

End Class
End Namespace
