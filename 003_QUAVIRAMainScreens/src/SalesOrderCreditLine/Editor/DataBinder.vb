' Loads one sales order credit line into the editor's fields, fills a new line's defaults from its
' parent sales order and chosen sales order line, and saves or deletes the record through the data
' layer. RefreshControls drives the load: on the first pass it clears every field and takes the
' line ID from the spawn parameters, then LoadScreenData caches the row in SCREENDATA.CacheItem.
' Each field is then read from that cached row for an existing line, or looked up from the parent
' records for a new one. Main_PreSave only checks minimum values and reports them; Main_Save does
' not call it, so callers must act on its result themselves.
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security

Namespace SalesOrderCreditLine.Editor
	Public Class DataBinder

		''' <summary>
		''' Set to False by the constructor, by a completed RefreshControls and by a successful
		''' Main_Save; nothing in this class sets it to True.
		''' </summary>
		Public Property IsDirty As Boolean = False

		''' <summary>
		''' Shared screen state: the field values and controls, spawn parameters, custom handlers
		''' and the flags this class reads and writes.
		''' </summary>
		Private ReadOnly _cfg As Configuration


		Public Sub New(configuration As Configuration)
			Me._cfg = configuration
			Me.IsDirty = False
		End Sub

		''' <summary>
		''' With a line ID, fetches that row and throws ScreenDataException unless the call succeeds
		''' and returns exactly one row. Without an ID the cache is cleared; later reads from
		''' CacheItem are all guarded by a non-null ID.
		''' </summary>
		Private Sub LoadScreenData()

			With _cfg.Fields
				If .SalesOrderCreditLineID IsNot Nothing Then
					Dim item = RENNONOR.DataLayer.SalesOrderCreditLine.Get(Nothing, Nothing, .SalesOrderCreditLineID, Nothing)
					If Not item.Success Then Throw New ScreenDataException(item)
					If Not item.IsSingleRow Then Throw New ScreenDataException(item, True, False)
					SCREENDATA.CacheItem = item
				Else
					SCREENDATA.CacheItem = Nothing
				End If
			End With

		End Sub

		''' <summary>
		''' Binds every field, in dependency order, for either an existing line or a new one, then
		''' clears IsDirty.
		''' </summary>
		Public Sub RefreshControls()

			With _cfg.Fields
				' Events stay suppressed while values are set, so the control handlers do not
				' fire; the custom handlers are called explicitly below instead. Finally restores
				' the flag on exceptions and on the abort path.
				WFSV.IsSuppressEvents = True
				Try

				' Runs only before the configuration is initialised. Later refreshes keep the
				' current line ID, so after Main_Save stores a new ID, a refresh reloads the saved
				' row.
				If Not _cfg.IsInitialised Then
					.IsCancelled = False
					.IsConfirmed = False
					.RotationNo = Nothing
					.SalesOrderCreditLineID = Nothing
					.SalesOrderID = Nothing
					.CreditTypeIDComboBox.SelectedValue = Nothing
					.NotesTextBox.Value = Nothing
					.PrivateNotesTextBox.Value = Nothing
					.ClientID = Nothing
					.DispatchLocationID = Nothing
					.PriceHasVAT = False
					.StockTypeID = Nothing
					.ClientNameTextBox.Value = Nothing
					.OrderDateTimeTextBox.Value = Nothing
					.SalesOrderLineID = Nothing
					.ProductID = Nothing
					.VATRate = Nothing
					.CreditItemPriceTextBox.Value = Nothing
					.CreditItemQtyTextBox.Value = Nothing
					.CreditLinePriceExcVATTextBox.Value = Nothing
					.CreditLinePriceIncVATTextBox.Value = Nothing
					.CreditLinePriceVATTextBox.Value = Nothing
					.ProductFullNameTextBox.Value = Nothing
					.RotationNoUnboundComboBox.SelectedValue = Nothing

					.SalesOrderCreditLineID = _cfg.SpawnParameters.SalesOrderCreditLineID
				End If

				' Must run after the ID is seeded and before any read from CacheItem.
				Call LoadScreenData()

				' When the configuration is flagged to abort, returns before any field is bound,
				' so IsDirty is left as it was.
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Exit Sub
				End If

				' Each field follows the same pattern: use the cached value when editing; for a
				' new line, apply a default only where one is given, and here only before
				' initialisation.
				If .SalesOrderCreditLineID IsNot Nothing Then .IsCancelled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrderCreditLine.Fields.IsCancelled)
				If .SalesOrderCreditLineID Is Nothing Then
					If Not _cfg.IsInitialised Then
						.IsCancelled = False
					End If
				End If
				If .SalesOrderCreditLineID IsNot Nothing Then .IsConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrderCreditLine.Fields.IsConfirmed)
				If .SalesOrderCreditLineID Is Nothing Then
					If Not _cfg.IsInitialised Then
						.IsConfirmed = False
					End If
				End If
				' A new line gets no rotation number here; it keeps the Nothing set during the
				' reset.
				If .SalesOrderCreditLineID IsNot Nothing Then .RotationNo = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderCreditLine.Fields.RotationNo)
				If .SalesOrderCreditLineID IsNot Nothing Then .SalesOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderCreditLine.Fields.SalesOrderID)
				If .SalesOrderCreditLineID Is Nothing Then
					If Not _cfg.IsInitialised Then
						.SalesOrderID = _cfg.SpawnParameters.SalesOrderID
					End If
				End If

				' The argument is True for a new line and False for an existing one. The list is
				' filled before SelectedValue is assigned, so the stored credit type can match an
				' item.
				SCREENDATA.CreditTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.CreditType_SalesOrderAction.Get(Not (.SalesOrderCreditLineID IsNot Nothing))
				If Not SCREENDATA.CreditTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.CreditTypeIDComboBox_CACHEITEM)
				.CreditTypeIDComboBox.Initialize(SCREENDATA.CreditTypeIDComboBox_CACHEITEM.Data, Silos.CreditType_SalesOrderAction.Fields.CreditTypeID, Silos.CreditType_SalesOrderAction.Fields.CreditTypeName)

				If .SalesOrderCreditLineID IsNot Nothing Then .CreditTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderCreditLine.Fields.CreditTypeID)
				' For a new line the selection was cleared on the first pass, so the custom
				' handler runs only when a value is still selected on a later refresh. Any message
				' it returns is shown to the user.
				If .SalesOrderCreditLineID Is Nothing Then
					If .CreditTypeIDComboBox.SelectedValue IsNot Nothing Then
						_cfg.CustomMethodResult = _cfg.CustomMethods.CreditTypeIDComboBox_SelectedValueChanged(.CreditTypeIDComboBox, Nothing)
						If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
					End If
				End If
				If .SalesOrderCreditLineID IsNot Nothing Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderCreditLine.Fields.Notes)
				If .SalesOrderCreditLineID IsNot Nothing Then .PrivateNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderCreditLine.Fields.PrivateNotes)
				If .SalesOrderCreditLineID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderCreditLine.Fields.ClientID)
				' For a new line, the client, dispatch location, VAT flag, stock type, client name
				' and order date are copied from the parent sales order. Each value is fetched
				' with its own Get call. The order date comes from the order's AddedDateTime.
				If .SalesOrderCreditLineID Is Nothing Then
					If .SalesOrderID IsNot Nothing Then .ClientID = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.ClientID)
				End If
				If .SalesOrderCreditLineID IsNot Nothing Then .DispatchLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderCreditLine.Fields.DispatchLocationID)
				If .SalesOrderCreditLineID Is Nothing Then
					If .SalesOrderID IsNot Nothing Then .DispatchLocationID = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.DispatchLocationID)
				End If
				If .SalesOrderCreditLineID IsNot Nothing Then .PriceHasVAT = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrderCreditLine.Fields.PriceHasVAT)
				If .SalesOrderCreditLineID Is Nothing Then
					If .SalesOrderID IsNot Nothing Then .PriceHasVAT = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.PriceHasVAT)
				End If
				If .SalesOrderCreditLineID IsNot Nothing Then .StockTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderCreditLine.Fields.StockTypeID)
				If .SalesOrderCreditLineID Is Nothing Then
					If .SalesOrderID IsNot Nothing Then .StockTypeID = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.StockTypeID)
				End If
				If .SalesOrderCreditLineID IsNot Nothing Then .ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderCreditLine.Fields.ClientName)
				If .SalesOrderCreditLineID Is Nothing Then
					If .SalesOrderID IsNot Nothing Then .ClientNameTextBox.Value = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of String)(Silos.SalesOrder.Fields.ClientName)
				End If
				If .SalesOrderCreditLineID IsNot Nothing Then .OrderDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.SalesOrderCreditLine.Fields.OrderDateTime)
				If .SalesOrderCreditLineID Is Nothing Then
					If .SalesOrderID IsNot Nothing Then .OrderDateTimeTextBox.Value = RENNONOR.DataLayer.SalesOrder.Get(.SalesOrderID).GetSingleValue(Of DateTime?)(Silos.SalesOrder.Fields.AddedDateTime)
				End If
				' The line selector button is editable only when both IDs are set. For example,
				' with ClientID 5 and StockTypeID Nothing it is disabled.
				If .ClientID IsNot Nothing And .StockTypeID IsNot Nothing Then
					.SalesOrderLineIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Editable
				Else
					.SalesOrderLineIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
				End If
				If .SalesOrderCreditLineID IsNot Nothing Then .SalesOrderLineID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderCreditLine.Fields.SalesOrderLineID)
				' Nothing here sets SalesOrderLineID for a new line, so the handler runs only when
				' a line was already chosen before this refresh.
				If .SalesOrderCreditLineID Is Nothing Then
					If .SalesOrderLineID IsNot Nothing Then
						_cfg.CustomMethodResult = _cfg.CustomMethods.SalesOrderLineIDSelector_TextChanged(.SalesOrderLineIDSelector, Nothing)
						If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
					End If
				End If
				' Runs in both cases, after SalesOrderLineID is settled, so the selector shows
				' text for the current line.
				Call SalesOrderLineIDSelector_SetDisplayValue()
				If .SalesOrderCreditLineID IsNot Nothing Then .ProductID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrderCreditLine.Fields.ProductID)
				' For a new line, the product, VAT rate, quantities and prices below are copied
				' from the chosen sales order line, each with its own Get call.
				If .SalesOrderCreditLineID Is Nothing Then
					If .SalesOrderLineID IsNot Nothing Then .ProductID = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, .SalesOrderLineID).GetSingleValue(Of Integer?)(Silos.SalesOrderLine.Fields.ProductID)
				End If
				If .SalesOrderCreditLineID IsNot Nothing Then .VATRate = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderCreditLine.Fields.VATRate)
				If .SalesOrderCreditLineID Is Nothing Then
					If .SalesOrderLineID IsNot Nothing Then .VATRate = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, .SalesOrderLineID).GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.VatRate)
				End If
				If .SalesOrderCreditLineID IsNot Nothing Then .CreditItemPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderCreditLine.Fields.CreditItemPrice)
				If .SalesOrderCreditLineID Is Nothing Then
					If .SalesOrderLineID IsNot Nothing Then .CreditItemPriceTextBox.Value = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, .SalesOrderLineID).GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.ItemPrice)
				End If
				' CalcCreditLinePrice runs after the price is copied and again after the quantity
				' is copied. On the first call the quantity box still holds its earlier value.
				If .SalesOrderCreditLineID Is Nothing Then
					If .CreditItemPriceTextBox.Value IsNot Nothing Then
						_cfg.CustomMethodResult = _cfg.CustomMethods.CalcCreditLinePrice(.CreditItemPriceTextBox, Nothing)
						If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
					End If
				End If
				If .SalesOrderCreditLineID IsNot Nothing Then .CreditItemQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderCreditLine.Fields.CreditItemQty)
				If .SalesOrderCreditLineID Is Nothing Then
					If .SalesOrderLineID IsNot Nothing Then .CreditItemQtyTextBox.Value = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, .SalesOrderLineID).GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.ItemQty)
				End If
				If .SalesOrderCreditLineID Is Nothing Then
					If .CreditItemQtyTextBox.Value IsNot Nothing Then
						_cfg.CustomMethodResult = _cfg.CustomMethods.CalcCreditLinePrice(.CreditItemQtyTextBox, Nothing)
						If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
					End If
				End If
				If .SalesOrderCreditLineID IsNot Nothing Then .CreditLinePriceExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderCreditLine.Fields.CreditLinePriceExcVAT)
				If .SalesOrderCreditLineID Is Nothing Then
					If .SalesOrderLineID IsNot Nothing Then .CreditLinePriceExcVATTextBox.Value = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, .SalesOrderLineID).GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.LinePriceExcVAT)
				End If
				' Each line total, excluding VAT, including VAT and the VAT amount, gets its own
				' validated handler right after it is copied, so later handlers see the values set
				' by earlier ones.
				If .SalesOrderCreditLineID Is Nothing Then
					If .CreditLinePriceExcVATTextBox.Value IsNot Nothing Then
						_cfg.CustomMethodResult = _cfg.CustomMethods.CreditLinePriceExcVATTextBox_Validated(.CreditLinePriceExcVATTextBox, Nothing)
						If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
					End If
				End If
				If .SalesOrderCreditLineID IsNot Nothing Then .CreditLinePriceIncVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderCreditLine.Fields.CreditLinePriceIncVAT)
				If .SalesOrderCreditLineID Is Nothing Then
					If .SalesOrderLineID IsNot Nothing Then .CreditLinePriceIncVATTextBox.Value = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, .SalesOrderLineID).GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.LinePriceIncVAT)
				End If
				If .SalesOrderCreditLineID Is Nothing Then
					If .CreditLinePriceIncVATTextBox.Value IsNot Nothing Then
						_cfg.CustomMethodResult = _cfg.CustomMethods.CreditLinePriceIncVATTextBox_Validated(.CreditLinePriceIncVATTextBox, Nothing)
						If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
					End If
				End If
				If .SalesOrderCreditLineID IsNot Nothing Then .CreditLinePriceVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrderCreditLine.Fields.CreditLinePriceVAT)
				If .SalesOrderCreditLineID Is Nothing Then
					If .SalesOrderLineID IsNot Nothing Then .CreditLinePriceVATTextBox.Value = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, .SalesOrderLineID).GetSingleValue(Of Decimal?)(Silos.SalesOrderLine.Fields.LinePriceVAT)
				End If
				If .SalesOrderCreditLineID Is Nothing Then
					If .CreditLinePriceVATTextBox.Value IsNot Nothing Then
						_cfg.CustomMethodResult = _cfg.CustomMethods.CreditLinePriceVATTextBox_Validated(.CreditLinePriceVATTextBox, Nothing)
						If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
					End If
				End If
				If .SalesOrderCreditLineID IsNot Nothing Then .ProductFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrderCreditLine.Fields.ProductFullName)
				If .SalesOrderCreditLineID Is Nothing Then
					If .SalesOrderLineID IsNot Nothing Then .ProductFullNameTextBox.Value = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, .SalesOrderLineID).GetSingleValue(Of String)(Silos.SalesOrderLine.Fields.ProductFullName)
				End If
				' The rotation handler runs last, and only if a rotation value is already
				' selected.
				If .SalesOrderCreditLineID Is Nothing Then
					If .RotationNoUnboundComboBox.SelectedValue IsNot Nothing Then
						_cfg.CustomMethodResult = _cfg.CustomMethods.RotationNoUnboundComboBox_SelectedValueChanged(.RotationNoUnboundComboBox, Nothing)
						If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
					End If
				End If

				Finally
				WFSV.IsSuppressEvents = False
				End Try
				' Reached only when the Try block completes normally. It is skipped if an
				' exception propagates or on the abort exit.
				Me.IsDirty = False

			End With

		End Sub

		Public Sub SetControlInitialValues()
		End Sub

		''' <summary>
		''' Looks up the display text for SalesOrderLineID through the search query and shows the
		''' first row's line number text. A missing ID or an empty result clears the selector. A
		''' failed query throws ScreenDataException.
		''' </summary>
		Public Sub SalesOrderLineIDSelector_SetDisplayValue()

			With _cfg.Fields
				If .SalesOrderLineID IsNot Nothing Then
					Dim searchResult = RENNONOR.DataLayer.SalesOrderLine_Search.Get(Nothing, Nothing, .SalesOrderLineID, Nothing)
					If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
					Dim x = searchResult.Data
					If GeneralHelpers.IsNotEmpty(x) Then
						.SalesOrderLineIDSelector.Value = x.Rows(0).Field(Of String)(Silos.SalesOrderLine_Search.Fields.SalesOrderLineNoText).ToString()
					Else
						.SalesOrderLineIDSelector.Value = Nothing
					End If
				Else
					.SalesOrderLineIDSelector.Value = Nothing
				End If
			End With

		End Sub

		''' <summary>
		''' Collects one message for each numeric box whose value is below its MinValue; empty boxes
		''' are skipped. For example, a quantity of -1 with a MinValue of 0 adds one message and
		''' returns False. All messages are shown together in one box.
		''' </summary>
		Public Function Main_PreSave() As Boolean
			With _cfg.Fields

				Dim msgs As New List(Of String)

				If .CreditItemPriceTextBox.Value IsNot Nothing AndAlso .CreditItemPriceTextBox.Value < .CreditItemPriceTextBox.MinValue Then
					msgs.Add($"* Credit Item Price is less than the minimum value ({.CreditItemPriceTextBox.MinValue})")
				End If

				If .CreditItemQtyTextBox.Value IsNot Nothing AndAlso .CreditItemQtyTextBox.Value < .CreditItemQtyTextBox.MinValue Then
					msgs.Add($"* Credit Item Qty is less than the minimum value ({.CreditItemQtyTextBox.MinValue})")
				End If

				If .CreditLinePriceExcVATTextBox.Value IsNot Nothing AndAlso .CreditLinePriceExcVATTextBox.Value < .CreditLinePriceExcVATTextBox.MinValue Then
					msgs.Add($"* Credit Line Price Exc VAT is less than the minimum value ({.CreditLinePriceExcVATTextBox.MinValue})")
				End If

				If .CreditLinePriceIncVATTextBox.Value IsNot Nothing AndAlso .CreditLinePriceIncVATTextBox.Value < .CreditLinePriceIncVATTextBox.MinValue Then
					msgs.Add($"* Credit Line Price Inc VAT is less than the minimum value ({.CreditLinePriceIncVATTextBox.MinValue})")
				End If

				If .CreditLinePriceVATTextBox.Value IsNot Nothing AndAlso .CreditLinePriceVATTextBox.Value < .CreditLinePriceVATTextBox.MinValue Then
					msgs.Add($"* Credit Line Price VAT is less than the minimum value ({.CreditLinePriceVATTextBox.MinValue})")
				End If


				' Returns True only when no message was collected.
				If msgs.Count > 0 Then
					MessageBoxHelper.ShowOK(String.Join(vbCrLf, msgs))
				End If

				Return msgs.Count = 0

			End With
		End Function

		''' <summary>
		''' Sends the current field values to the save procedure and returns whether it succeeded.
		''' </summary>
		Public Function Main_Save() As Boolean

			With _cfg.Fields
				Dim result As ProcResult
				result = RENNONOR.DataLayer.SalesOrderCreditLine.Save(.CreditItemPriceTextBox.Value, .CreditItemQtyTextBox.Value, .CreditLinePriceExcVATTextBox.Value, .CreditLinePriceIncVATTextBox.Value, .CreditLinePriceVATTextBox.Value, .CreditTypeIDComboBox.SelectedValue, CType(.NotesTextBox.Value, String), CType(.PrivateNotesTextBox.Value, String), .ProductID, .RotationNo, .SalesOrderCreditLineID, .SalesOrderID, .SalesOrderLineID)
				' Only errors other than validation errors are logged. The user sees the error
				' message in both cases.
				If Not result.Success Then
					If result.IsNotValidation Then
						MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\DataBinder.vb", "Main_Save")
					End If
					MessageBoxHelper.ShowOK(result.UserErrorMessage())
				Else
					' The returned value becomes the line ID, so a new record is handled as an
					' existing one from then on.
					.SalesOrderCreditLineID = result.ReturnValue
					IsDirty = False
				End If
				' Copied whether the save succeeded or failed, so the caller can check for a row
				' version conflict after a failure.
				_cfg.HasRowVersionValidation = result.HasRowVersionValidation
				Return result.Success

			End With

		End Function

		''' <summary>
		''' Deletes the current line by its ID. On failure it logs errors other than validation
		''' errors, shows the user the error message and returns False.
		''' </summary>
		Public Function Delete() As Boolean
			With _cfg.Fields
				Dim result As ProcResult = RENNONOR.DataLayer.SalesOrderCreditLine.Delete(.SalesOrderCreditLineID)
				If Not result.Success Then
					If result.IsNotValidation Then
						MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\SalesOrderCreditLine\SalesOrderCreditLine.Editor\DataBinder.vb", "Delete")
					End If
					MessageBoxHelper.ShowOK(result.UserErrorMessage())
					Return False
				Else
					Return True
				End If
			End With
		End Function

	End Class
End Namespace
