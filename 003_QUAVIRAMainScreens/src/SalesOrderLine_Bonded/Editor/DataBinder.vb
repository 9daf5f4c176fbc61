' Binds the screen fields of a sales order line editor to stored data. RefreshControls fills the
' fields held in _cfg.Fields, Main_PreSave checks minimum values, Main_Save writes the fields
' back, and Delete removes the line. The mode turns on SalesOrderLineID. With a value, the fields
' are read from the row cached in SCREENDATA.CacheItem. With Nothing, a new line is built from
' fixed defaults and from values of its parent sales order, and custom methods from
' _cfg.CustomMethods run as each default is filled. A successful Main_Save stores the returned ID
' in SalesOrderLineID, so the next RefreshControls loads that line as an existing one.
Imports CloudStreet.Main.WinForms.Classes
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers.MessageBoxHelper
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers

Namespace SalesOrderLine_Bonded.Editor

''' <summary>
''' Holds no screen state of its own apart from IsDirty; all field values live on the shared
''' Configuration, so the editor's other parts see the same values this class reads and writes.
''' </summary>
Public Class DataBinder

    ''' <summary>
    ''' Source of the screen fields, spawn parameters, custom methods and status flags that every
    ''' method here reads or updates.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared at the end of a full RefreshControls and after a successful Main_Save; nothing in
    ''' this class sets it to True.
    ''' </summary>
    Public Property IsDirty() As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration

        IsDirty = False
    End Sub

    ''' <summary>
    ''' Only RefreshControls calls this, after it has settled SalesOrderLineID. A new line leaves
    ''' the cache empty, and the field blocks that follow never read it in that case.
    ''' </summary>
    Private Sub LoadScreenData()
        Dim screenFields = _cfg.Fields

        ' Get main CacheItem
        If screenFields.SalesOrderLineID IsNot Nothing Then
            ' The single-row check below relies on this lookup by line ID. Anything other than
            ' exactly one row, such as a deleted line, is reported as a screen data error instead
            ' of filling the fields with partial data.
            Dim mainItem = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, screenFields.SalesOrderLineID, False)
            ' The two Boolean flags tell the exception which problem applies: a failed call versus
            ' a successful call that did not return exactly one row. The exception passes out
            ' through RefreshControls, whose Finally still runs.
            If Not mainItem.Success Then
                Throw New Common.Structures.ScreenDataException(mainItem, False, False)
            ElseIf Not mainItem.IsSingleRow Then
                Throw New Common.Structures.ScreenDataException(mainItem, True, False)
            End If
            SCREENDATA.CacheItem = mainItem
        Else
            SCREENDATA.CacheItem = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the controls to display the current data.  Initialises controls to retain values if in spawn mode.
    ''' </summary>
    Public Sub RefreshControls()
        Dim screenFields = _cfg.Fields

        ' Raised before any field is assigned and lowered in the Finally, so the flag is reset
        ' even when a data lookup throws partway through.
        WFSV.IsSuppressEvents = True
        Try
        ' Runs only on the first refresh. Every field is cleared, and then the line ID comes from
        ' the spawn parameters. On later refreshes the fields keep their current values, so a new
        ' line keeps what the user has entered.
        If Not _cfg.IsInitialised Then
            screenFields.IsCancelled = False
            screenFields.IsConfirmed = False
            screenFields.MarginPercent = Nothing
            screenFields.RelatedPurchaseOrderLineID = Nothing
            screenFields.SalesOrderID = Nothing
            screenFields.SalesOrderLineID = Nothing
            screenFields.SubtitleText = Nothing
            screenFields.WooCommerceID = Nothing
            screenFields.BatchQtyTextBox.Value = Nothing
            screenFields.BatchSizeTextBox.Value = Nothing
            screenFields.DeliveryRotationNoTextBox.Value = Nothing
            screenFields.DispatchRotationNoTextBox.Value = Nothing
            screenFields.ExtraQtyTextBox.Value = Nothing
            screenFields.ItemListPriceTextBox.Value = Nothing
            screenFields.ItemPriceTextBox.Value = Nothing
            screenFields.ItemQtyTextBox.Value = Nothing
            screenFields.LinePriceTextBox.Value = Nothing
            screenFields.NotesTextBox.Value = Nothing
            screenFields.RequestedQtyTextBox.Value = Nothing
            screenFields.DispatchLocationID = Nothing
            screenFields.MarginFloorPercent = Nothing
            screenFields.DeliveryLocationNameTextBox.Value = Nothing
            screenFields.DiscPercentTextBox.Value = Nothing
            screenFields.DispatchLocationNameTextBox.Value = Nothing
            screenFields.ProductIDComboBox.SelectedValue = Nothing
            screenFields.SaleByUserDisplayNameTextBox.Value = Nothing
            screenFields.ItemCostPrice = Nothing
            ' SalesOrderLineID is cleared a few lines above and set again here, so the spawn
            ' parameter alone decides between editing an existing line and creating a new one.
            screenFields.SalesOrderLineID = _cfg.SpawnParameters.SalesOrderLineID
        End If
        LoadScreenData()
        ' This early return skips the field loading and the IsDirty reset below; the Finally still
        ' runs, so the flag is lowered twice.
        If _cfg.IsAbortAndClose Then
            WFSV.IsSuppressEvents = False
            Exit Sub
        End If

        ' From here each field follows the same pattern: read it from the cached row for an
        ' existing line, or, for a new line, default it and run its custom method. The blocks run
        ' in sequence, so each custom method sees only the fields filled above it.
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.IsCancelled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrderLine.Fields.ISCANCELLED, True)
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.IsConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrderLine.Fields.ISCONFIRMED, True)
        End If
        ' A new line gets IsConfirmed False only on the first refresh. Later refreshes keep
        ' whatever value it has.
        If screenFields.SalesOrderLineID Is Nothing Then
            If Not _cfg.IsInitialised Then
                screenFields.IsConfirmed = False
            End If
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.MarginPercent = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.MARGINPERCENT, True)
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.RelatedPurchaseOrderLineID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.RELATEDPURCHASEORDERLINEID, True)
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.SalesOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.SALESORDERID, True)
        End If
        ' The parent order ID for a new line comes from the spawn parameters, but only on the
        ' first refresh. Every later parent-order lookup in this method depends on it.
        If screenFields.SalesOrderLineID Is Nothing Then
            If Not _cfg.IsInitialised Then
                screenFields.SalesOrderID = _cfg.SpawnParameters.SalesOrderID
            End If
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.SUBTITLETEXT, True)
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.WooCommerceID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.WOOCOMMERCEID, True)
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.BatchQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.BATCHQTY, True)
        End If
        ' Fixed defaults for a new line: BatchQty 0, ExtraQty 1, ItemQty 1. They are applied only
        ' on the first refresh and never override a value already on screen.
        If screenFields.SalesOrderLineID Is Nothing Then
            If Not _cfg.IsInitialised Then
                screenFields.BatchQtyTextBox.Value = 0
            End If
        End If
        ' For a new line with a value, the custom BatchQtyTextBox_Validated method is called
        ' directly with Nothing as its event arguments. Any message it returns is shown in an OK
        ' box, and loading carries on. On later refreshes this runs again against the value the
        ' user has entered.
        If screenFields.SalesOrderLineID Is Nothing Then
            If screenFields.BatchQtyTextBox.Value IsNot Nothing Then
                _cfg.CustomMethodResult = _cfg.CustomMethods.BatchQtyTextBox_Validated(screenFields.BatchQtyTextBox, Nothing)
                If _cfg.CustomMethodResult.HasMessage Then
                    ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            End If
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.BatchSizeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.BATCHSIZE, True)
        End If
        If screenFields.SalesOrderLineID Is Nothing Then
            If screenFields.BatchSizeTextBox.Value IsNot Nothing Then
                _cfg.CustomMethodResult = _cfg.CustomMethods.BatchSizeTextBox_Validated(screenFields.BatchSizeTextBox, Nothing)
                If _cfg.CustomMethodResult.HasMessage Then
                    ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            End If
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.DeliveryRotationNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.DELIVERYROTATIONNO, True)
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.DispatchRotationNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.DISPATCHROTATIONNO, True)
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.ExtraQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.EXTRAQTY, True)
        End If
        ' The order matters here: ExtraQty gets its default of 1 and its custom method runs before
        ' ItemPrice and ItemQty are filled, so at that point ItemQty is still Nothing on a first
        ' refresh.
        If screenFields.SalesOrderLineID Is Nothing Then
            If Not _cfg.IsInitialised Then
                screenFields.ExtraQtyTextBox.Value = 1
            End If
        End If
        If screenFields.SalesOrderLineID Is Nothing Then
            If screenFields.ExtraQtyTextBox.Value IsNot Nothing Then
                _cfg.CustomMethodResult = _cfg.CustomMethods.ExtraQtyTextBox_Validated(screenFields.ExtraQtyTextBox, Nothing)
                If _cfg.CustomMethodResult.HasMessage Then
                    ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            End If
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.ItemListPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.ITEMLISTPRICE, True)
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.ItemPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.ITEMPRICE, True)
        End If
        If screenFields.SalesOrderLineID Is Nothing Then
            If screenFields.ItemPriceTextBox.Value IsNot Nothing Then
                _cfg.CustomMethodResult = _cfg.CustomMethods.ItemPriceTextBox_Validated(screenFields.ItemPriceTextBox, Nothing)
                If _cfg.CustomMethodResult.HasMessage Then
                    ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            End If
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.ItemQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.ITEMQTY, True)
        End If
        If screenFields.SalesOrderLineID Is Nothing Then
            If Not _cfg.IsInitialised Then
                screenFields.ItemQtyTextBox.Value = 1
            End If
        End If
        If screenFields.SalesOrderLineID Is Nothing Then
            If screenFields.ItemQtyTextBox.Value IsNot Nothing Then
                _cfg.CustomMethodResult = _cfg.CustomMethods.ItemQtyTextBox_Validated(screenFields.ItemQtyTextBox, Nothing)
                If _cfg.CustomMethodResult.HasMessage Then
                    ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            End If
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.LinePriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.LINEPRICE, True)
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.NOTES, True)
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.RequestedQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.REQUESTEDQTY, True)
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.DispatchLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.DISPATCHLOCATIONID, True)
        End If
        ' Unlike the fixed defaults, these parent-order values have no IsInitialised check. Every
        ' refresh of a new line reloads them from the sales order and overwrites the screen value.
        ' Each block makes its own SalesOrder.Get call.
        If screenFields.SalesOrderLineID Is Nothing Then
            If screenFields.SalesOrderID IsNot Nothing Then
                screenFields.DispatchLocationID = RENNONOR.DataLayer.SalesOrder.Get(screenFields.SalesOrderID).GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.DISPATCHLOCATIONID, True)
            End If
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.MarginFloorPercent = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.MARGINFLOORPERCENT, True)
        End If
        If screenFields.SalesOrderLineID Is Nothing Then
            If screenFields.SalesOrderID IsNot Nothing Then
                screenFields.MarginFloorPercent = RENNONOR.DataLayer.SalesOrder.Get(screenFields.SalesOrderID).GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.MARGINFLOORPERCENT, True)
            End If
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.DeliveryLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.DELIVERYLOCATIONNAME, True)
        End If
        If screenFields.SalesOrderLineID Is Nothing Then
            If screenFields.SalesOrderID IsNot Nothing Then
                screenFields.DeliveryLocationNameTextBox.Value = RENNONOR.DataLayer.SalesOrder.Get(screenFields.SalesOrderID).GetSingleValue(Of String)(Silos.SalesOrder.Fields.DELIVERYLOCATIONNAME, True)
            End If
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.DiscPercentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.DISCPERCENT, True)
        End If
        If screenFields.SalesOrderLineID Is Nothing Then
            If screenFields.SalesOrderID IsNot Nothing Then
                ' The order's default discount is divided by 100 to give a fraction; a stored 15
                ' becomes 0.15. If the order has no default, the nullable division gives Nothing,
                ' and the DiscPercent custom method below is skipped.
                screenFields.DiscPercentTextBox.Value = RENNONOR.DataLayer.SalesOrder.Get(screenFields.SalesOrderID).GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.DEFAULTDISCPERCENT, True) / 100
            End If
        End If
        If screenFields.SalesOrderLineID Is Nothing Then
            If screenFields.DiscPercentTextBox.Value IsNot Nothing Then
                _cfg.CustomMethodResult = _cfg.CustomMethods.DiscPercentTextBox_Validated(screenFields.DiscPercentTextBox, Nothing)
                If _cfg.CustomMethodResult.HasMessage Then
                    ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            End If
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.DispatchLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.DISPATCHLOCATIONNAME, True)
        End If
        If screenFields.SalesOrderLineID Is Nothing Then
            If screenFields.SalesOrderID IsNot Nothing Then
                screenFields.DispatchLocationNameTextBox.Value = RENNONOR.DataLayer.SalesOrder.Get(screenFields.SalesOrderID).GetSingleValue(Of String)(Silos.SalesOrder.Fields.DISPATCHLOCATIONNAME, True)
            End If
        End If
        ' The product list depends on the parent order, so without a SalesOrderID the combo box is
        ' hidden and never populated. A new line with no order therefore cannot have a product.
        If screenFields.SalesOrderID IsNot Nothing Then
            screenFields.ProductIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
            ' The current line ID is passed with the order ID and is Nothing for a new line.
            ' Unlike the main row, a failure here is only checked for Success, not for row count.
            SCREENDATA.ProductIDComboBox_CACHEITEM = RENNONOR.DataLayer.Product_BySalesOrder.Get(screenFields.SalesOrderID, screenFields.SalesOrderLineID)
            If Not SCREENDATA.ProductIDComboBox_CACHEITEM.Success Then
                Throw New Common.Structures.ScreenDataException(SCREENDATA.ProductIDComboBox_CACHEITEM, False, False)
            End If
            screenFields.ProductIDComboBox.Initialize(SCREENDATA.ProductIDComboBox_CACHEITEM.Data, Silos.Product_BySalesOrder.Fields.PRODUCTID, Silos.Product_BySalesOrder.Fields.PRODUCTFULLNAME)
        Else
            screenFields.ProductIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.ProductIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.PRODUCTID, True)
        End If
        ' On a first refresh the selection was cleared above, so this runs only if a value is
        ' present by now, for example after the user picked a product and the screen was
        ' refreshed.
        If screenFields.SalesOrderLineID Is Nothing Then
            If screenFields.ProductIDComboBox.SelectedValue IsNot Nothing Then
                _cfg.CustomMethodResult = _cfg.CustomMethods.ProductIDComboBox_SelectedValueChanged(screenFields.ProductIDComboBox, Nothing)
                If _cfg.CustomMethodResult.HasMessage Then
                    ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If
            End If
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.SaleByUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.SALEBYUSERDISPLAYNAME, True)
        End If
        If screenFields.SalesOrderLineID Is Nothing Then
            If screenFields.SalesOrderID IsNot Nothing Then
                screenFields.SaleByUserDisplayNameTextBox.Value = RENNONOR.DataLayer.SalesOrder.Get(screenFields.SalesOrderID).GetSingleValue(Of String)(Silos.SalesOrder.Fields.SALEBYUSERDISPLAYNAME, True)
            End If
        End If
        If screenFields.SalesOrderLineID IsNot Nothing Then
            screenFields.ItemCostPrice = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.ITEMCOSTPRICE, True)
        End If
        ' For a new line the cost price comes from the chosen product's record, so it tracks the
        ' current selection on each refresh. With no product selected, ItemCostPrice keeps its
        ' previous value.
        If screenFields.SalesOrderLineID Is Nothing Then
            If screenFields.ProductIDComboBox.SelectedValue IsNot Nothing Then
                screenFields.ItemCostPrice = RENNONOR.DataLayer.Product.Get(screenFields.ProductIDComboBox.SelectedValue).GetSingleValue(Of Decimal?)(Silos.Product.Fields.ITEMCOSTPRICE, True)
            End If
        End If
        Finally
        ' Lowering the flag here, not after the last field, means an exception from any lookup
        ' above cannot leave it raised.
        WFSV.IsSuppressEvents = False
        End Try

        ' Reached only after all fields have been loaded, so changes made by the custom methods
        ' during loading do not count as user edits.
        IsDirty = False
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' Only an existing line sets SubtitleText, so a new line returns Nothing until it has been
    ''' saved and refreshed.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
        Return _cfg.Fields.SubtitleText
    End Function

    ''' <summary>
    ''' Checks only lower bounds on seven numeric controls. A value of Nothing passes every check.
    ''' All failures are gathered into one message box instead of stopping at the first.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        Dim screenFields = _cfg.Fields
        Dim msg As New List(Of String)

        ' Each check compares against the control's own MinValue. If MinValue were 1 and the value
        ' 0, the list gets "* Quantity (Cases) is less than the minimum value (1)".
        If screenFields.BatchQtyTextBox.Value IsNot Nothing AndAlso screenFields.BatchQtyTextBox.Value < screenFields.BatchQtyTextBox.MinValue Then
            msg.Add($"* Quantity (Cases) is less than the minimum value ({screenFields.BatchQtyTextBox.MinValue})")
        End If
        If screenFields.BatchSizeTextBox.Value IsNot Nothing AndAlso screenFields.BatchSizeTextBox.Value < screenFields.BatchSizeTextBox.MinValue Then
            msg.Add($"* Case Size is less than the minimum value ({screenFields.BatchSizeTextBox.MinValue})")
        End If
        If screenFields.ExtraQtyTextBox.Value IsNot Nothing AndAlso screenFields.ExtraQtyTextBox.Value < screenFields.ExtraQtyTextBox.MinValue Then
            msg.Add($"* Extra Items is less than the minimum value ({screenFields.ExtraQtyTextBox.MinValue})")
        End If
        If screenFields.ItemPriceTextBox.Value IsNot Nothing AndAlso screenFields.ItemPriceTextBox.Value < screenFields.ItemPriceTextBox.MinValue Then
            msg.Add($"* Item Price Exc VAT is less than the minimum value ({screenFields.ItemPriceTextBox.MinValue})")
        End If
        If screenFields.ItemQtyTextBox.Value IsNot Nothing AndAlso screenFields.ItemQtyTextBox.Value < screenFields.ItemQtyTextBox.MinValue Then
            msg.Add($"* Or Quantity (Items) is less than the minimum value ({screenFields.ItemQtyTextBox.MinValue})")
        End If
        If screenFields.RequestedQtyTextBox.Value IsNot Nothing AndAlso screenFields.RequestedQtyTextBox.Value < screenFields.RequestedQtyTextBox.MinValue Then
            msg.Add($"* Requested Items is less than the minimum value ({screenFields.RequestedQtyTextBox.MinValue})")
        End If
        If screenFields.DiscPercentTextBox.Value IsNot Nothing AndAlso screenFields.DiscPercentTextBox.Value < screenFields.DiscPercentTextBox.MinValue Then
            msg.Add($"* Discount is less than the minimum value ({screenFields.DiscPercentTextBox.MinValue})")
        End If
        ' Messages are joined with newlines, so the user sees one bulleted list in a single OK
        ' box.
        If msg.Count > 0 Then
            ShowOK(String.Join(vbNewLine, msg), False)
        End If
        ' True only when every check passed; the caller is expected to skip Main_Save otherwise.
        Return msg.Count = 0
    End Function

    ''' <summary>
    ''' Writes the screen through the bonded save call. A Nothing SalesOrderLineID is passed through
    ''' for a new line, and the returned ID is adopted on success.
    ''' </summary>
    Public Function Main_Save() As Boolean
        Dim screenFields = _cfg.Fields
        ' Arguments are positional and must stay in the order the Save call declares. Screen
        ' values missing from this list, such as BatchQty, ExtraQty, DiscPercent, LinePrice and
        ' the margin fields, are not sent by this call.
        Dim pr = RENNONOR.DataLayer.SalesOrderLine_Bonded.Save(
            screenFields.BatchSizeTextBox.Value, screenFields.DeliveryRotationNoTextBox.Value, screenFields.DispatchRotationNoTextBox.Value, screenFields.ItemListPriceTextBox.Value, screenFields.ItemPriceTextBox.Value, screenFields.ItemQtyTextBox.Value, screenFields.NotesTextBox.Value, screenFields.ProductIDComboBox.SelectedValue, screenFields.RelatedPurchaseOrderLineID, screenFields.SalesOrderID, screenFields.SalesOrderLineID, screenFields.RequestedQtyTextBox.Value, screenFields.WooCommerceID
        )

        ' Storing ReturnValue turns a new line into an existing one: a later Main_Save passes this
        ' ID, and a later RefreshControls loads the saved row.
        If pr.Success Then
            screenFields.SalesOrderLineID = pr.ReturnValue
            IsDirty = False
        Else
            ' Every failure is shown to the user, but only failures that are not validation
            ' results are also logged.
            If pr.IsNotValidation Then
                MainForm.LogScreenProcResultError(pr, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_Bonded\SalesOrderLine_Bonded.Editor\DataBinder.vb", "Main_Save")
            End If
            ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
        End If
        ' Copied on success and on failure, so the caller can check the latest row version outcome
        ' after either result.
        _cfg.HasRowVersionValidation = pr.HasRowVersionValidation
        Return pr.Success
    End Function

    ''' <summary>
    ''' Deletes through the plain sales order line call, not the bonded one. Any failure is shown to
    ''' the user and gives False. Non-validation failures are also logged, in the same way as
    ''' Main_Save.
    ''' </summary>
    Public Function Delete() As Boolean
        ' Uses whatever SalesOrderLineID is on screen. Neither the ID nor IsDirty is cleared after
        ' a successful delete, so the caller must close or refresh the screen.
        Dim pr = RENNONOR.DataLayer.SalesOrderLine.Delete(_cfg.Fields.SalesOrderLineID)

        If pr.Success Then
            Return True
        Else
            If pr.IsNotValidation Then
                MainForm.LogScreenProcResultError(pr, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_Bonded\SalesOrderLine_Bonded.Editor\DataBinder.vb", "Delete")
            End If
            ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
            Return False
        End If
    End Function

End Class

End Namespace
