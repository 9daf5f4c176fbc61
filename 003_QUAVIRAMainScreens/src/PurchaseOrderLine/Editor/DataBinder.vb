Namespace PurchaseOrderLine.Editor
''' <summary>
''' Binds one purchase order line between the data layer and the editor's fields. It loads or
''' defaults the values, checks minimums, and saves or deletes the line. A Nothing
''' PurchaseOrderLineID means a new, unsaved line.
''' </summary>
Public Class DataBinder

	Private ReadOnly _cfg As Configuration

	''' <summary>
	''' Cleared after loading and after a successful save; Delete does not clear it.
	''' </summary>
	Public Property IsDirty As Boolean = False


#Region " Construction and Destruction "

	Public Sub New(configuration As Configuration)

		With Me
			_cfg = configuration
			.IsDirty = False

		End With

	End Sub

#End Region

#Region " Screen Procedures "

	''' <summary>
	''' Loads the existing line into SCREENDATA.CACHEITEM, or sets it to Nothing for a new line.
	''' Throws ScreenDataException when the call fails or the result is not a single row; the second
	''' argument is True only for the row-count case.
	''' </summary>
	Private Sub LoadScreenData()

		With _cfg.Fields
			' Get the Screen Data

			' Check if key(s) have been loaded...
			If .PurchaseOrderLineID IsNot Nothing Then

				' Load the Screen object data...
				Dim loadedItem As QUAVIRA.Common.DAL.Framework.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID)

				' Check that the database call was successful...
				If Not loadedItem.Success Then
					Throw New QUAVIRA.Common.Structures.ScreenDataException(loadedItem, False, False)
				End If

				' Check that the required number of rows was returned (ie: 1 or many)...
				If Not loadedItem.IsSingleRow Then
					Throw New QUAVIRA.Common.Structures.ScreenDataException(loadedItem, True, False)
				End If

				' RefreshControls reads this cache item only while PurchaseOrderLineID is set,
				' which matches when it is filled here.
				SCREENDATA.CACHEITEM = loadedItem

			Else
				' NEW
				SCREENDATA.CACHEITEM = Nothing
			End If

		End With

	End Sub

	''' <summary>
	''' Fills every field for the current line. On the first pass it clears the fields and takes the
	''' line ID from the spawn parameters. An existing line is then read from the cache item, while
	''' a new line gets defaults and values copied from the parent order.
	''' </summary>
	Public Sub RefreshControls()

		With _cfg.Fields

 			'  Set all control values to Nothing (initialise all control's nullable values)
			CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
			Try

			' Fields are cleared only on the first pass. Later refreshes of a new line keep the
			' IsInitialised-guarded defaults below, but values copied from the parent order are
			' applied again on every refresh.
			If Not _cfg.IsInitialised Then

				.IsCancelled = False
				.IsConfirmed = False
				.IsDelivered = False
				.IsPending = False
				.PurchaseOrderID = Nothing
				.PurchaseOrderLineID = Nothing
				.SubtitleText = Nothing
				.BatchPriceTextBox.Value = Nothing
				.BatchQtyTextBox.Value = Nothing
				.BatchSizeTextBox.Value = Nothing
				.DeliveryRotationNoTextBox.Value = Nothing
				.ExtraQtyTextBox.Value = Nothing
				.ItemQtyTextBox.Value = Nothing
				.LinePriceTextBox.Value = Nothing
				.NotesTextBox.Value = Nothing
				.PurchaseOrderLineNoTextTextBox.Value = Nothing
				.DeliveryLocationID = Nothing
				.InBondDelivery = False
				.StockTypeID = Nothing
				.SupplierID = Nothing
				.CurrencyCodeTextBox.Value = Nothing
				.DeliveryLocationNameTextBox.Value = Nothing
				.OrderDateTimeTextBox.Value = Nothing
				.StockTypeNameTextBox.Value = Nothing
				.SupplierNameTextBox.Value = Nothing
				.ProductIDComboBox.SelectedValue = Nothing
				.SupplierQuoteIDComboBox.SelectedValue = Nothing


				' If NEW or DUPLICATE
				.PurchaseOrderLineID = _cfg.SpawnParameters.PurchaseOrderLineID

			End If

 			'  Load the Screen's data...
			LoadScreenData()

			' Close if the Screen Data value loading threw an error...
			If _cfg.IsAbortAndClose Then
				' Events were suppressed at the top of this method, so they must be switched back
				' on before this early exit; otherwise the shared WFSV setting stays True after
				' the method returns.
				CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
				Exit Sub
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.IsCancelled = SCREENDATA.CACHEITEM.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.ISCANCELLED, True)
			End If

			' If NEW, then set Data values to their DEFAULT values (if present in the ScreenScreenGroup)
			If .PurchaseOrderLineID Is Nothing Then
				If Not _cfg.IsInitialised Then
					.IsCancelled = False
				End If
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.IsConfirmed = SCREENDATA.CACHEITEM.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.ISCONFIRMED, True)
			End If

			' If NEW, then set Data values to their DEFAULT values (if present in the ScreenScreenGroup)
			If .PurchaseOrderLineID Is Nothing Then
				If Not _cfg.IsInitialised Then
					.IsConfirmed = False
				End If
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.IsDelivered = SCREENDATA.CACHEITEM.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.ISDELIVERED, True)
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.IsPending = SCREENDATA.CACHEITEM.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.ISPENDING, True)
			End If

			' If NEW, then set Data values to their DEFAULT values (if present in the ScreenScreenGroup)
			If .PurchaseOrderLineID Is Nothing Then
				If Not _cfg.IsInitialised Then
					.IsPending = False
				End If
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.PurchaseOrderID = SCREENDATA.CACHEITEM.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.PURCHASEORDERID, True)
			End If

			' If NEW, then set Data values to their DEFAULT values (if present in the ScreenScreenGroup)
			If .PurchaseOrderLineID Is Nothing Then
				If Not _cfg.IsInitialised Then
					' This must run before the parent-order lookups further down. They read
					' PurchaseOrderID to copy delivery, stock type, supplier, currency and date
					' values onto a new line.
					.PurchaseOrderID = _cfg.SpawnParameters.PurchaseOrderID
				End If
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.SubtitleText = SCREENDATA.CACHEITEM.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.SUBTITLETEXT, True)
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.BatchPriceTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.BATCHPRICE, True)
			End If

			' If NEW, then set Data values to their DEFAULT values (if present in the ScreenScreenGroup)
			If .PurchaseOrderLineID Is Nothing Then
				' On the first pass this value was just cleared and gets no default. CalcLinePrice
				' therefore runs only on a later refresh where a price is already present.
				If .BatchPriceTextBox.Value IsNot Nothing Then
					_cfg.CustomMethodResult = _cfg.CustomMethods.CalcLinePrice(.BatchPriceTextBox, Nothing)
					If _cfg.CustomMethodResult.HasMessage Then
						CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					End If
				End If
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.BatchQtyTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.BATCHQTY, True)
			End If

			' If NEW, then set Data values to their DEFAULT values (if present in the ScreenScreenGroup)
			If .PurchaseOrderLineID Is Nothing Then
				If Not _cfg.IsInitialised Then
					' A new line defaults to a batch quantity of 1. The step below recalculates
					' from this value, so the default must be set first.
					.BatchQtyTextBox.Value = 1
				End If
			End If

			' If NEW, then set Data values to their DEFAULT values (if present in the ScreenScreenGroup)
			If .PurchaseOrderLineID Is Nothing Then
				If .BatchQtyTextBox.Value IsNot Nothing Then
					_cfg.CustomMethodResult = _cfg.CustomMethods.CalcItemQty(.BatchQtyTextBox, Nothing)
					If _cfg.CustomMethodResult.HasMessage Then
						CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					End If
				End If
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.BatchSizeTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.BATCHSIZE, True)
			End If

			' If NEW, then set Data values to their DEFAULT values (if present in the ScreenScreenGroup)
			If .PurchaseOrderLineID Is Nothing Then
				' As with the batch price, the case size has no default for a new line. This runs
				' only when a value is already present from an earlier refresh.
				If .BatchSizeTextBox.Value IsNot Nothing Then
					_cfg.CustomMethodResult = _cfg.CustomMethods.CalcItemQty(.BatchSizeTextBox, Nothing)
					If _cfg.CustomMethodResult.HasMessage Then
						CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					End If
				End If
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.DeliveryRotationNoTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.DELIVERYROTATIONNO, True)
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.ExtraQtyTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.EXTRAQTY, True)
			End If

			' If NEW, then set Data values to their DEFAULT values (if present in the ScreenScreenGroup)
			If .PurchaseOrderLineID Is Nothing Then
				If Not _cfg.IsInitialised Then
					' Extra quantity defaults to 0 so the recalculation below has a value to start
					' from. Without it, the IsNot Nothing guard would skip the recalculation.
					.ExtraQtyTextBox.Value = 0
				End If
			End If

			' If NEW, then set Data values to their DEFAULT values (if present in the ScreenScreenGroup)
			If .PurchaseOrderLineID Is Nothing Then
				If .ExtraQtyTextBox.Value IsNot Nothing Then
					_cfg.CustomMethodResult = _cfg.CustomMethods.CalcItemQty(.ExtraQtyTextBox, Nothing)
					If _cfg.CustomMethodResult.HasMessage Then
						CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					End If
				End If
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.ItemQtyTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.ITEMQTY, True)
			End If

			' If NEW, then set Data values to their DEFAULT values (if present in the ScreenScreenGroup)
			If .PurchaseOrderLineID Is Nothing Then
				' This recalculates in the opposite direction (CalcBatchQty from the item
				' quantity). It runs after the CalcItemQty steps, so moving it changes which
				' quantity seeds the other.
				If .ItemQtyTextBox.Value IsNot Nothing Then
					_cfg.CustomMethodResult = _cfg.CustomMethods.CalcBatchQty(.ItemQtyTextBox, Nothing)
					If _cfg.CustomMethodResult.HasMessage Then
						CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					End If
				End If
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.LinePriceTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of Decimal?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.LINEPRICE, True)
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.NotesTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.NOTES, True)
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.PurchaseOrderLineNoTextTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.PURCHASEORDERLINENOTEXT, True)
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.DeliveryLocationID = SCREENDATA.CACHEITEM.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.DELIVERYLOCATIONID, True)
			End If

			' If NEW, then set Data values to either their DEFAULT values, or from an equivalent FieldScreenGroup Value (if present in the ScreenScreenGroup)
			If .PurchaseOrderLineID Is Nothing Then
				' Not guarded by IsInitialised, so each refresh of a new line copies this value
				' from the parent order again and replaces any edit. Each of these blocks fetches
				' the parent order separately.
				If .PurchaseOrderID IsNot Nothing Then
					.DeliveryLocationID = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.DELIVERYLOCATIONID, True)
				End If
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.InBondDelivery = SCREENDATA.CACHEITEM.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.INBONDDELIVERY, True)
			End If

			' If NEW, then set Data values to either their DEFAULT values, or from an equivalent FieldScreenGroup Value (if present in the ScreenScreenGroup)
			If .PurchaseOrderLineID Is Nothing Then
				If .PurchaseOrderID IsNot Nothing Then
					.InBondDelivery = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.INBONDDELIVERY, True)
				End If
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.StockTypeID = SCREENDATA.CACHEITEM.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.STOCKTYPEID, True)
			End If

			' If NEW, then set Data values to either their DEFAULT values, or from an equivalent FieldScreenGroup Value (if present in the ScreenScreenGroup)
			If .PurchaseOrderLineID Is Nothing Then
				If .PurchaseOrderID IsNot Nothing Then
					.StockTypeID = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.STOCKTYPEID, True)
				End If
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.SupplierID = SCREENDATA.CACHEITEM.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.SUPPLIERID, True)
			End If

			' If NEW, then set Data values to either their DEFAULT values, or from an equivalent FieldScreenGroup Value (if present in the ScreenScreenGroup)
			If .PurchaseOrderLineID Is Nothing Then
				If .PurchaseOrderID IsNot Nothing Then
					.SupplierID = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.SUPPLIERID, True)
				End If
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.CurrencyCodeTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.CURRENCYCODE, True)
			End If

			' If NEW, then set Data values to either their DEFAULT values, or from an equivalent FieldScreenGroup Value (if present in the ScreenScreenGroup)
			If .PurchaseOrderLineID Is Nothing Then
				If .PurchaseOrderID IsNot Nothing Then
					.CurrencyCodeTextBox.Value = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.CURRENCYCODE, True)
				End If
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.DeliveryLocationNameTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.DELIVERYLOCATIONNAME, True)
			End If

			' If NEW, then set Data values to either their DEFAULT values, or from an equivalent FieldScreenGroup Value (if present in the ScreenScreenGroup)
			If .PurchaseOrderLineID Is Nothing Then
				If .PurchaseOrderID IsNot Nothing Then
					.DeliveryLocationNameTextBox.Value = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.DELIVERYLOCATIONNAME, True)
				End If
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.OrderDateTimeTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of DateTime?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.ORDERDATETIME, True)
			End If

			' If NEW, then set Data values to either their DEFAULT values, or from an equivalent FieldScreenGroup Value (if present in the ScreenScreenGroup)
			If .PurchaseOrderLineID Is Nothing Then
				If .PurchaseOrderID IsNot Nothing Then
					.OrderDateTimeTextBox.Value = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of DateTime?)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.ORDERDATETIME, True)
				End If
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.StockTypeNameTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.STOCKTYPENAME, True)
			End If

			' If NEW, then set Data values to either their DEFAULT values, or from an equivalent FieldScreenGroup Value (if present in the ScreenScreenGroup)
			If .PurchaseOrderLineID Is Nothing Then
				If .PurchaseOrderID IsNot Nothing Then
					.StockTypeNameTextBox.Value = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.STOCKTYPENAME, True)
				End If
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				.SupplierNameTextBox.Value = SCREENDATA.CACHEITEM.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.SUPPLIERNAME, True)
			End If

			' If NEW, then set Data values to either their DEFAULT values, or from an equivalent FieldScreenGroup Value (if present in the ScreenScreenGroup)
			If .PurchaseOrderLineID Is Nothing Then
				If .PurchaseOrderID IsNot Nothing Then
					.SupplierNameTextBox.Value = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.PurchaseOrder.Fields.SUPPLIERNAME, True)
				End If
			End If

			' Load the ComboBox...
			' ProductIDComboBox...
			If .SupplierID IsNot Nothing Then
				' The product list depends on the supplier. With no SupplierID the combo is
				' disabled and its list is not reloaded. The first argument is True only for a new
				' line.
				.ProductIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
				SCREENDATA.ProductIDComboBox_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.Get( _
					_cfg.Fields.PurchaseOrderLineID Is Nothing _
					, True _
					, Nothing _
					, .SupplierID)

				If Not SCREENDATA.ProductIDComboBox_CACHEITEM.Success Then
					Throw New QUAVIRA.Common.Structures.ScreenDataException(SCREENDATA.ProductIDComboBox_CACHEITEM, False, False)
				End If
				.ProductIDComboBox.Initialize(SCREENDATA.ProductIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTID, QUAVIRA.Common.DAL.Silos.Product_SimpleList.Fields.PRODUCTFULLNAME)
			Else
				.ProductIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				' The saved product is selected after its list is loaded and before the quote list
				' below, which depends on this selection.
				.ProductIDComboBox.SelectedValue = SCREENDATA.CACHEITEM.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.PRODUCTID, True)
			End If
			' Load the ComboBox...
			' SupplierQuoteIDComboBox...
			If .ProductIDComboBox.SelectedValue IsNot Nothing And .StockTypeID IsNot Nothing And .SupplierID IsNot Nothing Then
				' The quote list needs a selected product, a stock type and a supplier. If any of
				' them is missing, the combo is disabled and gets no fresh list.
				.SupplierQuoteIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
				SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SupplierPrice_SimpleList.Get( _
					 _cfg.Fields.PurchaseOrderLineID Is Nothing _
					, .ProductIDComboBox.SelectedValue _
					, .StockTypeID _
					, .SupplierID)

				If Not SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM.Success Then
					Throw New QUAVIRA.Common.Structures.ScreenDataException(SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM, False, False)
				End If
				.SupplierQuoteIDComboBox.Initialize(SCREENDATA.SupplierQuoteIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.SupplierPrice_SimpleList.Fields.SUPPLIERQUOTEID, QUAVIRA.Common.DAL.Silos.SupplierPrice_SimpleList.Fields.SUPPLIERPRICETEXT)
			Else
				.SupplierQuoteIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
			End If

			' If not NEW, then get the Data values from the loaded CACHEITEM.
 			If .PurchaseOrderLineID IsNot Nothing Then
				' Set only after the quote list above has been initialised.
				.SupplierQuoteIDComboBox.SelectedValue = SCREENDATA.CACHEITEM.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.PurchaseOrderLine.Fields.SUPPLIERQUOTEID, True)
			End If

			' If NEW, then set Data values to their DEFAULT values (if present in the ScreenScreenGroup)
			If .PurchaseOrderLineID Is Nothing Then
			    If .SupplierQuoteIDComboBox.SelectedValue IsNot Nothing Then
	 				' For a new line the quote's change handler is called directly while events
	 				' are still suppressed, so its recalculations run even though no user change
	 				' raised the event. The first pass clears the selection, so this runs only
	 				' when a quote is selected once the list is loaded.
	 				_cfg.CustomMethodResult = _cfg.CustomMethods.SupplierQuoteIDComboBox_SelectedValueChanged(.SupplierQuoteIDComboBox, Nothing)
					If _cfg.CustomMethodResult.HasMessage Then
						CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					End If
				End If
			End If

			Finally
			' Every normal exit from this method must reach this line; the abort branch above
			' resets the setting itself.
			CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
			End Try

			' Finally, Set the changed flag to false (as loading/setting values can inadvertently set it to TRUE)
			Me.IsDirty = False

		End With

	End Sub

#End Region

#Region " Control Initialisation "

	' Called during form Construction.
	Public Sub SetControlInitialValues()

	End Sub

#End Region

#Region " Screen Accessor Methods "

	''' <summary>
	''' Returns Nothing for a new line, because SubtitleText is only read from a loaded row.
	''' </summary>
	Public Function GetScreenSubTitle() As String

		Return _cfg.Fields.SubtitleText

	End Function

#End Region

#Region " SAVE Methods "

	Public Function Main_PreSave() As Boolean

		Dim errors As New List(Of String)

		With _cfg.Fields

			' Check Batch Price... 
			If .BatchPriceTextBox.Value IsNot Nothing AndAlso .BatchPriceTextBox.Value < .BatchPriceTextBox.MinValue Then
				' A field left empty (Nothing) is not checked, so empty values pass. All failures
				' are collected and shown together in one message.
				errors.Add( _
					String.Format("* Batch Price is less than the minimum value ({0})", .BatchPriceTextBox.MinValue))
			End If

			' Check Quantity (Cases)... 
			If .BatchQtyTextBox.Value IsNot Nothing AndAlso .BatchQtyTextBox.Value < .BatchQtyTextBox.MinValue Then
				errors.Add( _
					String.Format("* Quantity (Cases) is less than the minimum value ({0})", .BatchQtyTextBox.MinValue))
			End If

			' Check Case Size... 
			If .BatchSizeTextBox.Value IsNot Nothing AndAlso .BatchSizeTextBox.Value < .BatchSizeTextBox.MinValue Then
				errors.Add( _
					String.Format("* Case Size is less than the minimum value ({0})", .BatchSizeTextBox.MinValue))
			End If

			' Check Extra Items... 
			If .ExtraQtyTextBox.Value IsNot Nothing AndAlso .ExtraQtyTextBox.Value < .ExtraQtyTextBox.MinValue Then
				errors.Add( _
					String.Format("* Extra Items is less than the minimum value ({0})", .ExtraQtyTextBox.MinValue))
			End If

			' Check Quantity (Items)... 
			If .ItemQtyTextBox.Value IsNot Nothing AndAlso .ItemQtyTextBox.Value < .ItemQtyTextBox.MinValue Then
				errors.Add( _
					String.Format("* Quantity (Items) is less than the minimum value ({0})", .ItemQtyTextBox.MinValue))
			End If

		End With

		' Display any errors...
		If errors.Count > 0 Then
			CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors), False)
		End If

		' True only when no minimum check failed; any failures have already been shown to the
		' user.
		Return errors.Count = 0

	End Function

	Public Function Main_Save() As Boolean

		With _cfg.Fields

			' Execute QUAVIRA.DAL procedure...
			Dim procResult As QUAVIRA.Common.DAL.Framework.ProcResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.Save( _
				 .BatchPriceTextBox.Value _
				, .BatchSizeTextBox.Value _
				, .DeliveryLocationID _
				, .DeliveryRotationNoTextBox.Value _
				, .ItemQtyTextBox.Value _
				, .NotesTextBox.Value _
				, .ProductIDComboBox.SelectedValue _
				, .PurchaseOrderID _
				, .PurchaseOrderLineID _
				, .StockTypeID _
				, .SupplierQuoteIDComboBox.SelectedValue _
				)

			' Check that the database call was successful...
			If procResult.Success Then

				' Save OK. 
				.PurchaseOrderLineID = procResult.ReturnValue
				' PurchaseOrderLineID now holds the returned ID, so a later save or refresh treats
				' this as an existing line.
				Me.IsDirty = False

			Else
				' Validation failures are only shown to the user; all other failures are also
				' logged.
				If procResult.IsNotValidation() Then
					MainForm.LogScreenProcResultError(procResult)
				End If
				CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
			End If

			' Copied whether or not the save succeeded, so the configuration holds the row-version
			' flag from this attempt even on failure.
			_cfg.HasRowVersionValidation = procResult.HasRowVersionValidation
			Return procResult.Success

		End With

	End Function

#End Region

#Region " Delete Methods "

	Public Function Delete() As Boolean

		' Uses the line ID currently held in the fields, which is Nothing for a line that has
		' never been saved.
		Dim procResult As QUAVIRA.Common.DAL.Framework.ProcResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.Delete(_cfg.Fields.PurchaseOrderLineID)

		If procResult.Success Then
			Return True
		Else
			If procResult.IsNotValidation() Then
				MainForm.LogScreenProcResultError(procResult)
			End If
			' notify user of error
			CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
			Return False
		End If

	End Function

#End Region

End Class
End Namespace
