' Moves a sales order line between the data layer and the editor's fields. RefreshControls blanks
' the fields on first load and loads the stored line through LoadScreenData. It then fills each
' field from that record or, for a new line, from defaults and the parent sales order.
' Main_PreSave checks minimum values, Main_Save writes the fields back and adopts the returned
' line ID, and Delete removes the line. Shared state lives in the configuration's Fields and in
' SCREENDATA, and throughout the code a line counts as new whenever SalesOrderLineID is Nothing.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Settings

Namespace SalesOrderLine_DutyPaid.Editor
Public Class DataBinder
   ''' <summary>
   ''' The editor configuration shared with the rest of the screen; it supplies Fields,
   ''' SpawnParameters, CustomMethods and the flags this class reads and sets.
   ''' </summary>
   ReadOnly _cfg As Configuration

   ''' <summary>
   ''' Cleared after a refresh runs to its end and after a successful save; nothing in this class
   ''' sets it to True.
   ''' </summary>
   Public Property IsDirty As Boolean = False

   Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
   End Sub

   ''' <summary>
   ''' Loads the stored line into SCREENDATA.CacheItem when an ID is set, otherwise clears it so no
   ''' earlier record lingers. A failed read throws, and so does a read that does not return a
   ''' single row, which gets its own form of ScreenDataException, so later reads of the cache
   ''' always find exactly one row.
   ''' </summary>
   Private Sub LoadScreenData()
      With _cfg.Fields
         If .SalesOrderLineID IsNot Nothing Then
            Dim cacheItem = RENNONOR.DataLayer.SalesOrderLine.Get(, .SalesOrderLineID)
            If Not cacheItem.Success Then
               Throw New ScreenDataException(cacheItem)
            ElseIf Not cacheItem.IsSingleRow Then
               Throw New ScreenDataException(cacheItem, True)
            End If
            SCREENDATA.CacheItem = cacheItem
         Else
            SCREENDATA.CacheItem = Nothing
         End If
      End With
   End Sub

   ''' <summary>
   ''' Fills every field for the current line. On the first call (IsInitialised False) it blanks all
   ''' fields and takes the line ID from SpawnParameters; later calls keep the current ID, so an ID
   ''' adopted by Main_Save is the one reloaded. Each field then follows one rule: with a line ID it
   ''' comes from the cached record, without one it gets a default, a value from the parent sales
   ''' order, or keeps what it holds.
   ''' </summary>
   Sub RefreshControls()
      With _cfg.Fields               'This is a bit of a hack, but it keeps the code below neater.
         ' Set before any field is written and reset in the Finally block, so a
         ' ScreenDataException thrown during the load does not leave the flag on.
         WFSV.IsSuppressEvents = True
         Try
         If Not _cfg.IsInitialised Then
            .BatchSize = Nothing
            .ClientPriceID = Nothing
            .IsCancelled = False
            .IsConfirmed = False
            .MarginPercent = Nothing
            .RelatedPurchaseOrderLineID = Nothing
            .SalesOrderID = Nothing
            .SalesOrderLineID = Nothing
            .SubtitleText = Nothing
            .WooCommerceID = Nothing
            .StockQtyTrafficLightID = Nothing

            .BatchQtyTextBox.Value = Nothing
            .DiscPercentTextBox.Value = Nothing
            .DispatchRotationNoTextBox.Value = Nothing
            .ExtraQtyTextBox.Value = Nothing
            .ItemListPriceTextBox.Value = Nothing
            .ItemPriceTextBox.Value = Nothing
            .ItemQtyTextBox.Value = Nothing
            .LinePriceTextBox.Value = Nothing
            .MagicNoTextBox.Value = Nothing
            .NotesTextBox.Value = Nothing
            .RequestedQtyTextBox.Value = Nothing
            .StockQtyTextBox.Value = Nothing
            .TotalOutstandingQtyTextBox.Value = Nothing
            .ClientID = Nothing
            .ClientTypeID = Nothing
            .DispatchLocationID = Nothing
            .IsDispatchTilburyDutyPaid = False
            .IsDutyPaidDispatchFromBond = False
            .MarginFloorPercent = Nothing
            .PriceHasVAT = False
            .DispatchLocationNameTextBox.Value = Nothing
            .ProductIDComboBox.SelectedValue = Nothing
            .SaleByUserDisplayNameTextBox.Value = Nothing
            .ItemCostPrice = Nothing

            ' The only point where the line ID comes from outside this class; Nothing here means
            ' the editor is creating a new line.
            .SalesOrderLineID = _cfg.SpawnParameters.SalesOrderLineID
         End If
         ' Must run after the ID is settled, because every later read of SCREENDATA.CacheItem
         ' assumes the cache matches that ID.
         LoadScreenData()
         ' Leaving here still runs the Finally block but skips the IsDirty reset after it.
         If _cfg.IsAbortAndClose Then
            WFSV.IsSuppressEvents = False
            Exit Sub
         End If

         ' For a stored line each field below reads its column from the single cached row; for a
         ' new line the record-only fields keep what the reset, or an earlier refresh, left in
         ' them.
         If .SalesOrderLineID IsNot Nothing Then .BatchSize = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.BATCHSIZE, True)
         If .SalesOrderLineID IsNot Nothing Then .ClientPriceID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.CLIENTPRICEID, True)
         If .SalesOrderLineID IsNot Nothing Then .IsCancelled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrderLine.Fields.ISCANCELLED, True)
         If .SalesOrderLineID IsNot Nothing Then .IsConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrderLine.Fields.ISCONFIRMED, True)
         ' A new line starts unconfirmed on the first call.
         If .SalesOrderLineID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsConfirmed = False
         If .SalesOrderLineID IsNot Nothing Then .MarginPercent = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.MARGINPERCENT, True)
         If .SalesOrderLineID IsNot Nothing Then .RelatedPurchaseOrderLineID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.RELATEDPURCHASEORDERLINEID, True)
         If .SalesOrderLineID IsNot Nothing Then .SalesOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.SALESORDERID, True)
         ' A new line belongs to the sales order passed in SpawnParameters, and that is taken only
         ' on the first call.
         If .SalesOrderLineID Is Nothing AndAlso Not _cfg.IsInitialised Then .SalesOrderID = _cfg.SpawnParameters.SalesOrderID
         If .SalesOrderLineID IsNot Nothing Then .SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.SUBTITLETEXT, True)
         If .SalesOrderLineID IsNot Nothing Then .WooCommerceID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.WOOCOMMERCEID, True)

         If .SalesOrderLineID IsNot Nothing Then .BatchQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.BATCHQTY, True)
         ' New-line defaults are applied once, on the first call: zero cases, one extra item and
         ' one item. Later refreshes of an unsaved line keep whatever the user has entered.
         If .SalesOrderLineID Is Nothing AndAlso Not _cfg.IsInitialised Then .BatchQtyTextBox.Value = 0
         ' For a new line the Validated handler is called directly with the current value and
         ' Nothing as its event arguments, so it can derive dependent values as if the user had
         ' typed the value; any message it returns is shown straight away. On first load BatchQty
         ' is 0, so this handler runs with 0.
         If .SalesOrderLineID Is Nothing AndAlso .BatchQtyTextBox.Value IsNot Nothing Then
            _cfg.CustomMethodResult = _cfg.CustomMethods.BatchQtyTextBox_Validated(.BatchQtyTextBox, Nothing)
            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
         End If
         If .SalesOrderLineID IsNot Nothing Then .DiscPercentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.DISCPERCENT, True)
         ' The discount has no default and was blanked on first load, so this handler runs only on
         ' later refreshes where a value has been entered.
         If .SalesOrderLineID Is Nothing AndAlso .DiscPercentTextBox.Value IsNot Nothing Then
            _cfg.CustomMethodResult = _cfg.CustomMethods.DiscPercentTextBox_Validated(.DiscPercentTextBox, Nothing)
            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
         End If
         If .SalesOrderLineID IsNot Nothing Then .DispatchRotationNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.DISPATCHROTATIONNO, True)
         If .SalesOrderLineID IsNot Nothing Then .ExtraQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.EXTRAQTY, True)
         If .SalesOrderLineID Is Nothing AndAlso Not _cfg.IsInitialised Then .ExtraQtyTextBox.Value = 1
         ' ExtraQty was defaulted to 1 on first load, so this handler always runs then for a new
         ' line.
         If .SalesOrderLineID Is Nothing AndAlso .ExtraQtyTextBox.Value IsNot Nothing Then
            _cfg.CustomMethodResult = _cfg.CustomMethods.ExtraQtyTextBox_Validated(.ExtraQtyTextBox, Nothing)
            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
         End If
         If .SalesOrderLineID IsNot Nothing Then .ItemListPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.ITEMLISTPRICE, True)
         If .SalesOrderLineID IsNot Nothing Then .ItemPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.ITEMPRICE, True)
         ' Like the discount, the item price has no default, so on first load this handler is
         ' skipped.
         If .SalesOrderLineID Is Nothing AndAlso .ItemPriceTextBox.Value IsNot Nothing Then
            _cfg.CustomMethodResult = _cfg.CustomMethods.ItemPriceTextBox_Validated(.ItemPriceTextBox, Nothing)
            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
         End If
         If .SalesOrderLineID IsNot Nothing Then .ItemQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.ITEMQTY, True)
         If .SalesOrderLineID Is Nothing AndAlso Not _cfg.IsInitialised Then .ItemQtyTextBox.Value = 1
         ' ItemQty was defaulted to 1 on first load, so this handler runs with 1 for a new line.
         If .SalesOrderLineID Is Nothing AndAlso .ItemQtyTextBox.Value IsNot Nothing Then
            _cfg.CustomMethodResult = _cfg.CustomMethods.ItemQtyTextBox_Validated(.ItemQtyTextBox, Nothing)
            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
         End If
         If .SalesOrderLineID IsNot Nothing Then .LinePriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.LINEPRICE, True)
         If .SalesOrderLineID IsNot Nothing Then .MagicNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.MAGICNO, True)
         If .SalesOrderLineID IsNot Nothing Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.NOTES, True)
         If .SalesOrderLineID IsNot Nothing Then .RequestedQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.REQUESTEDQTY, True)
         'These values aren't immediately saved so they must be derived from the sales order.
         If .SalesOrderLineID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.CLIENTID, True)
         ' For a new line the client, dispatch and pricing values are copied from the parent sales
         ' order, and each statement calls SalesOrder.Get again. When SalesOrderID is Nothing none
         ' of these run, so those fields keep their reset values.
         If .SalesOrderLineID Is Nothing AndAlso .SalesOrderID IsNot Nothing Then .ClientID = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.CLIENTID, True)
         If .SalesOrderLineID IsNot Nothing Then .ClientTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.CLIENTTYPEID, True)
         If .SalesOrderLineID Is Nothing AndAlso .SalesOrderID IsNot Nothing Then .ClientTypeID = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.CLIENTTYPEID, True)
         If .SalesOrderLineID IsNot Nothing Then .DispatchLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.DISPATCHLOCATIONID, True)
         If .SalesOrderLineID Is Nothing AndAlso .SalesOrderID IsNot Nothing Then .DispatchLocationID = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.DISPATCHLOCATIONID, True)
         If .SalesOrderLineID IsNot Nothing Then .IsDispatchTilburyDutyPaid = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrderLine.Fields.ISDISPATCHTILBURYDUTYPAID, True)
         If .SalesOrderLineID Is Nothing AndAlso .SalesOrderID IsNot Nothing Then .IsDispatchTilburyDutyPaid = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISDISPATCHTILBURYDUTYPAID, True)
         If .SalesOrderLineID IsNot Nothing Then .IsDutyPaidDispatchFromBond = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrderLine.Fields.ISDUTYPAIDDISPATCHFROMBOND, True)
         If .SalesOrderLineID Is Nothing AndAlso .SalesOrderID IsNot Nothing Then .IsDutyPaidDispatchFromBond = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISDUTYPAIDDISPATCHFROMBOND, True)
         If .SalesOrderLineID IsNot Nothing Then .MarginFloorPercent = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.MARGINFLOORPERCENT, True)
         If .SalesOrderLineID Is Nothing AndAlso .SalesOrderID IsNot Nothing Then .MarginFloorPercent = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.MARGINFLOORPERCENT, True)
         If .SalesOrderLineID IsNot Nothing Then .PriceHasVAT = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrderLine.Fields.PRICEHASVAT, True)
         If .SalesOrderLineID Is Nothing AndAlso .SalesOrderID IsNot Nothing Then .PriceHasVAT = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.PRICEHASVAT, True)
         If .SalesOrderLineID IsNot Nothing Then .DispatchLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.DISPATCHLOCATIONNAME, True)
         If .SalesOrderLineID Is Nothing AndAlso .SalesOrderID IsNot Nothing Then .DispatchLocationNameTextBox.Value = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of String)(Silos.SalesOrder.Fields.DISPATCHLOCATIONNAME, True)
         ' The product list depends on the sales order. With one, the combo is made read-write and
         ' filled from Product_BySalesOrder for that order and line, where the line ID is Nothing
         ' for a new line. Without one, the combo is made read-only and is not filled here.
         If .SalesOrderID IsNot Nothing Then
            .ProductIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadWrite
            SCREENDATA.ProductIDComboBox_CACHEITEM = RENNONOR.DataLayer.Product_BySalesOrder.Get(.SalesOrderID, .SalesOrderLineID)
            ' Only Success is checked, since the product list may hold any number of rows.
            If Not SCREENDATA.ProductIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ProductIDComboBox_CACHEITEM)
            .ProductIDComboBox.Initialize(SCREENDATA.ProductIDComboBox_CACHEITEM.Data, Silos.Product_BySalesOrder.Fields.PRODUCTID, Silos.Product_BySalesOrder.Fields.PRODUCTFULLNAME)
         Else
            .ProductIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
         End If
         If .SalesOrderLineID IsNot Nothing Then .ProductIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.PRODUCTID, True)
         ' The product was reset to Nothing on first load, so this handler runs only when a
         ' refresh finds a product already chosen on an unsaved line.
         If .SalesOrderLineID Is Nothing AndAlso .ProductIDComboBox.SelectedValue IsNot Nothing Then
            _cfg.CustomMethodResult = _cfg.CustomMethods.ProductIDComboBox_SelectedValueChanged(.ProductIDComboBox, Nothing)
            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
         End If
         If .SalesOrderLineID IsNot Nothing Then .SaleByUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.SALEBYUSERDISPLAYNAME, True)
         If .SalesOrderLineID Is Nothing AndAlso .SalesOrderID IsNot Nothing Then .SaleByUserDisplayNameTextBox.Value = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of String)(Silos.SalesOrder.Fields.SALEBYUSERDISPLAYNAME, True)
         If .SalesOrderLineID IsNot Nothing Then .ItemCostPrice = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.ITEMCOSTPRICE, True)
         ' A new line's cost price comes from the chosen product's record rather than from a line
         ' record; with no product chosen it keeps its current value.
         If .SalesOrderLineID Is Nothing AndAlso .ProductIDComboBox.SelectedValue IsNot Nothing Then .ItemCostPrice = RENNONOR.DataLayer.Product.Get(.ProductIDComboBox.SelectedValue).GetSingleValue(Of Decimal?)(Silos.Product.Fields.ITEMCOSTPRICE, True)


         Finally
         WFSV.IsSuppressEvents = False
         End Try
         ' Reached only when the load runs to its end, at which point the fields match their
         ' source.
         IsDirty = False
      End With

   End Sub

   Sub SetControlInitialValues()
   End Sub

   ''' <summary>
   ''' SubtitleText is filled only from a stored record, so for a new line on first load this
   ''' returns Nothing.
   ''' </summary>
   Function GetScreenSubTitle() As String
      Return _cfg.Fields.SubtitleText
   End Function

   ''' <summary>
   ''' Collects one message for each box whose value is below its MinValue, shows them together in a
   ''' single box, and returns True only when the list is empty. Empty boxes are skipped rather than
   ''' reported. For example, ItemQty 0 against a MinValue of 1 adds the Or Quantity (Items) line,
   ''' and the method returns False.
   ''' </summary>
   Function Main_PreSave() As Boolean
      With _cfg.Fields
         Dim errs As List(Of String) = New List(Of String)
         If .BatchQtyTextBox.Value IsNot Nothing AndAlso .BatchQtyTextBox.Value < .BatchQtyTextBox.MinValue Then errs.Add($"* Quantity (Cases) is less than the minimum value ({ .BatchQtyTextBox.MinValue})")
         If .DiscPercentTextBox.Value IsNot Nothing AndAlso .DiscPercentTextBox.Value < .DiscPercentTextBox.MinValue Then errs.Add($"* Discount is less than the minimum value ({ .DiscPercentTextBox.MinValue})")
         If .ExtraQtyTextBox.Value IsNot Nothing AndAlso .ExtraQtyTextBox.Value < .ExtraQtyTextBox.MinValue Then errs.Add($"* Extra Items is less than the minimum value ({ .ExtraQtyTextBox.MinValue})")
         If .ItemPriceTextBox.Value IsNot Nothing AndAlso .ItemPriceTextBox.Value < .ItemPriceTextBox.MinValue Then errs.Add($"* Item Price Inc VAT is less than the minimum value ({ .ItemPriceTextBox.MinValue})")
         If .ItemQtyTextBox.Value IsNot Nothing AndAlso .ItemQtyTextBox.Value < .ItemQtyTextBox.MinValue Then errs.Add($"* Or Quantity (Items) is less than the minimum value ({ .ItemQtyTextBox.MinValue})")
         If .RequestedQtyTextBox.Value IsNot Nothing AndAlso .RequestedQtyTextBox.Value < .RequestedQtyTextBox.MinValue Then errs.Add($"* Requested Items is less than the minimum value ({ .RequestedQtyTextBox.MinValue})")

         If errs.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errs))
         Return errs.Count = 0
      End With
   End Function

   ''' <summary>
   ''' Saves the line through SalesOrderLine_DutyPaid.Save using the current field values, passing
   ''' SalesOrderLineID as Nothing for a new line. On success the returned value becomes the line
   ''' ID, so later refreshes take the stored-record branch.
   ''' </summary>
   Function Main_Save() As Boolean
      With _cfg.Fields
         Dim c = RENNONOR.DataLayer.SalesOrderLine_DutyPaid.Save(.BatchSize, .ItemListPriceTextBox.Value, .ItemPriceTextBox.Value, .ItemQtyTextBox.Value, .NotesTextBox.Value, .ProductIDComboBox.SelectedValue, .SalesOrderID, .SalesOrderLineID, .RequestedQtyTextBox.Value, .WooCommerceID, .DispatchRotationNoTextBox.Value, .RelatedPurchaseOrderLineID)
         If c.Success Then
            .SalesOrderLineID = c.ReturnValue
            IsDirty = False
         Else
            ' Only non-validation failures are logged; the user sees UserErrorMessage in either
            ' case.
            If c.IsNotValidation Then MainForm.LogScreenProcResultError(c, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\DataBinder.vb", NameOf(Main_Save))
            MessageBoxHelper.ShowOK(c.UserErrorMessage)
         End If
         ' Copied whether or not the save succeeded, so the configuration reflects the latest
         ' attempt.
         _cfg.HasRowVersionValidation = c.HasRowVersionValidation
         Return c.Success
      End With
   End Function

   ''' <summary>
   ''' Deletes the current line by its ID and returns True on success. On failure it logs
   ''' non-validation errors, shows the user message and returns False.
   ''' </summary>
   Function Delete() As Boolean
      Dim c = RENNONOR.DataLayer.SalesOrderLine.Delete(_cfg.Fields.SalesOrderLineID)
      If c.Success Then Return True
      If c.IsNotValidation Then MainForm.LogScreenProcResultError(c, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderLine_DutyPaid\SalesOrderLine_DutyPaid.Editor\DataBinder.vb", NameOf(Delete))
      MessageBoxHelper.ShowOK(c.UserErrorMessage)
      Return False
   End Function

End Class
End Namespace
