' Loads one sales order into the editor's fields and controls, fills its lookup lists, and checks
' it before saving. RefreshControls drives everything: on the first pass it clears every field and
' takes the order id from the spawn parameters, LoadScreenData fetches that order into SCREENDATA,
' and values are then copied from that cache item into fields and controls. Lookup combo boxes are
' reloaded on each refresh, and custom methods run only for a new order, with no id. The
' Configuration passed to the constructor holds all field state. IsDirty is cleared after a
' completed refresh.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace SalesOrder_Process.Editor

    ''' <summary>
    ''' Binds the editor's Configuration fields to data from the data layer and holds no screen data
    ''' itself; the loaded cache items live in SCREENDATA.
    ''' </summary>
    Public Class DataBinder

        ''' <summary>
        ''' Shared with the rest of the editor, so every value written here through Fields is seen
        ''' by the other code that reads the same Configuration.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Cleared at construction and again at the end of each refresh that runs to completion, so
        ''' later edits are the only thing that can set it.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        ''' <summary>
        ''' Only stores the configuration; nothing is loaded until RefreshControls is called.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

#Region "Populate Data Methods (Generated)"

        ''' <summary>
        ''' Precondition: the order id is already set. With an id, anything but a successful
        ''' single-row result throws, so later reads of SCREENDATA.CacheItem can assume exactly one
        ''' row; without an id the cache item is set to Nothing and must not be read.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .SalesOrderID.HasValue Then
                    ' The id comes from the Fields block, which RefreshControls fills from the
                    ' spawn parameters on the first pass before calling this.
                    Dim cacheItem As CacheItem = RENNONOR.DataLayer.SalesOrder_Editor.Get(.SalesOrderID)
                    If cacheItem.Success = False Then
                        Throw New ScreenDataException(cacheItem, False, False)
                    ElseIf cacheItem.IsSingleRow = False Then
                        ' The second argument is True only here, where the fetch succeeded but did
                        ' not return exactly one row, so the exception can tell that case apart
                        ' from a failed fetch.
                        Throw New ScreenDataException(cacheItem, True, False)
                    End If
                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Each call reloads the order and the lookup lists; the block that clears fields runs only
        ''' while the configuration is not initialised, so later calls keep values the user has set
        ''' on fields that are not read back from the cache.
        ''' </summary>
        Public Sub RefreshControls()
            With _cfg.Fields
                ' Raised for the whole refresh and lowered in the Finally block, so it is cleared
                ' even when a ScreenDataException escapes.
                WFSV.IsSuppressEvents = True
                Try
                ' Runs only on the first pass. Every field and control is cleared first, and only
                ' then is the order id copied from the spawn parameters, so the id set here
                ' decides whether LoadScreenData fetches an order.
                If Not _cfg.IsInitialised Then
                    'Business logic -- set field initial values from spawn parameters.

                    .ClientID = Nothing
                    .ClientInvoiceSummaryID = Nothing
                    .ClientName = Nothing
                    .ClientTypeID = Nothing
                    .CompositeDeliveryCost = Nothing
                    .HasCreditLineItem = False
                    .HasGiftVoucher = False
                    .HasLineItem = False
                    .HasSalesOrderLineItem = False
                    .IsConfirmed = False
                    .IsDutyOnly = False
                    .IsDutyPaidDispatchFromBond = False
                    .IsFullyDispatched = False
                    .IsFullyPaid = False
                    .OrderContactID = Nothing
                    .ParentClientTypeID = Nothing
                    .RemoteServerID = Nothing
                    .SaleLocationTypeID = Nothing
                    .SalesOrderID = Nothing
                    .SalesOrderNoText = Nothing
                    .StockTypeID = Nothing
                    .TotalReceiptAmt = Nothing


                    .DeliveryMethodNameTextBox.Value = Nothing
                    .OutstandingReceiptAmtTextBox.Value = Nothing
                    .CommTypeIDComboBox.SelectedValue = Nothing
                    .IsAddToClientInvoiceSummaryCheckBox.IsChecked = False
                    .IsGiftFormatCheckBox.IsChecked = False
                    .IsMarkAllItemsAsDispatchedCheckBox.IsChecked = False
                    .IsPrintDispatchNoteCheckBox.IsChecked = False
                    .IsPrintEmailInvoiceCheckBox.IsChecked = False
                    .IsPrintEmailTastingNotesCheckBox.IsChecked = False
                    .PaymentMethodComboBox.SelectedValue = Nothing
                    .TastingNotesContactIDComboBox.SelectedValue = Nothing
                    .TastingNotesContactEmailAddress = Nothing
                    .TastingNotesContactName = Nothing
                    ' Must stay after the clearing lines, since the order id is also cleared a few
                    ' lines above.
                    .SalesOrderID = _cfg.SpawnParameters.SalesOrderID
                End If

                'Make database calls to retrieve the data.
                LoadScreenData()

                ' Checked after the data load; this exit skips the copying below and also the
                ' IsDirty reset at the end, so IsDirty keeps its previous value on this path.
                If _cfg.IsAbortAndClose Then
                    'User has chosen to close as part of initialisation.
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                'Populate controls with data (if present).
                If .SalesOrderID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SalesOrder_Editor.Fields.CLIENTID, True)
                ' Each cache read is guarded by the order id, which guarantees
                ' SCREENDATA.CacheItem is the single-row item and never Nothing when it is read.
                If .SalesOrderID.HasValue Then .ClientInvoiceSummaryID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SalesOrder_Editor.Fields.CLIENTINVOICESUMMARYID, True)
                If .SalesOrderID.HasValue Then .ClientName = SCREENDATA.CacheItem.GetSingleValue(Of String)(SalesOrder_Editor.Fields.CLIENTNAME, True)
                If .SalesOrderID.HasValue Then .ClientTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SalesOrder_Editor.Fields.CLIENTTYPEID, True)
                If .SalesOrderID.HasValue Then .CompositeDeliveryCost = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(SalesOrder_Editor.Fields.COMPOSITEDELIVERYCOST, True)
                If .SalesOrderID.HasValue Then .HasCreditLineItem = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(SalesOrder_Editor.Fields.HASCREDITLINEITEM, True)
                ' With no order id and not yet initialised, the flag is forced to False; on later
                ' refreshes without an id it keeps whatever value it already has.
                If Not .SalesOrderID.HasValue Then If Not _cfg.IsInitialised Then .HasCreditLineItem = False
                If .SalesOrderID.HasValue Then .HasGiftVoucher = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(SalesOrder_Editor.Fields.HASGIFTVOUCHER, True)
                If Not .SalesOrderID.HasValue Then If Not _cfg.IsInitialised Then .HasGiftVoucher = False
                If .SalesOrderID.HasValue Then .HasLineItem = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(SalesOrder_Editor.Fields.HASLINEITEM, True)
                If Not .SalesOrderID.HasValue Then If Not _cfg.IsInitialised Then .HasLineItem = False
                If .SalesOrderID.HasValue Then .HasSalesOrderLineItem = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(SalesOrder_Editor.Fields.HASSALESORDERLINEITEM, True)
                If Not .SalesOrderID.HasValue Then If Not _cfg.IsInitialised Then .HasSalesOrderLineItem = False
                If .SalesOrderID.HasValue Then .IsConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(SalesOrder_Editor.Fields.ISCONFIRMED, True)
                If Not .SalesOrderID.HasValue Then If Not _cfg.IsInitialised Then .IsConfirmed = False
                If .SalesOrderID.HasValue Then .IsDutyOnly = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(SalesOrder_Editor.Fields.ISDUTYONLY, True)
                If Not .SalesOrderID.HasValue Then If Not _cfg.IsInitialised Then .IsDutyOnly = False
                If .SalesOrderID.HasValue Then .IsDutyPaidDispatchFromBond = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(SalesOrder_Editor.Fields.ISDUTYPAIDDISPATCHFROMBOND, True)
                If Not .SalesOrderID.HasValue Then If Not _cfg.IsInitialised Then .IsDutyPaidDispatchFromBond = False
                If .SalesOrderID.HasValue Then .IsFullyDispatched = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(SalesOrder_Editor.Fields.ISFULLYDISPATCHED, True)
                If Not .SalesOrderID.HasValue Then If Not _cfg.IsInitialised Then .IsFullyDispatched = False
                If .SalesOrderID.HasValue Then .IsFullyPaid = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(SalesOrder_Editor.Fields.ISFULLYPAID, True)
                If Not .SalesOrderID.HasValue Then If Not _cfg.IsInitialised Then .IsFullyPaid = False
                If .SalesOrderID.HasValue Then .OrderContactID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SalesOrder_Editor.Fields.ORDERCONTACTID, True)
                ' These id fields have no branch for a missing order, so for a new order they keep
                ' the Nothing set on the first pass.
                If .SalesOrderID.HasValue Then .ParentClientTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SalesOrder_Editor.Fields.PARENTCLIENTTYPEID, True)
                If .SalesOrderID.HasValue Then .RemoteServerID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SalesOrder_Editor.Fields.REMOTESERVERID, True)
                If .SalesOrderID.HasValue Then .SaleLocationTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SalesOrder_Editor.Fields.SALELOCATIONTYPEID, True)
                If .SalesOrderID.HasValue Then .SalesOrderNoText = SCREENDATA.CacheItem.GetSingleValue(Of String)(SalesOrder_Editor.Fields.SALESORDERNOTEXT, True)
                If .SalesOrderID.HasValue Then .StockTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SalesOrder_Editor.Fields.STOCKTYPEID, True)
                If .SalesOrderID.HasValue Then .TotalReceiptAmt = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(SalesOrder_Editor.Fields.TOTALRECEIPTAMT, True)


                ' Only these two controls get values from the order row; the other controls are
                ' reset or left for the user.
                If .SalesOrderID.HasValue Then .DeliveryMethodNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(SalesOrder_Editor.Fields.DELIVERYMETHODNAME, True)
                If .SalesOrderID.HasValue Then .OutstandingReceiptAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(SalesOrder_Editor.Fields.OUTSTANDINGRECEIPTAMT, True)

                ' Reloaded on every refresh rather than cached, so a failed load stops the refresh
                ' with an exception even if the list loaded before.
                SCREENDATA.CommTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.CommType.Get()
                If SCREENDATA.CommTypeIDComboBox_CACHEITEM.Success = False Then
                    Throw New ScreenDataException(SCREENDATA.CommTypeIDComboBox_CACHEITEM, False, False)
                End If
                .CommTypeIDComboBox.Initialize(SCREENDATA.CommTypeIDComboBox_CACHEITEM.Data, CommType.Fields.COMMTYPEID, CommType.Fields.COMMTYPENAME)
                ' On the first pass the checkbox is reset to False whether or not an order id
                ' exists; on later passes it is left as the user set it.
                If .SalesOrderID.HasValue Then If Not _cfg.IsInitialised Then .IsAddToClientInvoiceSummaryCheckBox.IsChecked = False
                If Not .SalesOrderID.HasValue Then If Not _cfg.IsInitialised Then .IsAddToClientInvoiceSummaryCheckBox.IsChecked = False
                ' For a new order the save button state is recomputed. Because the first pass sets
                ' IsChecked to False, HasValue is True and the call runs on first load; any user
                ' message from the custom method is shown in an OK box.
                If Not .SalesOrderID.HasValue Then
                    If .IsAddToClientInvoiceSummaryCheckBox.IsChecked.HasValue Then
                        _cfg.CustomMethodResult = _cfg.CustomMethods.SetSaveButtonState(.IsAddToClientInvoiceSummaryCheckBox, Nothing)
                        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                End If
                ' Same reset as the checkbox above: False on the first pass for both new and
                ' existing orders.
                If .SalesOrderID.HasValue Then If Not _cfg.IsInitialised Then .IsGiftFormatCheckBox.IsChecked = False
                If Not .SalesOrderID.HasValue Then If Not _cfg.IsInitialised Then .IsGiftFormatCheckBox.IsChecked = False
                ' Runs the same save-button check for this checkbox, only for a new order and only
                ' when the checkbox holds a value.
                If Not .SalesOrderID.HasValue Then
                    If .IsGiftFormatCheckBox.IsChecked.HasValue Then
                        _cfg.CustomMethodResult = _cfg.CustomMethods.SetSaveButtonState(.IsGiftFormatCheckBox, Nothing)
                        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                End If
                ' Reset to False only on the first pass; existing and new orders are treated alike
                ' here.
                If .SalesOrderID.HasValue Then If Not _cfg.IsInitialised Then .IsMarkAllItemsAsDispatchedCheckBox.IsChecked = False
                If Not .SalesOrderID.HasValue Then If Not _cfg.IsInitialised Then .IsMarkAllItemsAsDispatchedCheckBox.IsChecked = False
                ' New orders only: recompute the save button state from this checkbox and show any
                ' message it returns.
                If Not .SalesOrderID.HasValue Then
                    If .IsMarkAllItemsAsDispatchedCheckBox.IsChecked.HasValue Then
                        _cfg.CustomMethodResult = _cfg.CustomMethods.SetSaveButtonState(.IsMarkAllItemsAsDispatchedCheckBox, Nothing)
                        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                End If
                ' Reset to False on the first pass regardless of the order id.
                If .SalesOrderID.HasValue Then If Not _cfg.IsInitialised Then .IsPrintDispatchNoteCheckBox.IsChecked = False
                If Not .SalesOrderID.HasValue Then If Not _cfg.IsInitialised Then .IsPrintDispatchNoteCheckBox.IsChecked = False
                ' New orders only, guarded by the checkbox holding a value.
                If Not .SalesOrderID.HasValue Then
                    If .IsPrintDispatchNoteCheckBox.IsChecked.HasValue Then
                        _cfg.CustomMethodResult = _cfg.CustomMethods.SetSaveButtonState(.IsPrintDispatchNoteCheckBox, Nothing)
                        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                End If
                ' Reset to False on the first pass regardless of the order id.
                If .SalesOrderID.HasValue Then If Not _cfg.IsInitialised Then .IsPrintEmailInvoiceCheckBox.IsChecked = False
                If Not .SalesOrderID.HasValue Then If Not _cfg.IsInitialised Then .IsPrintEmailInvoiceCheckBox.IsChecked = False
                ' New orders only; the custom method result is stored on the configuration and
                ' overwritten by each later call.
                If Not .SalesOrderID.HasValue Then
                    If .IsPrintEmailInvoiceCheckBox.IsChecked.HasValue Then
                        _cfg.CustomMethodResult = _cfg.CustomMethods.SetSaveButtonState(.IsPrintEmailInvoiceCheckBox, Nothing)
                        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                End If
                ' Reset to False on the first pass regardless of the order id.
                If .SalesOrderID.HasValue Then If Not _cfg.IsInitialised Then .IsPrintEmailTastingNotesCheckBox.IsChecked = False
                If Not .SalesOrderID.HasValue Then If Not _cfg.IsInitialised Then .IsPrintEmailTastingNotesCheckBox.IsChecked = False
                ' New orders only, with the same guard and message handling as the other
                ' checkboxes.
                If Not .SalesOrderID.HasValue Then
                    If .IsPrintEmailTastingNotesCheckBox.IsChecked.HasValue Then
                        _cfg.CustomMethodResult = _cfg.CustomMethods.SetSaveButtonState(.IsPrintEmailTastingNotesCheckBox, Nothing)
                        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                End If


                ' Reloaded on every refresh; a failed load throws before the combo box is
                ' initialised.
                SCREENDATA.PaymentMethodComboBox_CACHEITEM = RENNONOR.DataLayer.PaymentMethod.Get(False, False, True)
                If SCREENDATA.PaymentMethodComboBox_CACHEITEM.Success = False Then
                    Throw New ScreenDataException(SCREENDATA.PaymentMethodComboBox_CACHEITEM, False, False)
                End If
                ' The selected value was cleared on the first pass, so the check below only fires
                ' for a new order when a value was selected since.
                .PaymentMethodComboBox.Initialize(SCREENDATA.PaymentMethodComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.PaymentMethod.Fields.PAYMENTMETHODID, QUAVIRA.Common.DAL.Silos.PaymentMethod.Fields.PAYMENTMETHODNAME)
                ' The value-changed handler runs before the save button state is recomputed, so
                ' that the state can reflect what the handler changed; each may show its own
                ' message.
                If Not .SalesOrderID.HasValue Then
                    If .PaymentMethodComboBox.SelectedValue.HasValue Then
                        _cfg.CustomMethodResult = _cfg.CustomMethods.PaymentMethodComboBox_SelectedValueChanged(.PaymentMethodComboBox, Nothing)
                        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        _cfg.CustomMethodResult = _cfg.CustomMethods.SetSaveButtonState(.PaymentMethodComboBox, Nothing)
                        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    End If
                End If

                ' The tasting notes list depends on the client. A new order never gets a client id
                ' from this method, because ClientID is cleared on the first pass and only read
                ' back when an order id exists, so on first load of a new order the combo box is
                ' made non-editable and its list is not loaded.
                If .ClientID.HasValue Then
                    'Configures control to load values using values from another control.
                    .TastingNotesContactIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleAndEditable

                    ' The second argument is True exactly when there is no order id; a failed load
                    ' throws before the combo box is touched.
                    SCREENDATA.TastingNotesContactIDComboBox_CACHEITEM = RENNONOR.DataLayer.Contact_SimpleList.Get(.ClientID, Not .SalesOrderID.HasValue, False)
                    If SCREENDATA.TastingNotesContactIDComboBox_CACHEITEM.Success = False Then
                        Throw New ScreenDataException(SCREENDATA.TastingNotesContactIDComboBox_CACHEITEM, False, False)
                    End If
                    .TastingNotesContactIDComboBox.Initialize(SCREENDATA.TastingNotesContactIDComboBox_CACHEITEM.Data, Contact_SimpleList.Fields.CONTACTID, Contact_SimpleList.Fields.CONTACTNAMEANDEMAIL)
                Else
                    ' The list is not reloaded or cleared in this branch, so it keeps whatever
                    ' data it was last initialised with.
                    .TastingNotesContactIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.NonEditable

                End If

                ' On the first pass the tasting notes contact defaults to the order contact. For a
                ' new order that contact id is Nothing, so the selection is Nothing and the
                ' lookups below are skipped.
                If .SalesOrderID.HasValue Then If Not _cfg.IsInitialised Then .TastingNotesContactIDComboBox.SelectedValue = _cfg.Fields.OrderContactID
                If Not .SalesOrderID.HasValue Then If Not _cfg.IsInitialised Then .TastingNotesContactIDComboBox.SelectedValue = _cfg.Fields.OrderContactID
                ' For a new order with a selected contact, the contact's email address is read
                ' from a separate contact fetch; the result is cast to CacheItem before the single
                ' value is taken.
                If Not .SalesOrderID.HasValue Then
                    If .TastingNotesContactIDComboBox.SelectedValue.HasValue Then
                        .TastingNotesContactEmailAddress = DirectCast(RENNONOR.DataLayer.Contact.Get(Nothing, .TastingNotesContactIDComboBox.SelectedValue, False, Nothing), CacheItem).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Contact.Fields.EMAILADDRESS, True)
                    End If
                End If
                ' The contact name is read through a second fetch for the same contact id, using
                ' the short name field.
                If Not .SalesOrderID.HasValue Then
                    If .TastingNotesContactIDComboBox.SelectedValue.HasValue Then
                        .TastingNotesContactName = DirectCast(RENNONOR.DataLayer.Contact.Get(Nothing, .TastingNotesContactIDComboBox.SelectedValue, False, Nothing), CacheItem).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Contact.Fields.CONTACTSHORTNAME, True)
                    End If
                End If

                Finally
                ' Runs on every path out of the Try, including the early abort exit and any thrown
                ' ScreenDataException.
                WFSV.IsSuppressEvents = False
                End Try
                ' Reached only when the refresh completes, so values written by this method itself
                ' never leave the editor marked dirty.
                Me.IsDirty = False
            End With
        End Sub

#End Region

        Public Sub SetControlInitialValues()
        End Sub

        ''' <summary>
        ''' Shows the order number text, which is Nothing for a new order, since that field is only
        ''' read back when an order id exists.
        ''' </summary>
        Public Function GetScreenSubTitle() As String
            Return _cfg.Fields.SalesOrderNoText
        End Function

        ''' <summary>
        ''' Returns True exactly when no messages were gathered; any messages are joined with
        ''' newlines and shown together in one OK box.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim errMessage As New List(Of String)

                If errMessage.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errMessage), False)
                Return errMessage.Count = 0
            End With
        End Function

    End Class

End Namespace
