' Moves a sales order between the editor's fields and the data layer. RefreshControls fills every
' field and list. It reads from SCREENDATA.CacheItem when SalesOrderID has a value, and from
' defaults and SpawnParameters for a new order. Each dependent list is loaded only after the value
' it is filtered by has been set. Main_PreSave gathers check messages, and Main_Save sends the
' field values back; a successful save writes the returned ID into SalesOrderID, so the next
' refresh treats the order as existing. All state is shared through the Configuration passed to
' the constructor.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace SalesOrder.Editor
Public Class DataBinder

    ''' <summary>
    ''' Holds the screen's Fields, the IsInitialised, IsAbortAndClose and HasRowVersionValidation
    ''' flags, SpawnParameters, CustomMethods and CustomMethodResult; every method here reads and
    ''' writes through it rather than keeping its own copies.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared by the constructor, at the end of a completed RefreshControls and after a successful
    ''' Main_Save; nothing in this class sets it to True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        Me.IsDirty = False
    End Sub

    Private Sub LoadScreenData()
    End Sub

    ''' <summary>
    ''' Rebinds every field and list. On the first call (IsInitialised False) all values are reset,
    ''' and a new order then takes its defaults. On later calls the values already in the fields are
    ''' kept, and the lists are reloaded around them. A ScreenDataException from any failed list
    ''' load stops the method part way through.
    ''' </summary>
    Public Sub RefreshControls()
        With _cfg.Fields

            ' Raised for the whole load and lowered in the Finally block, so it is reset on a
            ' normal end, on the abort exit and when an exception escapes.
            WFSV.IsSuppressEvents = True
            Try

            ' Clears values left from any earlier use of the fields. The agency flags get False
            ' rather than Nothing, so on a first load both HasValue checks before the sale
            ' location list pass.
            If Not _cfg.IsInitialised Then
                'Defaults etc go here

                .ClientPORef = Nothing
                .DefaultDiscPercent = Nothing
                .DeliveryExcVat = Nothing
                .DeliveryIncVAT = Nothing
                .InvoiceAddressID = Nothing
                .InvoiceDueDate = Nothing
                .SalesOrderID = Nothing
                .WooCommerceID = Nothing
                .WooCommerceNo = Nothing
                .ClientID = Nothing
                .SaleByUIDComboBox.SelectedValue = Nothing
                .StockTypeIDComboBox.SelectedValue = Nothing
                .SellingClientID = Nothing
                .IsNotWWAgency = False
                .IsWWAgency = False
                .DeliveryLocationIDComboBox.SelectedValue = Nothing
                .DispatchLocationIDComboBox.SelectedValue = Nothing
                .OrderContactIDComboBox.SelectedValue = Nothing
                .SaleLocationIDComboBox.SelectedValue = Nothing

            End If

            LoadScreenData()

            ' The abort path leaves before any list is loaded, and it skips the IsDirty reset at
            ' the end of the method.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' The fields below follow one pattern: an existing order reads its saved value from
            ' SCREENDATA.CacheItem, and a new order on its first load takes a default. For
            ' example, with SalesOrderID Nothing and IsInitialised False, DeliveryExcVat and
            ' DeliveryIncVAT become 0 and ClientID comes from SpawnParameters. With IsInitialised
            ' True the value already in the field stays. Fields with no default line, such as
            ' ClientPORef, keep the Nothing set by the reset.
            If .SalesOrderID.HasValue Then .ClientPORef = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.SalesOrder_Editor.Fields.CLIENTPOREF, True)
            If .SalesOrderID.HasValue Then .DefaultDiscPercent = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.SalesOrder_Editor.Fields.DEFAULTDISCPERCENT, True)
            If .SalesOrderID.HasValue Then .DeliveryExcVat = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.SalesOrder_Editor.Fields.DELIVERYEXCVAT, True)
            If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then .DeliveryExcVat = 0
            If .SalesOrderID.HasValue Then .DeliveryIncVAT = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.SalesOrder_Editor.Fields.DELIVERYINCVAT, True)
            If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then .DeliveryIncVAT = 0
            If .SalesOrderID.HasValue Then .InvoiceAddressID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrder_Editor.Fields.INVOICEADDRESSID, True)
            If .SalesOrderID.HasValue Then .InvoiceDueDate = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(QUAVIRA.Common.DAL.Silos.SalesOrder_Editor.Fields.INVOICEDUEDATE, True)
            If .SalesOrderID.HasValue Then .WooCommerceID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrder_Editor.Fields.WOOCOMMERCEID, True)
            If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then .WooCommerceID = _cfg.SpawnParameters.WooCommerceID
            If .SalesOrderID.HasValue Then .WooCommerceNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrder_Editor.Fields.WOOCOMMERCENO, True)
            If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then .WooCommerceNo = _cfg.SpawnParameters.WooCommerceNo
            If .SalesOrderID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrder_Editor.Fields.CLIENTID, True)
            If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then .ClientID = _cfg.SpawnParameters.ClientID

            ' For a new order with a client already set, the client selector's custom handler is
            ' run directly with Nothing as its event args. Its result replaces CustomMethodResult,
            ' and any user message is shown at once.
            If Not .SalesOrderID.HasValue Then
                If .ClientID IsNot Nothing Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.ClientIDSelector_TextChanged(.ClientIDSelector, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            End If

            ' Needs ClientID to be final, so it runs after the client lines above.
            ClientIDSelector_SetDisplayValue()
            ' The second argument is True only for a new order, the same test passed to the later
            ' list loads. A failed load throws, which stops the refresh before the remaining lists
            ' are bound.
            SCREENDATA.SaleByUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(False, .SalesOrderID Is Nothing)
            If Not SCREENDATA.SaleByUIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SaleByUIDComboBox_CACHEITEM, False, False)
            .SaleByUIDComboBox.Initialize(SCREENDATA.SaleByUIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, QUAVIRA.Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)
            If .SalesOrderID.HasValue Then .SaleByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrder_Editor.Fields.SALEBYUID, True)
            SCREENDATA.StockTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.StockType.Get(True, True, False, Nothing, True, False)
            If Not SCREENDATA.StockTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StockTypeIDComboBox_CACHEITEM, False, False)
            .StockTypeIDComboBox.Initialize(SCREENDATA.StockTypeIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.StockType.Fields.STOCKTYPEID, QUAVIRA.Common.DAL.Silos.StockType.Fields.STOCKTYPENAME)
            If .SalesOrderID.HasValue Then .StockTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrder_Editor.Fields.STOCKTYPEID, True)
            ' A new order on its first load preselects stock type 1. This selection, or the saved
            ' one, decides whether the delivery and dispatch location lists below are loaded.
            If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then .StockTypeIDComboBox.SelectedValue = 1

            ' Same direct handler call as for the client, run only when a new order has a stock
            ' type selected.
            If Not .SalesOrderID.HasValue Then
                If .StockTypeIDComboBox.SelectedValue IsNot Nothing Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.StockTypeIDComboBox_SelectedValueChanged(.StockTypeIDComboBox, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            End If

            SellingClientIDSelector_SetDisplayValue()
            ' A new order takes both agency flags from the selected client's record; with no
            ' client, the flags keep their current values.
            If .SalesOrderID.HasValue Then .IsNotWWAgency = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.SalesOrder_Editor.Fields.ISNOTWWAGENCY, True)
            If Not .SalesOrderID.HasValue AndAlso .ClientID IsNot Nothing Then .IsNotWWAgency = CType(RENNONOR.DataLayer.Client_SimpleList.Get(.ClientID, False), QUAVIRA.Common.DAL.Framework.CacheItem).GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Client_SimpleList.Fields.ISNOTWWAGENCY, True)
            If .SalesOrderID.HasValue Then .IsWWAgency = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.SalesOrder_Editor.Fields.ISWWAGENCY, True)
            If Not .SalesOrderID.HasValue AndAlso .ClientID IsNot Nothing Then .IsWWAgency = CType(RENNONOR.DataLayer.Client_SimpleList.Get(.ClientID, False), QUAVIRA.Common.DAL.Framework.CacheItem).GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.Client_SimpleList.Fields.ISWWAGENCY, True)

            ' Delivery locations are filtered by the stock type chosen above. With no stock type,
            ' the list is not loaded and the dependency permission is set to Allow instead of
            ' Deny.
            If .StockTypeIDComboBox.SelectedValue IsNot Nothing Then
                .DeliveryLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Deny
                SCREENDATA.DeliveryLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_ByStockType.Get(False, .StockTypeIDComboBox.SelectedValue, .SalesOrderID Is Nothing, True)
                If Not SCREENDATA.DeliveryLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DeliveryLocationIDComboBox_CACHEITEM, False, False)
                .DeliveryLocationIDComboBox.Initialize(SCREENDATA.DeliveryLocationIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Location_ByStockType.Fields.LOCATIONID, QUAVIRA.Common.DAL.Silos.Location_ByStockType.Fields.LOCATIONNAME)
            Else
                .DeliveryLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allow
            End If
            ' The saved value is applied whether or not the list was loaded in the branch above.
            If .SalesOrderID.HasValue Then .DeliveryLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrder_Editor.Fields.DELIVERYLOCATIONID, True)

            ' Loads the same stock-type location list again, through a separate call and into its
            ' own cache item from the delivery list.
            If .StockTypeIDComboBox.SelectedValue IsNot Nothing Then
                .DispatchLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Deny
                SCREENDATA.DispatchLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_ByStockType.Get(False, .StockTypeIDComboBox.SelectedValue, .SalesOrderID Is Nothing, True)
                If Not SCREENDATA.DispatchLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DispatchLocationIDComboBox_CACHEITEM, False, False)
                .DispatchLocationIDComboBox.Initialize(SCREENDATA.DispatchLocationIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Location_ByStockType.Fields.LOCATIONID, QUAVIRA.Common.DAL.Silos.Location_ByStockType.Fields.LOCATIONNAME)
            Else
                .DispatchLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allow
            End If
            If .SalesOrderID.HasValue Then .DispatchLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrder_Editor.Fields.DISPATCHLOCATIONID, True)
            ' A new order's first load takes its dispatch location from SpawnParameters. The
            ' handler below then runs only if that left a value selected.
            If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then .DispatchLocationIDComboBox.SelectedValue = _cfg.SpawnParameters.DispatchLocationID

            If Not .SalesOrderID.HasValue Then
                If .DispatchLocationIDComboBox.SelectedValue IsNot Nothing Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.DispatchLocationIDComboBox_SelectedValueChanged(.DispatchLocationIDComboBox, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            End If

            ' Contacts depend on ClientID, which for a new order may have come from
            ' SpawnParameters above.
            If .ClientID IsNot Nothing Then
                .OrderContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Deny
                SCREENDATA.OrderContactIDComboBox_CACHEITEM = RENNONOR.DataLayer.Contact_SimpleList.Get(.ClientID, .SalesOrderID Is Nothing, False)
                If Not SCREENDATA.OrderContactIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.OrderContactIDComboBox_CACHEITEM, False, False)
                .OrderContactIDComboBox.Initialize(SCREENDATA.OrderContactIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Contact_SimpleList.Fields.CONTACTID, QUAVIRA.Common.DAL.Silos.Contact_SimpleList.Fields.CONTACTNAMEANDEMAIL)
            Else
                .OrderContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allow
            End If
            If .SalesOrderID.HasValue Then .OrderContactIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrder_Editor.Fields.ORDERCONTACTID, True)
            ' A new order with a client preselects that client's default contact. This read passes
            ' False where the other single-value reads pass True.
            If Not .SalesOrderID.HasValue AndAlso .ClientID IsNot Nothing Then .OrderContactIDComboBox.SelectedValue = CType(RENNONOR.DataLayer.Contact_ClientDefault.Get(.ClientID), QUAVIRA.Common.DAL.Framework.CacheItem).GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Contact_ClientDefault.Fields.CONTACTID, False)

            ' Uses And, so both HasValue checks are evaluated. Both flags must have values because
            ' they are passed to the location query.
            If .IsNotWWAgency.HasValue And .IsWWAgency.HasValue Then
                .SaleLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Deny
                SCREENDATA.SaleLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(.SalesOrderID Is Nothing, False, True, .IsNotWWAgency.Value, .IsWWAgency.Value, False, True, False)
                If Not SCREENDATA.SaleLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SaleLocationIDComboBox_CACHEITEM, False, False)
                .SaleLocationIDComboBox.Initialize(SCREENDATA.SaleLocationIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONID, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONNAME)
            Else
                .SaleLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allow
            End If
            If .SalesOrderID.HasValue Then .SaleLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.SalesOrder_Editor.Fields.SALELOCATIONID, True)
            ' As with dispatch, a new order's first load takes the sale location from
            ' SpawnParameters, and the handler below runs only when a value ends up selected.
            If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then .SaleLocationIDComboBox.SelectedValue = _cfg.SpawnParameters.SaleLocationID

            If Not .SalesOrderID.HasValue Then
                If .SaleLocationIDComboBox.SelectedValue IsNot Nothing Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.SaleLocationIDComboBox_SelectedValueChanged(.SaleLocationIDComboBox, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            End If

            Finally
            ' Also runs after the abort exit and before any exception leaves the method.
            WFSV.IsSuppressEvents = False
            End Try

            ' Reached only when the load finished without an abort or an exception.
            Me.IsDirty = False
        End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' Shows the client's name in the selector by looking the client up by ClientID and taking
    ''' CLIENTNAME from the first row. With no client, or a search with no rows, the display is
    ''' cleared. A failed search throws ScreenDataException.
    ''' </summary>
    Public Sub ClientIDSelector_SetDisplayValue()
        With _cfg.Fields
            If .ClientID IsNot Nothing Then
                Dim searchResult = RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, Nothing, False, False, False, False, Nothing)
                If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
                Dim dt = searchResult.Data
                If QUAVIRA.Common.Helpers.GeneralHelpers.IsNotEmpty(dt) Then
                    .ClientIDSelector.Value = dt.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString()
                Else
                    .ClientIDSelector.Value = Nothing
                End If
            Else
                .ClientIDSelector.Value = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same lookup and outcomes as ClientIDSelector_SetDisplayValue, driven by SellingClientID and
    ''' writing to SellingClientIDSelector.
    ''' </summary>
    Public Sub SellingClientIDSelector_SetDisplayValue()
        With _cfg.Fields
            If .SellingClientID IsNot Nothing Then
                Dim searchResult = RENNONOR.DataLayer.Client_Search.Get(Nothing, .SellingClientID, Nothing, False, False, False, False, Nothing)
                If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
                Dim dt = searchResult.Data
                If QUAVIRA.Common.Helpers.GeneralHelpers.IsNotEmpty(dt) Then
                    .SellingClientIDSelector.Value = dt.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString()
                Else
                    .SellingClientIDSelector.Value = Nothing
                End If
            Else
                .SellingClientIDSelector.Value = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Collects check messages in errorList and shows them joined by newlines in one message box.
    ''' Returns True only when the list is empty.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim errorList As New List(Of String)

            If errorList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorList), False)

            Return errorList.Count = 0
        End With
    End Function

    ''' <summary>
    ''' Sends every field in the data layer's parameter order; SalesOrderID is Nothing for a new
    ''' order. On success, the returned ID becomes SalesOrderID and IsDirty is cleared. On failure,
    ''' IsDirty is left as it was, only non-validation errors are logged, and the user message is
    ''' always shown.
    ''' </summary>
    Public Function Main_Save() As Boolean
        With _cfg.Fields
            Dim ret = RENNONOR.DataLayer.SalesOrder.Save(.ClientID, .DefaultDiscPercent, .DeliveryExcVat, .DeliveryLocationIDComboBox.SelectedValue, .DispatchLocationIDComboBox.SelectedValue, .InvoiceDueDate, .SaleByUIDComboBox.SelectedValue, .SaleLocationIDComboBox.SelectedValue, .SalesOrderID, .SellingClientID, .StockTypeIDComboBox.SelectedValue, .WooCommerceID, .WooCommerceNo, .DeliveryIncVAT, .ClientPORef, .InvoiceAddressID, .OrderContactIDComboBox.SelectedValue)
            If ret.Success Then
                .SalesOrderID = ret.ReturnValue
                Me.IsDirty = False
            Else
                If ret.IsNotValidation Then MainForm.LogScreenProcResultError(ret)
                MessageBoxHelper.ShowOK(ret.UserErrorMessage(Nothing, Nothing), False)
            End If
            ' Copied whatever the outcome, so code reading _cfg after the save can tell whether a
            ' row version check was involved.
            _cfg.HasRowVersionValidation = ret.HasRowVersionValidation
            Return ret.Success
        End With
    End Function

End Class
End Namespace
