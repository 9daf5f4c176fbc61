' Loads one sales order line into the broking editor's fields, checks the entered values, and
' saves or deletes the line. RefreshControls calls LoadScreenData to put the line's row in
' SCREENDATA.CacheItem, then copies its columns into _cfg.Fields. A new line (no SalesOrderLineID)
' instead gets defaults, spawn parameters and values read from its parent sales order.
' Main_PreSave returns False when a filled value is below its control's minimum, so a caller can
' skip Main_Save. Main_Save writes the new ID back into Fields, so the next refresh loads the
' saved row.
Option Explicit On

Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers

Namespace SalesOrderLine_Broking.Editor

	Public Class DataBinder

#Region "Construction etc"

		''' <summary>
		''' Shared configuration holding the bound Fields, spawn parameters, custom methods and the
		''' screen flags this class reads and sets.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Cleared at the end of a completed refresh and after a successful save.
		''' </summary>
		Public Property IsDirty As Boolean = False

		Public Sub New(configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

		''' <summary>
		''' Loads screen data (tables) into the 'ScreenData'.
		''' </summary>
		Private Sub LoadScreenData()
			' With an ID set, fetches the line and throws unless the fetch succeeded and returned
			' a single row. With no ID, clears the cache; RefreshControls only reads the cache
			' when the ID is set.
			Dim fields As Fields = _cfg.Fields
			' Load the CacheItem
			If fields.SalesOrderLineID IsNot Nothing Then
				Dim cacheItem = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, fields.SalesOrderLineID)
				If cacheItem.Success = False Then
					Throw New Structures.ScreenDataException(cacheItem)
				End If
				If cacheItem.IsSingleRow = False Then
					Throw New Structures.ScreenDataException(cacheItem, True)
				End If
				SCREENDATA.CacheItem = cacheItem
			Else
				SCREENDATA.CacheItem = Nothing
			End If
		End Sub
#End Region

		''' <summary>
		''' Set controls form data.
		''' </summary>
		Public Sub RefreshControls()
			' Field values are bound in a fixed order. Later steps, such as the product list and
			' the custom handlers, depend on SalesOrderID and the quantities set earlier.
			Dim fields As Fields = _cfg.Fields
			' Fetch data to show
			CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
			Try
			' Reset happens on first load only. Later refreshes keep the current SalesOrderLineID,
			' so a line saved by Main_Save is reloaded from the database.
			If _cfg.IsInitialised = False Then
				' Not loaded - sets default values for initial screen load.
				fields.BatchSize = Nothing
				fields.IsCancelled = False
				fields.IsConfirmed = False
				fields.SalesOrderID = Nothing
				fields.SalesOrderLineID = Nothing
				fields.SubtitleText = Nothing
				fields.StockQtyTrafficLightID = Nothing
				fields.BatchQtyTextBox.Value = Nothing
				fields.BrokingItemPriceTextBox.Value = Nothing
				fields.BrokingLinePriceTextBox.Value = Nothing
				fields.ExtraQtyTextBox.Value = Nothing
				fields.ItemListPriceTextBox.Value = Nothing
				fields.ItemPriceTextBox.Value = Nothing
				fields.ItemQtyTextBox.Value = Nothing
				fields.LinePriceTextBox.Value = Nothing
				fields.NotesTextBox.Value = Nothing
				fields.StockQtyTextBox.Value = Nothing
				fields.TotalOutstandingQtyTextBox.Value = Nothing
				fields.PriceHasVAT = False
				fields.DispatchLocationNameTextBox.Value = Nothing
				fields.ProductIDComboBox.SelectedValue = Nothing
				fields.SaleByUserDisplayNameTextBox.Value = Nothing
				' Transfer spawn parameters
				fields.SalesOrderLineID = _cfg.SpawnParameters.SalesOrderLineID
			End If
			' Runs after the spawn ID has been copied in, so on first load an existing line is
			' fetched by that ID.
			LoadScreenData()
			If _cfg.IsAbortAndClose Then
				CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
				Exit Sub
			End If
			If fields.SalesOrderLineID IsNot Nothing Then
				' Each column is read from the cached row only for an existing line. The matching
				' block for a new line follows it.
				fields.BatchSize = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLine.Fields.BatchSize)
			End If
			If fields.SalesOrderLineID IsNot Nothing Then
				fields.IsCancelled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLine.Fields.IsCancelled)
			End If
			If fields.SalesOrderLineID IsNot Nothing Then
				fields.IsConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLine.Fields.IsConfirmed)
			End If
			If fields.SalesOrderLineID Is Nothing Then
				If _cfg.IsInitialised = False Then
					fields.IsConfirmed = False
				End If
			End If
			If fields.SalesOrderLineID IsNot Nothing Then
				fields.SalesOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLine.Fields.SalesOrderID)
			End If
			' A new line takes its parent order from the spawn parameters, but only on first load.
			If fields.SalesOrderLineID Is Nothing Then
				If _cfg.IsInitialised = False Then
					fields.SalesOrderID = _cfg.SpawnParameters.SalesOrderID
				End If
			End If
			If fields.SalesOrderLineID IsNot Nothing Then
				fields.SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrderLine.Fields.SubtitleText)
			End If
			If fields.SalesOrderLineID IsNot Nothing Then
				fields.BatchQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.SalesOrderLine.Fields.BatchQty)
			End If
			If fields.SalesOrderLineID Is Nothing Then
				If _cfg.IsInitialised = False Then
					' New-line defaults on first load: BatchQty 0, ExtraQty 0, ItemQty 1.
					fields.BatchQtyTextBox.Value = 0
				End If
			End If
			' Events are suppressed, so for a new line the Validated handler is called directly,
			' with a null event argument, to run its dependent logic. Any message it returns is
			' shown. This check tests only for a non-null value, so it runs on every refresh of a
			' new line, not just the first.
			If fields.SalesOrderLineID Is Nothing Then
				If fields.BatchQtyTextBox.Value IsNot Nothing Then
					_cfg.CustomMethodResult = _cfg.CustomMethods.BatchQtyTextBox_Validated(fields.BatchQtyTextBox, Nothing)
					If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
				End If
			End If
			If fields.SalesOrderLineID IsNot Nothing Then
				fields.BrokingItemPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.SalesOrderLine.Fields.BrokingItemPrice)
			End If
			' On first load BrokingItemPrice was cleared, so this handler is skipped unless an
			' earlier handler has set a value.
			If fields.SalesOrderLineID Is Nothing Then
				If fields.BrokingItemPriceTextBox.Value IsNot Nothing Then
					_cfg.CustomMethodResult = _cfg.CustomMethods.BrokingItemPriceTextBox_Validated(fields.BrokingItemPriceTextBox, Nothing)
					If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
				End If
			End If
			If fields.SalesOrderLineID IsNot Nothing Then
				fields.BrokingLinePriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.SalesOrderLine.Fields.BrokingLinePrice)
			End If
			If fields.SalesOrderLineID IsNot Nothing Then
				fields.ExtraQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.SalesOrderLine.Fields.ExtraQty)
			End If
			If fields.SalesOrderLineID Is Nothing Then
				If _cfg.IsInitialised = False Then
					fields.ExtraQtyTextBox.Value = 0
				End If
			End If
			If fields.SalesOrderLineID Is Nothing Then
				If fields.ExtraQtyTextBox.Value IsNot Nothing Then
					_cfg.CustomMethodResult = _cfg.CustomMethods.ExtraQtyTextBox_Validated(fields.ExtraQtyTextBox, Nothing)
					If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
				End If
			End If
			If fields.SalesOrderLineID IsNot Nothing Then
				fields.ItemListPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.SalesOrderLine.Fields.ItemListPrice)
			End If
			If fields.SalesOrderLineID IsNot Nothing Then
				fields.ItemPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.SalesOrderLine.Fields.ItemPrice)
			End If
			' Same as the broking price: this handler runs only if the value is non-null by this
			' point.
			If fields.SalesOrderLineID Is Nothing Then
				If fields.ItemPriceTextBox.Value IsNot Nothing Then
					_cfg.CustomMethodResult = _cfg.CustomMethods.ItemPriceTextBox_Validated(fields.ItemPriceTextBox, Nothing)
					If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
				End If
			End If
			If fields.SalesOrderLineID IsNot Nothing Then
				fields.ItemQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.SalesOrderLine.Fields.ItemQty)
			End If
			If fields.SalesOrderLineID Is Nothing Then
				If _cfg.IsInitialised = False Then
					fields.ItemQtyTextBox.Value = 1
				End If
			End If
			If fields.SalesOrderLineID Is Nothing Then
				If fields.ItemQtyTextBox.Value IsNot Nothing Then
					_cfg.CustomMethodResult = _cfg.CustomMethods.ItemQtyTextBox_Validated(fields.ItemQtyTextBox, Nothing)
					If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
				End If
			End If
			If fields.SalesOrderLineID IsNot Nothing Then
				fields.LinePriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.SalesOrderLine.Fields.LinePrice)
			End If
			If fields.SalesOrderLineID IsNot Nothing Then
				fields.NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrderLine.Fields.Notes)
			End If
			If fields.SalesOrderLineID IsNot Nothing Then
				fields.PriceHasVAT = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLine.Fields.PriceHasVAT)
			End If
			' A new line inherits PriceHasVAT, DispatchLocationName and SaleByUserDisplayName from
			' its order. Each of the three calls fetches the order separately.
			If fields.SalesOrderLineID Is Nothing Then
				If fields.SalesOrderID IsNot Nothing Then
					fields.PriceHasVAT = RENNONOR.DataLayer.SalesOrder.Get(fields.SalesOrderID).GetSingleValue(Of Boolean)(DAL.Silos.SalesOrder.Fields.PriceHasVAT)
				End If
			End If
			If fields.SalesOrderLineID IsNot Nothing Then
				fields.DispatchLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrderLine.Fields.DispatchLocationName)
			End If
			If fields.SalesOrderLineID Is Nothing Then
				If fields.SalesOrderID IsNot Nothing Then
					fields.DispatchLocationNameTextBox.Value = RENNONOR.DataLayer.SalesOrder.Get(fields.SalesOrderID).GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.DispatchLocationName)
				End If
			End If
			' The product list needs a sales order. It is loaded by order and line ID, and the
			' combo's dependency permission is Read. Without an order the permission is None and
			' no list is loaded.
			If fields.SalesOrderID IsNot Nothing Then
				' Set permissions
				fields.ProductIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
				' Load data
				SCREENDATA.ProductIDComboBox_CACHEITEM = RENNONOR.DataLayer.Product_BySalesOrder.Get(fields.SalesOrderID, fields.SalesOrderLineID)
				If SCREENDATA.ProductIDComboBox_CACHEITEM.Success = False Then
					Throw New Structures.ScreenDataException(SCREENDATA.ProductIDComboBox_CACHEITEM)
				End If
				' The list is initialised with ProductID as the value column and ProductFullName
				' as the display column, before the selection is set below.
				fields.ProductIDComboBox.Initialize(SCREENDATA.ProductIDComboBox_CACHEITEM.Data, DAL.Silos.Product_BySalesOrder.Fields.ProductID, DAL.Silos.Product_BySalesOrder.Fields.ProductFullName)
			Else
				' Set permissions
				fields.ProductIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.None
			End If
			If fields.SalesOrderLineID IsNot Nothing Then
				fields.ProductIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLine.Fields.ProductID)
			End If
			' For a new line, the selection-changed handler runs only when a product is already
			' selected, for example one kept from an earlier refresh.
			If fields.SalesOrderLineID Is Nothing Then
				If fields.ProductIDComboBox.SelectedValue IsNot Nothing Then
					_cfg.CustomMethodResult = _cfg.CustomMethods.ProductIDComboBox_SelectedValueChanged(fields.ProductIDComboBox, Nothing)
					If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
				End If
			End If
			If fields.SalesOrderLineID IsNot Nothing Then
				fields.SaleByUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrderLine.Fields.SaleByUserDisplayName)
			End If
			If fields.SalesOrderLineID Is Nothing Then
				If fields.SalesOrderID IsNot Nothing Then
					fields.SaleByUserDisplayNameTextBox.Value = RENNONOR.DataLayer.SalesOrder.Get(fields.SalesOrderID).GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.SaleByUserDisplayName)
				End If
			End If

			Finally
			CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
			End Try
			' Reached only when the refresh completes, so loaded values do not count as user
			' edits.
			IsDirty = False
		End Sub

		Public Sub SetControlInitialValues()
		End Sub

#Region "Custom methods"


#End Region

		''' <summary>
		''' SubtitleText is filled only from an existing line's row; on first load it is cleared to
		''' Nothing.
		''' </summary>
		Public Function GetScreenSubTitle() As String
			Dim fields As Fields = _cfg.Fields
			GetScreenSubTitle = fields.SubtitleText
		End Function

#Region "Save and Delete"

		''' <summary>
		''' Collects one message for each filled value below its control's MinValue; empty values
		''' are not checked. All messages are shown together, joined by line breaks. For example,
		''' ItemQty 0 with a MinValue of 1 adds one message and the function returns False.
		''' </summary>
		Public Function Main_PreSave() As Boolean
			Dim fields As Fields = _cfg.Fields
			Dim invalidFields As New List(Of String)
			If fields.BatchQtyTextBox.Value IsNot Nothing Then
				If fields.BatchQtyTextBox.Value < fields.BatchQtyTextBox.MinValue Then
					invalidFields.Add(String.Format("* Quantity (Cases) is less than the minimum value ({0})", fields.BatchQtyTextBox.MinValue))
				End If
			End If
			If fields.BrokingItemPriceTextBox.Value IsNot Nothing Then
				If fields.BrokingItemPriceTextBox.Value < fields.BrokingItemPriceTextBox.MinValue Then
					invalidFields.Add(String.Format("* Broking Item Price is less than the minimum value ({0})", fields.BrokingItemPriceTextBox.MinValue))
				End If
			End If
			If fields.ExtraQtyTextBox.Value IsNot Nothing Then
				If fields.ExtraQtyTextBox.Value < fields.ExtraQtyTextBox.MinValue Then
					invalidFields.Add(String.Format("* Extra Items is less than the minimum value ({0})", fields.ExtraQtyTextBox.MinValue))
				End If
			End If
			If fields.ItemPriceTextBox.Value IsNot Nothing Then
				If fields.ItemPriceTextBox.Value < fields.ItemPriceTextBox.MinValue Then
					invalidFields.Add(String.Format("* Commission Exc VAT is less than the minimum value ({0})", fields.ItemPriceTextBox.MinValue))
				End If
			End If
			If fields.ItemQtyTextBox.Value IsNot Nothing Then
				If fields.ItemQtyTextBox.Value < fields.ItemQtyTextBox.MinValue Then
					invalidFields.Add(String.Format("* Or Quantity (Items) is less than the minimum value ({0})", fields.ItemQtyTextBox.MinValue))
				End If
			End If
			If invalidFields.Count > 0 Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, invalidFields))
			Return (invalidFields.Count = 0)
		End Function

		''' <summary>
		''' Sends the current field values to the broking save. On success the returned value
		''' becomes SalesOrderLineID, turning a new line into an existing one, and IsDirty is
		''' cleared.
		''' </summary>
		Public Function Main_Save() As Boolean
			Dim fields As Fields = _cfg.Fields
			Dim result As DAL.Framework.ProcResult = RENNONOR.DataLayer.SalesOrderLine_Broking.Save(fields.BatchSize, fields.BrokingItemPriceTextBox.Value, fields.ItemPriceTextBox.Value, fields.ItemQtyTextBox.Value, fields.NotesTextBox.Value, fields.ProductIDComboBox.SelectedValue, fields.SalesOrderID, fields.SalesOrderLineID)
			If result.Success Then
				fields.SalesOrderLineID = result.ReturnValue
				IsDirty = False
			Else
				' Only non-validation failures are logged; the user message is shown for every
				' failure.
				If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
				CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage)
			End If
			' Copied whether the save succeeded or failed.
			_cfg.HasRowVersionValidation = result.HasRowVersionValidation
			Return result.Success
		End Function

		''' <summary>
		''' Deletes the line by the current SalesOrderLineID. Errors are handled as in Main_Save.
		''' Fields and IsDirty are left as they are.
		''' </summary>
		Public Function Delete() As Boolean
			Dim result As DAL.Framework.ProcResult = RENNONOR.DataLayer.SalesOrderLine.Delete(_cfg.Fields.SalesOrderLineID)
			If result.Success Then
				Return True
			Else
				If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
				CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage)
				Return False
			End If
		End Function

#End Region

	End Class

End Namespace
