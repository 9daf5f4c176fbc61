' Fills the purchase order editor's controls and tracks whether the form has been edited. For a
' saved record it reads values from the cached record, and for a new order it uses spawn
' parameters or fixed defaults. RefreshControls is the main path: it suppresses events, blanks the
' controls before the first load, then sets each field in a set order. That order matters because
' later lookups filter on earlier values: delivery locations on stock type and in-bond, and
' supplier quotes on currency, stock type and supplier. Shared state lives in the Configuration
' passed to the constructor and in the global SCREENDATA cache.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls

Namespace PurchaseOrder.Editor
Public Class DataBinder

#Region " Fields "

    ''' <summary>
    ''' Holds the Fields, SpawnParameters, IsInitialised and IsAbortAndClose flags and
    ''' CustomMethods, and every method reads and writes controls through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region " Properties "

    ''' <summary>
    ''' Has the form data been modified?
    ''' </summary>
    Public Property IsDirty As Boolean = False

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Nothing is loaded here; controls are only populated once RefreshControls is called.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)

        _cfg = configuration
        IsDirty = False

    End Sub


#End Region

#Region " Commands "


    Private Sub LoadScreenData()
    End Sub

#End Region

#Region " Functions "


#End Region

#Region " Screen Functions "

    ''' <summary>
    ''' Each field follows the same pattern. A loaded order (PurchaseOrderID has a value) takes its
    ''' value from SCREENDATA.CacheItem. A new order before initialisation takes a spawn parameter
    ''' or default. A new order after initialisation keeps whatever the user entered.
    ''' </summary>
    Public Sub RefreshControls()

        Dim fields = _cfg.Fields

        ' Programmatic assignments below run with events suppressed; the Finally block turns
        ' suppression off again even when a lookup throws.
        Settings.WFSV.IsSuppressEvents = True
        Try

        ' Before initialisation every control is blanked, so the branches below start from empty
        ' values.
        If Not _cfg.IsInitialised Then

            fields.PurchaseOrderID = Nothing
            fields.InBondDeliveryCheckBox.IsChecked = False
            fields.PurchaseByUIDComboBox.SelectedValue = Nothing
            fields.ScheduledDeliveryDateDatePicker.Value = Nothing
            fields.StockTypeIDComboBox.SelectedValue = Nothing
            fields.SupplierID = Nothing
            fields.GenerateItemsCheckBox.IsChecked = False
            fields.CurrencyID = Nothing
            fields.CurrencyCodeTextBox.Value = Nothing
            fields.DeliveryLocationIDComboBox.SelectedValue = Nothing
            fields.ExchangeRate = Nothing
            fields.SupplierQuoteIDComboBox.SelectedValue = Nothing

        End If

        ' Runs after the reset and before IsAbortAndClose is checked, so it can set that flag.
        LoadScreenData()

        ' Finally also runs on this Exit Sub; IsDirty is left unchanged on this path.
        If _cfg.IsAbortAndClose Then
            Settings.WFSV.IsSuppressEvents = False ' reset
            Exit Sub
        End If

        If fields.PurchaseOrderID.HasValue Then fields.InBondDeliveryCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PurchaseOrder.Fields.InBondDelivery)
        ' A new, uninitialised order forces in-bond off; an initialised new order keeps the
        ' current tick.
        If Not fields.PurchaseOrderID.HasValue AndAlso
           Not _cfg.IsInitialised Then fields.InBondDeliveryCheckBox.IsChecked = False
        ' IsActive is True for a new order and False once an order is loaded.
        SCREENDATA.PurchaseByUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(IsActive:=Not fields.PurchaseOrderID.HasValue)
        ' A failed lookup throws ScreenDataException. This skips the rest of the refresh and the
        ' IsDirty reset.
        If Not SCREENDATA.PurchaseByUIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.PurchaseByUIDComboBox_CACHEITEM)
        fields.PurchaseByUIDComboBox.Initialize(SCREENDATA.PurchaseByUIDComboBox_CACHEITEM.Data, DBUser_SimpleList.Fields.DBUserID, DBUser_SimpleList.Fields.DISPLAYNAME)
        If fields.PurchaseOrderID.HasValue Then fields.PurchaseByUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.PurchaseByUID)
        If Not fields.PurchaseOrderID.HasValue AndAlso
           Not _cfg.IsInitialised Then fields.PurchaseByUIDComboBox.SelectedValue = _cfg.SpawnParameters.PurchaseByUID
        If fields.PurchaseOrderID.HasValue Then fields.ScheduledDeliveryDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.PurchaseOrder.Fields.ScheduledDeliveryDate)
        SCREENDATA.StockTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.StockType.Get(IsPurchaseOrder:=True)
        If Not SCREENDATA.StockTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StockTypeIDComboBox_CACHEITEM)
        fields.StockTypeIDComboBox.Initialize(SCREENDATA.StockTypeIDComboBox_CACHEITEM.Data, StockType.Fields.StockTypeID, StockType.Fields.StockTypeName)
        If fields.PurchaseOrderID.HasValue Then fields.StockTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.StockTypeID)
        ' New orders default to stock type 1.
        If Not fields.PurchaseOrderID.HasValue AndAlso
           Not _cfg.IsInitialised Then fields.StockTypeIDComboBox.SelectedValue = 1
        ' For a new order with a stock type, the change handler is invoked directly rather than
        ' relying on the assignment above to raise it. Any user message it returns is shown.
        If Not fields.PurchaseOrderID.HasValue AndAlso
           fields.StockTypeIDComboBox.SelectedValue.HasValue Then
            _cfg.CustomMethodResult = _cfg.CustomMethods.StockTypeIDComboBox_SelectedValueChanged(fields.StockTypeIDComboBox, Nothing)
            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
        End If
        If fields.PurchaseOrderID.HasValue Then fields.SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.SupplierID)
        If Not fields.PurchaseOrderID.HasValue AndAlso
           Not _cfg.IsInitialised Then fields.SupplierID = _cfg.SpawnParameters.SupplierID
        ' Must follow the SupplierID assignment, since the selector text is looked up from that
        ' ID.
        SupplierIDSelector_SetDisplayValue()
        ' On first load, a saved order always starts with GenerateItems off. A new order takes the
        ' spawn parameter instead.
        If fields.PurchaseOrderID.HasValue AndAlso
           Not _cfg.IsInitialised Then fields.GenerateItemsCheckBox.IsChecked = False
        If Not fields.PurchaseOrderID.HasValue AndAlso
           Not _cfg.IsInitialised Then fields.GenerateItemsCheckBox.IsChecked = _cfg.SpawnParameters.GenerateItems
        ' The caption gains an asterisk whenever GenerateItems is ticked. It is recomputed on
        ' every refresh.
        If fields.GenerateItemsCheckBox.IsChecked Then
            fields.SupplierQuoteIDComboBox_Label.Caption = "Supplier Quote: *"
        Else
            fields.SupplierQuoteIDComboBox_Label.Caption = "Supplier Quote: "
        End If
        If fields.PurchaseOrderID.HasValue Then fields.CurrencyID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.CurrencyID)
        ' A new order takes its currency from the supplier's record. If no supplier is set,
        ' CurrencyID keeps its current value, which is Nothing right after the reset.
        If Not fields.PurchaseOrderID.HasValue AndAlso
           fields.SupplierID.HasValue Then fields.CurrencyID = RENNONOR.DataLayer.Supplier.Get(fields.SupplierID).GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.Supplier.Fields.CurrencyID)
        If fields.PurchaseOrderID.HasValue Then fields.CurrencyCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PurchaseOrder.Fields.CurrencyCode)
        If Not fields.PurchaseOrderID.HasValue AndAlso
           fields.SupplierID.HasValue Then fields.CurrencyCodeTextBox.Value = RENNONOR.DataLayer.Supplier.Get(fields.SupplierID).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.Supplier.Fields.CurrencyCode)
        ' The location list is filtered by the in-bond flag and stock type, so it must come after
        ' both are set. With no stock type the combo is marked Disabled and its list is not
        ' rebuilt.
        If fields.StockTypeIDComboBox.SelectedValue.HasValue Then
            fields.DeliveryLocationIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Hidden
            SCREENDATA.DeliveryLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_ByStockType.Get(fields.InBondDeliveryCheckBox.IsChecked, fields.StockTypeIDComboBox.SelectedValue, Not fields.PurchaseOrderID.HasValue, False)
            If Not SCREENDATA.DeliveryLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DeliveryLocationIDComboBox_CACHEITEM)
            fields.DeliveryLocationIDComboBox.Initialize(SCREENDATA.DeliveryLocationIDComboBox_CACHEITEM.Data, Location_ByStockType.Fields.LOCATIONID, Location_ByStockType.Fields.LOCATIONNAME)
        Else
            fields.DeliveryLocationIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Disabled
        End If
        If fields.PurchaseOrderID.HasValue Then fields.DeliveryLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.DeliveryLocationID)
        ' New, uninitialised orders default to location 3, even when the combo was marked Disabled
        ' above.
        If Not fields.PurchaseOrderID.HasValue AndAlso
           Not _cfg.IsInitialised Then fields.DeliveryLocationIDComboBox.SelectedValue = 3
        If fields.PurchaseOrderID.HasValue Then fields.ExchangeRate = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.PurchaseOrder.Fields.ExchangeRate)
        ' Depends on CurrencyID from the step above. For example, a new order whose supplier's
        ' currency has rate 1.25 gets 1.25, while a loaded order keeps its saved rate.
        If Not fields.PurchaseOrderID.HasValue AndAlso
           fields.CurrencyID.HasValue Then fields.ExchangeRate = RENNONOR.DataLayer.Currency.Get(fields.CurrencyID).GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.Currency.Fields.EXCHANGERATE)
        ' All three values are required. For example, a new order with no supplier leaves the
        ' quote combo Disabled and its list unbuilt.
        If fields.CurrencyID.HasValue And
           fields.StockTypeIDComboBox.SelectedValue.HasValue And
           fields.SupplierID.HasValue Then
            fields.SupplierQuoteIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Hidden
            SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM = RENNONOR.DataLayer.SupplierQuote.Get(fields.CurrencyID, Not fields.PurchaseOrderID.HasValue, fields.StockTypeIDComboBox.SelectedValue, fields.SupplierID, Nothing)
            If Not SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM)
            fields.SupplierQuoteIDComboBox.Initialize(SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.SUPPLIERQUOTEID, QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.SUPPLIERQUOTENAME)
        Else
            fields.SupplierQuoteIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Disabled
        End If
        ' The spawned quote is assigned after the list is initialised, so it is matched against
        ' the freshly loaded items.
        If Not fields.PurchaseOrderID.HasValue AndAlso
           Not _cfg.IsInitialised Then fields.SupplierQuoteIDComboBox.SelectedValue = _cfg.SpawnParameters.SupplierQuoteID

        Finally
        Settings.WFSV.IsSuppressEvents = False
        End Try

        ' Cleared only when the refresh completes. An abort or exception leaves the previous
        ' value.
        IsDirty = False

    End Sub

    ''' <summary>
    ''' Only the delivery date picker records its current value as InitialValue.
    ''' </summary>
    Public Sub SetControlInitialValues()

        Dim fields = _cfg.Fields

        fields.ScheduledDeliveryDateDatePicker.InitialValue = fields.ScheduledDeliveryDateDatePicker.Value

    End Sub

    ''' <summary>
    ''' Looks up the supplier's display name by ID. An unset ID or an empty search result clears the
    ''' selector, and a failed search throws ScreenDataException.
    ''' </summary>
    Public Sub SupplierIDSelector_SetDisplayValue()

        Dim fields = _cfg.Fields

        If fields.SupplierID.HasValue Then
            Dim searchResult = RENNONOR.DataLayer.Supplier_Search.Get(Nothing, False, fields.SupplierID)
            If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
            Dim tbl As DataTable = searchResult.Data
            If QUAVIRA.Common.Helpers.GeneralHelpers.IsNotEmpty(tbl) Then
                ' Only the first returned row is used.
                fields.SupplierIDSelector.Value = tbl.Rows(0).Field(Of String)(Supplier_Search.Fields.SupplierName).ToString
            Else
                fields.SupplierIDSelector.Value = Nothing
            End If
        Else
            fields.SupplierIDSelector.Value = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Validation messages are gathered in errors, shown together one per line, and the save may
    ''' proceed only when the list is empty.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

        Dim fields = _cfg.Fields
        Dim errors As New List(Of String)

        If errors.Count > 0 Then

            MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, errors))

        End If

        Return errors.Count = 0

    End Function


#End Region

End Class
End Namespace
