' Binds one sales order to the screen's controls and writes edits back through the data layer.
' RefreshControls clears the fields on first load, reads the order record into the shared
' SCREENDATA cache item through LoadScreenData, then copies each column into _cfg.Fields and fills
' the dependent combo boxes. For an unsaved order it instead runs custom methods on values already
' entered. Each Refresh_ grid method loads one child list, adds bookkeeping columns and merges
' back rows that failed the previous grid save; SalesOrderLineGrid_Save records those rows in
' ErrorData. The PreSave functions check minimums before the Save functions call the data layer,
' and the report methods build tab reports from the current SalesOrderID.
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures

Namespace SalesOrder.Details

	''' <summary>
	''' Holds no screen data of its own apart from IsDirty. Every read and write goes through
	''' _cfg.Fields, the shared SCREENDATA holder or the per-grid _DATA holders, so callers see
	''' results there rather than in return values. The only exceptions are the Boolean results of
	''' the PreSave and Save functions.
	''' </summary>
	Public Class DataBinder

		''' <summary>
		''' The screen configuration shared with the rest of the screen. It supplies the field
		''' values and controls, the initialisation and abort flags, the spawn parameters and the
		''' custom methods that are invoked while loading.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Cleared after a complete RefreshControls pass and after each successful Main_Save or
		''' DeliveryDetails_Save. None of the code shown here sets it to True.
		''' </summary>
		Public Property IsDirty As Boolean = False

		''' <summary>
		''' Only stores the configuration. Nothing is loaded until RefreshControls is called.
		''' </summary>
		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

		''' <summary>
		''' Fetches the single sales order row for the current SalesOrderID into
		''' SCREENDATA.CacheItem, which every later read in RefreshControls depends on. A new order
		''' has no ID, so the holder is set to Nothing instead.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				If .SalesOrderID.HasValue Then
					' SalesOrderID is an Integer? here. The data layer returns a cache item that
					' wraps the result set together with a success flag.
					Dim cacheItem As Framework.CacheItem = RENNONOR.DATALAYER.SalesOrder.Get(.SalesOrderID)
					If Not cacheItem.Success Then
						' A failed query and a query that returns the wrong number of rows both
						' throw. Only the row-count case passes True as the second constructor
						' flag, which keeps the two failures apart for whoever handles the
						' exception.
						Throw New ScreenDataException(cacheItem, False, False)
					End If
					' Zero rows or several rows are both rejected, because the reads below take
					' single values and assume exactly one row.
					If Not cacheItem.IsSingleRow Then
						Throw New ScreenDataException(cacheItem, True, False)
					End If
					' Stored in shared state rather than returned, so RefreshControls and any
					' other code that reads SCREENDATA see the same snapshot.
					SCREENDATA.CacheItem = cacheItem
				Else
					' No record exists for a new order. Every read in RefreshControls is guarded
					' by SalesOrderID.HasValue, so this Nothing is never dereferenced there.
					SCREENDATA.CacheItem = Nothing
				End If
			End With
		End Sub

		''' <summary>
		''' Rebuilds every main control from the order record. It runs in three phases: clear on
		''' first load, load the record, then assign values, lists and enable states. For a saved
		''' order, values come from the cache item. For an unsaved order, most controls keep their
		''' current contents, and custom methods are re-run on whatever the user has entered.
		''' </summary>
		Public Sub RefreshControls()

			With _cfg.Fields

				' Raised before any control is written, so that all the programmatic assignments
				' below run with it set. The Finally block lowers it again even when a
				' ScreenDataException escapes partway through.
				WFSV.IsSuppressEvents = True
				Try

#Region "[Enable/Load/Clear] Main Controls"

#Region "[Clear] Fields, ComboBoxes, Text(Box|Labels) & DatePickers"

				' The clear block runs only before the configuration is initialised. On later
				' refreshes of an unsaved order, the user's entries survive and feed the
				' custom-method branches further down.
				If Not _cfg.IsInitialised Then
					.ClientBalanceTrafficLightID = Nothing
					.ClientInvoiceSummaryID = Nothing
					.ClientTypeID = Nothing
					.DeliveryLocationID = Nothing
					.HasDeliveryPrice = False
					.HasDispatchNote = False
					.HasGiftVoucher = False
					.HasLineItem = False
					.HasNegativeMarginLine = False
					.HasRelatedBondedPickList = False
					.HasStockReturnCreditLineItem = False
					.IsAllDispatched = False
					.IsBonded = False
					.IsBroking = False
					.IsCancelled = False
					.IsConfirmed = False
					.IsConfirmedDutyOnly = False
					.IsDispatched = False
					.IsDispatchTilburyDutyPaid = False
					.IsDutyOnly = False
					.IsDutyPaid = False
					.IsDutyPaidDispatchFromBond = False
					.IsFullyPaid = False
					.IsIncomplete = False
					.IsNotAnonymous = False
					.IsNotConfirmed = False
					.IsNotFullyPaid = False
					.IsNotWWAgency = False
					.IsPositiveTotalReceiptAmt = False
					.IsTilburyDispatch = False
					.IsWWAgency = False
					.MarginInclDeliveryFloorPercent = Nothing
					.MarginInclDeliveryPercent = Nothing
					.OrderStatusID = Nothing
					.ParentClientTypeID = Nothing
					.RelatedPickListID = Nothing
					.SaleByUID = Nothing
					.SaleLocationID = Nothing
					' Cleared here along with everything else. It is restored from the spawn
					' parameters at the end of this block, before LoadScreenData reads it.
					.SalesOrderID = Nothing
					.SalesOrderNo = Nothing
					.StockTypeID = Nothing
					.SubtitleText = Nothing
					.TrafficLightID = Nothing
					.WooCommerceID = Nothing

					.BondedPickListRefTextBox.Value = Nothing
					.ClientBalanceTextBox.Value = Nothing
					.ClientPORefTextBox.Value = Nothing
					.ClientTypeNameTextBox.Value = Nothing
					.CreditExcVATTextBox.Value = Nothing
					.CreditIncVATTextBox.Value = Nothing
					.CreditVATTextBox.Value = Nothing
					.DefaultDiscPercentTextBox.Value = Nothing
					.DeliveryExcVatTextBox.Value = Nothing
					.DeliveryIncVATTextBox.Value = Nothing
					.DeliveryLocationNameTextBox.Value = Nothing
					.DeliveryVATTextBox.Value = Nothing
					.GoodsExcVATTextBox.Value = Nothing
					.GoodsIncVATTextBox.Value = Nothing
					.GoodsVATTextBox.Value = Nothing
					.InvoiceDateTextBox.Value = Nothing
					.InvoiceDueDateDatePicker.Value = Nothing
					.MagicNoTextBox.Value = Nothing
					.NetTotalExcVATTextBox.Value = Nothing
					.NetTotalIncVATTextBox.Value = Nothing
					.NetTotalVATTextBox.Value = Nothing
					.OrderDateTimeTextBox.Value = Nothing
					.OrderStatusNameTextBox.Value = Nothing
					.PaymentMethodNameTextBox.Value = Nothing
					.SaleByUserInitialsTextBox.Value = Nothing
					.SaleLocationNameTextBox.Value = Nothing
					.SalesOrderNoTextTextBox.Value = Nothing
					.SellingClientID = Nothing
					.StockTypeNameTextBox.Value = Nothing
					.TotalBatchQtyTextBox.Value = Nothing
					.TotalCaseEquivalentsTextBox.Value = Nothing
					.TotalDiscAmtTextBox.Value = Nothing
					.TotalDiscPercentTextBox.Value = Nothing
					.TotalExcVATTextBox.Value = Nothing
					.TotalIncVATTextBox.Value = Nothing
					.TotalItemQtyTextBox.Value = Nothing
					.TotalReceiptAmtTextBox.Value = Nothing
					.TotalVATTextBox.Value = Nothing
					.TotalVolumeTextBox.Value = Nothing
					.TotalWeightTextBox.Value = Nothing
					.WooCommerceNoTextBox.Value = Nothing

					' Also cleared here, because it drives visibility and enable states. It is
					' later set either from the order record or from the chosen stock type.
					.IsDutyOnlyOrBrokingDutyPaid = False

					' The selector IDs and combo selections are reset as well, so the dependent
					' lists further down start disabled until a client or stock type is known.
					.ClientID = Nothing
					.DispatchLocationIDComboBox.SelectedValue = Nothing
					.InvoiceAddressIDComboBox.SelectedValue = Nothing
					.OrderContactIDComboBox.SelectedValue = Nothing
					.WooCommerceErrorMessageTextBox.Value = Nothing

					.DeliveryClientID = Nothing
					.PrevDeliveryMethodID = Nothing
					.PrevOverrideDeliveryCost = Nothing
					.PrevScheduledDispatchDate = Nothing
					.AccountManagerUserDisplayNameTextBox.Value = Nothing
					.CalcDeliveryCostTextBox.Value = Nothing
					.DeliveryFirstNameTextBox.Value = Nothing
					.DeliveryLastNameTextBox.Value = Nothing
					.DeliveryMethodIDComboBox.SelectedValue = Nothing
					.GiftMsgTextBox.Value = Nothing
					.LastDispatchDateTimeTextBox.Value = Nothing
					.OverrideDeliveryCostTextBox.Value = Nothing
					.PersonalMsgTextBox.Value = Nothing
					.PickListMsgTextBox.Value = Nothing
					.PreferredDeliveryDayTextBox.Value = Nothing
					.ScheduledDispatchDateDatePicker.Value = Nothing


					.DeliveryAddressIDComboBox.SelectedValue = Nothing
					.DeliveryContactIDComboBox.SelectedValue = Nothing
					.CustomerPurchaseRefTextBox.Value = Nothing
					.DeliveryAddressTextTextBox.Value = Nothing
					.DeliveryContactNameTextBox.Value = Nothing
					.DeliveryContactPhoneTextBox.Value = Nothing
					.DeliveryInstructionsTextBox.Value = Nothing
					.DeliveryMethodTextTextBox.Value = Nothing
					.DeliveryPointNameTextBox.Value = Nothing
					.AddedTextTextBox.Value = Nothing
					.CancelledTextTextBox.Value = Nothing
					.ConfirmedTextTextBox.Value = Nothing
					.LastUpdatedTextTextBox.Value = Nothing

					' Must be the last step of the clear block. LoadScreenData uses this ID to
					' decide between loading a record and treating the screen as a new order. A
					' Nothing spawn parameter therefore opens an empty new order.
					.SalesOrderID = _cfg.SpawnParameters.SalesOrderID

				End If

#End Region

				' Must follow the clear block, because it reads the SalesOrderID the block has
				' just restored. Any data-layer failure throws out of the Try, the Finally still
				' resets the event flag, and IsDirty is left unchanged.
				LoadScreenData()

				' When the configuration asks to abort, the method returns before any control is
				' loaded. The explicit reset duplicates what the Finally block does on Exit Sub,
				' and IsDirty is not cleared on this path.
				If _cfg.IsAbortAndClose Then

					WFSV.IsSuppressEvents = False
					Exit Sub

				End If

#Region "[Load/Add] Fields, ComboBoxes, Text(Box|Labels) & DatePickers"

#Region "[Load/Add] Main Controls"

#Region "[Load/Add] Fields, ComboBoxes, Text(Box|Labels) & DatePickers"

				' From here on, each value is read from the single-row cache item by its field
				' constant. The True argument is passed on every read of the order record.
				If .SalesOrderID.HasValue Then
					.ClientBalanceTrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.CLIENTBALANCETRAFFICLIGHTID, True)
					.ClientInvoiceSummaryID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.CLIENTINVOICESUMMARYID, True)
					.ClientTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.CLIENTTYPEID, True)
					.DeliveryLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.DELIVERYLOCATIONID, True)
					.HasDeliveryPrice = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.HASDELIVERYPRICE, True)
					.HasDispatchNote = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.HASDISPATCHNOTE, True)
				End If

				' For a new order on first load these flags are forced to False. Once the
				' configuration is initialised, an unsaved order keeps whatever values the flags
				' already had.
				If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then
					.HasDispatchNote = False
				End If

				If .SalesOrderID.HasValue Then
					.HasGiftVoucher = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.HASGIFTVOUCHER, True)
				End If

				If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then
					.HasGiftVoucher = False
				End If

				If .SalesOrderID.HasValue Then
					.HasLineItem = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.HASLINEITEM, True)
				End If

				' Same pattern as the other flags: a saved order takes the stored value, and a new
				' order on first load gets False.
				If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then
					.HasLineItem = False
				End If

				If .SalesOrderID.HasValue Then
					.HasNegativeMarginLine = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.HASNEGATIVEMARGINLINE, True)
				End If

				If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then
					.HasNegativeMarginLine = False
				End If

				If .SalesOrderID.HasValue Then
					.HasRelatedBondedPickList = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.HASRELATEDBONDEDPICKLIST, True)
					.HasStockReturnCreditLineItem = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.HASSTOCKRETURNCREDITLINEITEM, True)
					' Several flags are loaded together with no matching reset, so for a new order
					' they keep the False set by the clear block on first load.
					.IsAllDispatched = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISALLDISPATCHED, True)
					.IsBonded = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISBONDED, True)
					.IsBroking = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISBROKING, True)
					.IsCancelled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISCANCELLED, True)
				End If

				If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then
					.IsCancelled = False
				End If

				If .SalesOrderID.HasValue Then
					.IsConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISCONFIRMED, True)
				End If

				If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then
					.IsConfirmed = False
				End If

				If .SalesOrderID.HasValue Then
					.IsConfirmedDutyOnly = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISCONFIRMEDDUTYONLY, True)
					.IsDispatched = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISDISPATCHED, True)
				End If

				If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then
					.IsDispatched = False
				End If

				If .SalesOrderID.HasValue Then
					.IsDispatchTilburyDutyPaid = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISDISPATCHTILBURYDUTYPAID, True)
					.IsDutyOnly = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISDUTYONLY, True)
					.IsDutyPaid = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISDUTYPAID, True)
				End If

				If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then
					.IsDutyPaid = False
				End If

				If .SalesOrderID.HasValue Then
					.IsDutyPaidDispatchFromBond = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISDUTYPAIDDISPATCHFROMBOND, True)
				End If

				If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then
					.IsDutyPaidDispatchFromBond = False
				End If

				If .SalesOrderID.HasValue Then
					.IsFullyPaid = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISFULLYPAID, True)
				End If

				If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then
					.IsFullyPaid = False
				End If

				If .SalesOrderID.HasValue Then
					.IsIncomplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISINCOMPLETE, True)
					.IsNotAnonymous = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISNOTANONYMOUS, True)
				End If

				If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then
					.IsNotAnonymous = False
				End If

				If .SalesOrderID.HasValue Then
					.IsNotConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISNOTCONFIRMED, True)
				End If

				If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then
					.IsNotConfirmed = False
				End If

				If .SalesOrderID.HasValue Then
					.IsNotFullyPaid = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISNOTFULLYPAID, True)
					.IsNotWWAgency = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISNOTWWAGENCY, True)
					.IsPositiveTotalReceiptAmt = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISPOSITIVETOTALRECEIPTAMT, True)
					.IsTilburyDispatch = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISTILBURYDISPATCH, True)
					.IsWWAgency = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISWWAGENCY, True)
					' The margin values are nullable decimals, so a missing column value arrives
					' as Nothing rather than zero.
					.MarginInclDeliveryFloorPercent = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.MARGININCLDELIVERYFLOORPERCENT, True)
					.MarginInclDeliveryPercent = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.MARGININCLDELIVERYPERCENT, True)
					.OrderStatusID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.ORDERSTATUSID, True)
					.ParentClientTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.PARENTCLIENTTYPEID, True)
					.RelatedPickListID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.RELATEDPICKLISTID, True)
					.SaleByUID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.SALEBYUID, True)
					.SaleLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.SALELOCATIONID, True)
					.SalesOrderNo = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.SALESORDERNO, True)
					.StockTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.STOCKTYPEID, True)
					.SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.SUBTITLETEXT, True)
					.TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.TRAFFICLIGHTID, True)
					.WooCommerceID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.WOOCOMMERCEID, True)
				End If

				If .SalesOrderID.HasValue Then
					.BondedPickListRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.BONDEDPICKLISTREF, True)
					.ClientBalanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.CLIENTBALANCE, True)
					.ClientPORefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.CLIENTPOREF, True)
					.ClientTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.CLIENTTYPENAME, True)
					.CreditExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.CREDITEXCVAT, True)
					.CreditIncVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.CREDITINCVAT, True)
					.CreditVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.CREDITVAT, True)
					.DefaultDiscPercentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.DEFAULTDISCPERCENT, True)
					.DeliveryExcVatTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.DELIVERYEXCVAT, True)
				End If

				' For an unsaved order, the delivery box still holds what the user typed, because
				' the clear block ran only before initialisation. CalcVAT is re-run on that box so
				' the VAT figures are recomputed. Any message it returns is shown but does not
				' stop the refresh.
				If Not .SalesOrderID.HasValue AndAlso Not .DeliveryExcVatTextBox.Value Is Nothing Then
					_cfg.CustomMethodResult = _cfg.CustomMethods.CalcVAT(.DeliveryExcVatTextBox, Nothing)
					If _cfg.CustomMethodResult.HasMessage Then
						MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					End If
				End If

				If .SalesOrderID.HasValue Then
					.DeliveryIncVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.DELIVERYINCVAT, True)
				End If

				' Same recalculation, this time starting from the VAT-inclusive box, so whichever
				' delivery value is present drives the others.
				If Not .SalesOrderID.HasValue AndAlso Not .DeliveryIncVATTextBox.Value Is Nothing Then
					_cfg.CustomMethodResult = _cfg.CustomMethods.CalcVAT(.DeliveryIncVATTextBox, Nothing)
					If _cfg.CustomMethodResult.HasMessage Then
						MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					End If
				End If

				If .SalesOrderID.HasValue Then
					.DeliveryLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.DELIVERYLOCATIONNAME, True)
					.DeliveryVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.DELIVERYVAT, True)
					.GoodsExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.GOODSEXCVAT, True)
					.GoodsIncVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.GOODSINCVAT, True)
					.GoodsVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.GOODSVAT, True)
					.InvoiceDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.SalesOrder.Fields.INVOICEDATE, True)
					.InvoiceDueDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.SalesOrder.Fields.INVOICEDUEDATE, True)
					.MagicNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.MAGICNO, True)
					.NetTotalExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.NETTOTALEXCVAT, True)
					.NetTotalIncVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.NETTOTALINCVAT, True)
					.NetTotalVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.NETTOTALVAT, True)
					.OrderDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.SalesOrder.Fields.ORDERDATETIME, True)
					.OrderStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.ORDERSTATUSNAME, True)
					.PaymentMethodNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.PAYMENTMETHODNAME, True)
					.SaleByUserInitialsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.SALEBYUSERINITIALS, True)
					.SaleLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.SALELOCATIONNAME, True)
					.SalesOrderNoTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.SALESORDERNOTEXT, True)
					' The selling client ID is kept separately from its selector. The selector
					' shows the client name, which is looked up after this block.
					.SellingClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.SELLINGCLIENTID, True)
				End If

				' For an unsaved order that already has a selling client, the selector's
				' TextChanged handler is replayed through the custom methods. Dependent values are
				' then rebuilt just as if the user had picked the client.
				If Not .SalesOrderID.HasValue AndAlso .SellingClientID IsNot Nothing Then
					_cfg.CustomMethodResult = _cfg.CustomMethods.SellingClientIDSelector_TextChanged(.SellingClientIDSelector, Nothing)
					If _cfg.CustomMethodResult.HasMessage Then
						MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					End If
				End If
				' Runs for both saved and new orders, so the selector text always matches
				' SellingClientID. It shows Nothing when there is no ID, and throws if the client
				' search fails.
				SellingClientIDSelector_SetDisplayValue()

				If .SalesOrderID.HasValue Then
					.StockTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.STOCKTYPENAME, True)
					.TotalBatchQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.TOTALBATCHQTY, True)
					.TotalCaseEquivalentsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.TOTALCASEEQUIVALENTS, True)
					.TotalDiscAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.TOTALDISCAMT, True)
					.TotalDiscPercentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.TOTALDISCPERCENT, True)
					.TotalExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.TOTALEXCVAT, True)
					.TotalIncVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.TOTALINCVAT, True)
					.TotalItemQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.TOTALITEMQTY, True)
					.TotalReceiptAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.TOTALRECEIPTAMT, True)
					.TotalVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.TOTALVAT, True)
					.TotalVolumeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.TOTALVOLUME, True)
					.TotalWeightTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.TOTALWEIGHT, True)
					.WooCommerceNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.WOOCOMMERCENO, True)
					.WooCommerceErrorMessageTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.WOOCOMMERCEERRORMESSAGE, True)
					' Reads the same CLIENTID column as ClientID further down. This copy drives
					' the delivery contact list, which is enabled only when it has a value.
					.DeliveryClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.CLIENTID, True)
					' The Prev values hold the delivery method, override cost and dispatch date
					' exactly as stored. They read the same columns as the editable controls
					' loaded below, but stay apart from any later edit of those controls.
					.PrevDeliveryMethodID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.DELIVERYMETHODID, True)
					.PrevOverrideDeliveryCost = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.OVERRIDEDELIVERYCOST, True)
					.PrevScheduledDispatchDate = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.SalesOrder.Fields.SCHEDULEDDISPATCHDATE, True)
					.AccountManagerUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.ACCOUNTMANAGERUSERDISPLAYNAME, True)
					.CalcDeliveryCostTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.CALCDELIVERYCOST, True)
					.DeliveryFirstNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.DELIVERYFIRSTNAME, True)
					.DeliveryLastNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.DELIVERYLASTNAME, True)
				End If

				' The delivery method list is reloaded on every refresh. The new-order flag (True
				' when there is no SalesOrderID) is passed straight to the data layer. A failed
				' load throws before the combo is touched.
				SCREENDATA.DeliveryMethodIDComboBox_CACHEITEM = RENNONOR.DATALAYER.DeliveryMethod_List.Get(Not .SalesOrderID.HasValue)
				If Not SCREENDATA.DeliveryMethodIDComboBox_CACHEITEM.Success Then
					Throw New ScreenDataException(SCREENDATA.DeliveryMethodIDComboBox_CACHEITEM, False, False)
				End If
				' Binds the combo to the loaded table, using the ID column as the value and the
				' name column as the display text.
				.DeliveryMethodIDComboBox.Initialize(SCREENDATA.DeliveryMethodIDComboBox_CACHEITEM.Data, _
				                                        DeliveryMethod_List.Fields.DELIVERYMETHODID, _
				                                        DeliveryMethod_List.Fields.DELIVERYMETHODNAME)
				' The selection is set only after the list has been bound, so the stored ID is
				' matched against the rows that were just loaded.
				If .SalesOrderID.HasValue Then
					.DeliveryMethodIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.DELIVERYMETHODID, True)
				End If
				If .SalesOrderID.HasValue Then
					.GiftMsgTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.GIFTMSG, True)
				End If
				If .SalesOrderID.HasValue Then
					.LastDispatchDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.SalesOrder.Fields.LASTDISPATCHDATETIME, True)
				End If
				If .SalesOrderID.HasValue Then
					.OverrideDeliveryCostTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.SalesOrder.Fields.OVERRIDEDELIVERYCOST, True)
				End If
				If .SalesOrderID.HasValue Then
					.PersonalMsgTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.PERSONALMSG, True)
				End If
				If .SalesOrderID.HasValue Then
					.PickListMsgTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.PICKLISTMSG, True)
				End If
				If .SalesOrderID.HasValue Then
					.PreferredDeliveryDayTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.PREFERREDDELIVERYDAY, True)
				End If
				If .SalesOrderID.HasValue Then
					.ScheduledDispatchDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.SalesOrder.Fields.SCHEDULEDDISPATCHDATE, True)
				End If
				If .SalesOrderID.HasValue Then
					' The purchase reference box is filled from the SALESORDERNOTEXT column, the
					' same column that feeds SalesOrderNoTextTextBox above.
					.CustomerPurchaseRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.SALESORDERNOTEXT, True)
				End If
				If .SalesOrderID.HasValue Then
					.DeliveryAddressTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.DELIVERYADDRESSTEXT, True)
				End If
				If .SalesOrderID.HasValue Then
					.DeliveryContactNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.DELIVERYCONTACTNAME, True)
				End If
				If .SalesOrderID.HasValue Then
					.DeliveryContactPhoneTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.DELIVERYCONTACTPHONE, True)
				End If
				If .SalesOrderID.HasValue Then
					' The delivery instructions box is filled from the PERSONALMSG column, the
					' same column as PersonalMsgTextBox.
					.DeliveryInstructionsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.PERSONALMSG, True)
				End If
				If .SalesOrderID.HasValue Then
					.DeliveryMethodTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.DELIVERYMETHODTEXT, True)
				End If
				If .SalesOrderID.HasValue Then
					' The delivery point box is filled from DELIVERYCONTACTNAME, the same column
					' as DeliveryContactNameTextBox.
					.DeliveryPointNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.DELIVERYCONTACTNAME, True)
				End If
				If .SalesOrderID.HasValue Then
					.AddedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.ADDEDTEXT, True)
				End If
				If .SalesOrderID.HasValue Then
					.CancelledTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.CANCELLEDTEXT, True)
				End If
				If .SalesOrderID.HasValue Then
					.ConfirmedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.CONFIRMEDTEXT, True)
				End If
				If .SalesOrderID.HasValue Then
					.LastUpdatedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.LASTUPDATEDTEXT, True)
				End If

#End Region

#Region "[Load/Add] IsVisible/IsEnabled properties"

				' For a saved order this flag comes straight from the order record.
				If .SalesOrderID.HasValue Then
					.IsDutyOnlyOrBrokingDutyPaid = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.SalesOrder.Fields.ISDUTYONLYORBROKINGDUTYPAID, True)
				End If

				' For an unsaved order with a chosen stock type, the flag is taken from that stock
				' type's record instead. With no stock type, it keeps the False set on first load.
				If Not .SalesOrderID.HasValue AndAlso .StockTypeID IsNot Nothing Then
					.IsDutyOnlyOrBrokingDutyPaid = RENNONOR.DATALAYER.StockType.Get(False, False, False, .StockTypeID, False, False).GetSingleValue(Of Boolean)(StockType.Fields.ISDUTYONLYORBROKINGDUTYPAID, True)
				End If

				' All four conditions are evaluated, because And does not short-circuit. The
				' client selector button is enabled only when the three flags have values and a
				' parent client type is known.
				Dim hasClientForType As Boolean = .IsNotAnonymous.HasValue And .IsNotWWAgency.HasValue And .IsWWAgency.HasValue And .ParentClientTypeID IsNot Nothing

				' Without that client-type information the button stays visible but disabled.
				' Otherwise it is visible and enabled.
				If Not hasClientForType Then
					.ClientIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.VisibleDisabled
				Else
					.ClientIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.VisibleEnabled
				End If

#End Region

#Region "[Load/Add] Other - ClientIDSelector, DispatchLocationIDComboBox, InvoiceAddressIDComboBox, OrderContactIDComboBox "

				' For a saved order the client comes from the record. For a new order, ClientID is
				' whatever the selector last set.
				If .SalesOrderID.HasValue Then
					.ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.CLIENTID, True)
				End If

				' For an unsaved order that already has a client, the selector's TextChanged
				' handler is replayed through the custom methods, just as for the selling client
				' above.
				If Not .SalesOrderID.HasValue AndAlso .ClientID IsNot Nothing Then
					_cfg.CustomMethodResult = _cfg.CustomMethods.ClientIDSelector_TextChanged(.ClientIDSelector, Nothing)
					If _cfg.CustomMethodResult.HasMessage Then
						MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					End If
				End If
				' Refreshes the selector text from ClientID in every case. It is blanked when the
				' ID is Nothing, and throws when the client search fails.
				ClientIDSelector_SetDisplayValue()

				' The dispatch location list depends on the stock type. Without a stock type the
				' combo is shown disabled, and no list is loaded.
				If .StockTypeID IsNot Nothing Then
					.DispatchLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.VisibleEnabled

					' Locations are filtered by StockTypeID. The new-order flag is passed through
					' as the third argument, and the other two arguments are fixed.
					SCREENDATA.DispatchLocationIDComboBox_CACHEITEM = RENNONOR.DATALAYER.Location_ByStockType.Get(False, .StockTypeID, Not .SalesOrderID.HasValue, True)
					If Not SCREENDATA.DispatchLocationIDComboBox_CACHEITEM.Success Then
						Throw New ScreenDataException(SCREENDATA.DispatchLocationIDComboBox_CACHEITEM, False, False)
					End If
					.DispatchLocationIDComboBox.Initialize(SCREENDATA.DispatchLocationIDComboBox_CACHEITEM.Data, _
				                                        Location_ByStockType.Fields.LOCATIONID, _
				                                        Location_ByStockType.Fields.LOCATIONNAME)
				Else
					.DispatchLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.VisibleDisabled
				End If

				' Applied after the list is bound. If the stock type was Nothing, no list was
				' bound on this pass.
				If .SalesOrderID.HasValue Then
					.DispatchLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.DISPATCHLOCATIONID, True)
				End If

				' Invoice and delivery address lists are keyed by the order ID itself, so they are
				' enabled only for a saved order. An unsaved order shows them visible but
				' disabled.
				If .SalesOrderID.HasValue Then
					.InvoiceAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.VisibleEnabled

					SCREENDATA.InvoiceAddressIDComboBox_CACHEITEM = RENNONOR.DATALAYER.Address_SalesOrderInvoiceList.Get(.SalesOrderID)
					If Not SCREENDATA.InvoiceAddressIDComboBox_CACHEITEM.Success Then
						Throw New ScreenDataException(SCREENDATA.InvoiceAddressIDComboBox_CACHEITEM, False, False)
					End If
					.InvoiceAddressIDComboBox.Initialize(SCREENDATA.InvoiceAddressIDComboBox_CACHEITEM.Data, _
				                                        Address_SalesOrderInvoiceList.Fields.ADDRESSID, _
				                                        Address_SalesOrderInvoiceList.Fields.SHORTADDRESS)
				Else
					.InvoiceAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.VisibleDisabled
				End If

				' The stored invoice address is selected from the list that was just loaded.
				If .SalesOrderID.HasValue Then
					.InvoiceAddressIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.INVOICEADDRESSID, True)
				End If

				If .SalesOrderID.HasValue Then
					.DeliveryAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.VisibleEnabled

					SCREENDATA.DeliveryAddressIDComboBox_CACHEITEM = RENNONOR.DATALAYER.Address_SalesOrderDeliveryList.Get(.SalesOrderID)
					If Not SCREENDATA.DeliveryAddressIDComboBox_CACHEITEM.Success Then
						Throw New ScreenDataException(SCREENDATA.DeliveryAddressIDComboBox_CACHEITEM, False, False)
					End If
					.DeliveryAddressIDComboBox.Initialize(SCREENDATA.DeliveryAddressIDComboBox_CACHEITEM.Data, _
				                                        Address_SalesOrderDeliveryList.Fields.ADDRESSID, _
				                                        Address_SalesOrderDeliveryList.Fields.SHORTADDRESS)
				Else
					.DeliveryAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.VisibleDisabled
				End If

				If .SalesOrderID.HasValue Then
					.DeliveryAddressIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.DELIVERYADDRESSID, True)
				End If

				' Uses DeliveryClientID, which is set only from a saved order's record or kept
				' from an earlier refresh. On the first load of a new order it is Nothing, so the
				' combo is disabled.
				If .DeliveryClientID.HasValue Then
					.DeliveryContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.VisibleEnabled

					' Loads the contacts for the delivery client, passing the new-order flag as
					' the second argument.
					SCREENDATA.DeliveryContactIDComboBox_CACHEITEM = RENNONOR.DATALAYER.Contact_SimpleList.Get(.DeliveryClientID, Not .SalesOrderID.HasValue, False)
					If Not SCREENDATA.DeliveryContactIDComboBox_CACHEITEM.Success Then
						Throw New ScreenDataException(SCREENDATA.DeliveryContactIDComboBox_CACHEITEM, False, False)
					End If
					.DeliveryContactIDComboBox.Initialize(SCREENDATA.DeliveryContactIDComboBox_CACHEITEM.Data, _
				                                        Contact_SimpleList.Fields.CONTACTID, _
				                                        Contact_SimpleList.Fields.CONTACTSHORTNAME)
				Else
					.DeliveryContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.VisibleDisabled
				End If

				If .SalesOrderID.HasValue Then
					.DeliveryContactIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.DELIVERYCONTACTID, True)
				End If

				' The order contact list follows ClientID, so a new order gets it as soon as a
				' client is chosen. Its display column is the contact name and email rather than
				' the short name used for delivery contacts.
				If .ClientID IsNot Nothing Then
					.OrderContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.VisibleEnabled

					SCREENDATA.OrderContactIDComboBox_CACHEITEM = RENNONOR.DATALAYER.Contact_SimpleList.Get(.ClientID, Not .SalesOrderID.HasValue, False)
					If Not SCREENDATA.OrderContactIDComboBox_CACHEITEM.Success Then
						Throw New ScreenDataException(SCREENDATA.OrderContactIDComboBox_CACHEITEM, False, False)
					End If
					.OrderContactIDComboBox.Initialize(SCREENDATA.OrderContactIDComboBox_CACHEITEM.Data, _
				                                        Contact_SimpleList.Fields.CONTACTID, _
				                                        Contact_SimpleList.Fields.CONTACTNAMEANDEMAIL)
				Else
					.OrderContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.VisibleDisabled
				End If

				If .SalesOrderID.HasValue Then
					.OrderContactIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.SalesOrder.Fields.ORDERCONTACTID, True)
				End If

				' A new order with a client has no stored contact, so the client's default contact
				' is looked up and pre-selected. This lookup passes False as the second
				' GetSingleValue argument, unlike the True used for the order record.
				If Not .SalesOrderID.HasValue AndAlso .ClientID IsNot Nothing Then

					.OrderContactIDComboBox.SelectedValue = RENNONOR.DATALAYER.Contact_ClientDefault.Get(.ClientID).GetSingleValue(Of Integer?)(Contact_ClientDefault.Fields.CONTACTID, False)
				End If
#End Region

#End Region

#End Region

#End Region

				Finally
				' Runs on normal completion, on an exception and on the early abort exit, so the
				' flag is never left raised.
				WFSV.IsSuppressEvents = False
				End Try

				' Set after the Try, so it is reached only when loading completes. Programmatic
				' loads are not counted as user edits; if an exception is thrown, the previous
				' value stays.
				IsDirty = False

			End With
		End Sub

		''' <summary>
		''' Copies the current values of the two date pickers into their InitialValue baselines.
		''' These baselines mean the stored values only once RefreshControls has filled the pickers.
		''' </summary>
		Public Sub SetControlInitialValues()

			With _cfg.Fields

				.InvoiceDueDateDatePicker.InitialValue = .InvoiceDueDateDatePicker.Value
				.ScheduledDispatchDateDatePicker.InitialValue = .ScheduledDispatchDateDatePicker.Value

			End With

		End Sub

		''' <summary>
		''' Turns SellingClientID into the display text of its selector by searching clients by ID
		''' and taking the first row's name. A Nothing ID or an empty result clears the selector. A
		''' failed search throws.
		''' </summary>
		Public Sub SellingClientIDSelector_SetDisplayValue()

			With _cfg.Fields
				If .SellingClientID IsNot Nothing _
					Then
					' Only the second search argument, the ID, is set; the rest are Nothing or
					' False.
					Dim searchResult = RENNONOR.DATALAYER.Client_Search.Get(Nothing, .SellingClientID, Nothing, False, False, False, False, Nothing)
					If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
					Dim dt As DataTable = searchResult.Data
					' With the ID as the only filter, at most one matching client is expected.
					' Only the first row is read, and ToString keeps the value a String.
					If GeneralHelpers.IsNotEmpty(dt) Then
						.SellingClientIDSelector.Value = dt.Rows(0).Field(Of String)(Client_Search.Fields.CLIENTNAME).ToString()
					Else
						.SellingClientIDSelector.Value = Nothing
					End If
				Else
					.SellingClientIDSelector.Value = Nothing
				End If
			End With
		End Sub

		''' <summary>
		''' Same lookup as the selling client version, applied to ClientID and its selector. It is
		''' called at the end of each RefreshControls pass.
		''' </summary>
		Public Sub ClientIDSelector_SetDisplayValue()

			With _cfg.Fields
				If .ClientID IsNot Nothing _
					Then
					Dim searchResult = RENNONOR.DATALAYER.Client_Search.Get(Nothing, .ClientID, Nothing, False, False, False, False, Nothing)
					If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
					Dim dt As DataTable = searchResult.Data
					If GeneralHelpers.IsNotEmpty(dt) Then
						.ClientIDSelector.Value = dt.Rows(0).Field(Of String)(Client_Search.Fields.CLIENTNAME).ToString()
					Else
						.ClientIDSelector.Value = Nothing
					End If
				Else
					.ClientIDSelector.Value = Nothing
				End If
			End With
		End Sub

		''' <summary>
		''' Rebuilds the sales order line grid. It refreshes the product combo data, loads the lines
		''' for a saved order, adds five bookkeeping columns, merges in rows that failed the last
		''' save, and then sets the grid's permissions. A new order gets the grid hidden and
		''' disabled.
		''' </summary>
		Public Sub Refresh_SalesOrderLineGrid()

			With _cfg.Fields

				' Runs even for a new order, so the product column's combo data is set before the
				' visibility decision below.
				RefreshGridCombos_SalesOrderLineGrid()

				If .SalesOrderID.HasValue Then

					RefreshGridCombos_SalesOrderLineGrid()

					' A failed load throws before the grid or its permissions are changed.
					SalesOrderLineGrid_DATA.CacheItem = RENNONOR.DATALAYER.SalesOrderLine_GridList.Get(.SalesOrderID)
					If Not SalesOrderLineGrid_DATA.CacheItem.Success Then
						Throw New ScreenDataException(SalesOrderLineGrid_DATA.CacheItem, False, False)
					End If

					' Sets the runtime permission. The design permission is set separately after
					' the refresh, and ApplyPermissionType at the end applies both.
					.SalesOrderLineGrid.ControlPermissions.RuntimePermissionType = PermissionType.VisibleEnabled

					Dim gridData As DataTable = SalesOrderLineGrid_DATA.CacheItem.Data
					With gridData

						' Adds the per-row state columns that the save logic reads. Each loaded
						' row starts as valid, not deleted, unchanged and error-free, with empty
						' error text. These columns are added to the freshly loaded table on every
						' refresh.
						.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
						.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

						' ErrorData holds copies of rows that failed in SalesOrderLineGrid_Save.
						' It is a clone of the grid table's structure, so its rows share this
						' layout, including the bookkeeping columns added above.
						If _cfg.Fields.SalesOrderLineGrid.ErrorData IsNot Nothing Then

							Dim errMsgs As New List(Of String)

							For Each row As DataRow In _cfg.Fields.SalesOrderLineGrid.ErrorData.Rows

								' The line ID decides the case. A saved line is matched against
								' the reloaded rows, and a row without an ID is a new line that
								' the server rejected.
								Dim id As Integer? = row.Field(Of Integer?)(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID.ColumnName)

								If id IsNot Nothing _
									Then
									'There is an id in the related error row - check that the same id exists in the grid

									Dim gridRows = From row2 As DataRow In .Rows
												   Where row2.Field(Of Integer?) _
																	   (Fields.SalesOrderLineGrid_Columns.SalesOrderLineID.ColumnName) = id

									' The second query is a plain pass-through of the matches.
									' Indexing it with (0) takes the first matching reloaded row.
									Dim gridRows2 = From row3 As DataRow In gridRows
													Select row3

									' When the reloaded data no longer contains the line, the
									' error cannot be shown on a row, so it is collected for one
									' summary message instead.
									If Not gridRows2.Any _
										Then
										'The grid id does not have a corresponding row - they may have just been deleted

										Dim errorText As String = row.Field(Of String)(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName)

										' Each entry is the ID column name and the ID, followed on
										' the next line by the stored error text from its first
										' asterisk onward. For example, ID 42 produces the column
										' name, a colon and 42, then that part of the text.
										errMsgs.Add(String.Format("{0}: {1}{2}{3}", Fields.SalesOrderLineGrid_Columns.SalesOrderLineID.ColumnName, id, vbNewLine, If(errorText.Substring(errorText.IndexOf("*")) & vbNewLine, "")))
									Else

										'Add the error information to the grid row
										.Rows(.Rows.IndexOf(gridRows2(0))).ItemArray = row.ItemArray

									End If
								Else

									'There is no id in the related error row - treat as a rejected New row
									'Add it to the grid and position it at the top

									Dim newRow As DataRow = .NewRow

									' Copies every column, including the error flag and text, so
									' the rejected new row reappears with its error and its
									' entered values.
									newRow.ItemArray = row.ItemArray

									' Inserted at position 0, so rejected new rows appear above
									' the reloaded lines. Several such rows end up in reverse
									' order of ErrorData.
									.Rows.InsertAt(newRow, 0)

								End If

							Next

							If errMsgs.Count > 0 _
								Then
								' One message lists every error that had no grid row left to
								' attach to. It is shown only when at least one exists.
								MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, errMsgs.ToArray)), False)
							End If

							' Decides whether the error button column is shown. With 3 error rows
							' of which 1 could not be matched, 3 > 1, so the button is visible. If
							' all 3 are unmatched, 3 > 3 is false and the column is hidden.
							If _cfg.Fields.SalesOrderLineGrid.ErrorData.Rows.Count > errMsgs.Count Then
								'There are rows with row errors displayed on the grid
								Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.VisibleDisabled
							Else
								'All the server rows with rowerrors have been successfully deleted by the previous save
								Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.InvisibleDisabled
							End If

							' While failed rows are on display, new rows cannot be inserted. The
							' grid is also marked dirty, so the next SalesOrderLineGrid_Save
							' retries the merged rows.
							_cfg.Fields.SalesOrderLineGrid.IsInsertable = False
							_cfg.Fields.SalesOrderLineGrid.IsDirty = True
						Else
							Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.InvisibleDisabled
							' Without pending errors, whether rows can be inserted is decided by
							' the custom method, and the freshly loaded grid starts clean.
							_cfg.Fields.SalesOrderLineGrid.IsInsertable = _cfg.CustomMethods.SalesOrderLineGrid_IsInsertable()
							_cfg.Fields.SalesOrderLineGrid.IsDirty = False
						End If
					End With

					' ErrorData is cleared once merged, so the same failures are not merged again
					' on the next refresh.
					.SalesOrderLineGrid.ErrorData = Nothing
					' The grid is handed the table only after all merging, so it shows the
					' reloaded rows and the rejected rows together.
					.SalesOrderLineGrid.RefreshGrid(gridData, Nothing)
					.SalesOrderLineGrid.ControlPermissions.DesignPermissionType = PermissionType.VisibleEnabled
				Else
					' A new order has no lines, so the grid is hidden and disabled and no data is
					' loaded.
					.SalesOrderLineGrid.ControlPermissions.DesignPermissionType = PermissionType.InvisibleDisabled
				End If

				' Runs in both branches, so the permission types set above take effect.
				.SalesOrderLineGrid.ControlPermissions.ApplyPermissionType()

			End With

		End Sub

		''' <summary>
		''' Same load, bookkeeping-column and error-merge sequence as the sales order line grid,
		''' applied to credit lines keyed by the credit line ID. It has no combo refresh and does
		''' not change whether rows can be inserted.
		''' </summary>
		Public Sub Refresh_SalesOrderCreditLineGrid()

			With _cfg.Fields

				If .SalesOrderID.HasValue Then

					' Credit lines are loaded only for a saved order. A failed load throws before
					' the grid is changed.
					SalesOrderCreditLineGrid_DATA.CacheItem = RENNONOR.DATALAYER.SalesOrderCreditLine_GridLIst.Get(.SalesOrderID)
					If Not SalesOrderCreditLineGrid_DATA.CacheItem.Success Then
						Throw New ScreenDataException(SalesOrderCreditLineGrid_DATA.CacheItem, False, False)
					End If

					.SalesOrderCreditLineGrid.ControlPermissions.RuntimePermissionType = PermissionType.VisibleEnabled

					Dim gridData As DataTable = SalesOrderCreditLineGrid_DATA.CacheItem.Data
					With gridData

						.Columns.Add(New DataColumn(Fields.SalesOrderCreditLineGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
						.Columns.Add(New DataColumn(Fields.SalesOrderCreditLineGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						.Columns.Add(New DataColumn(Fields.SalesOrderCreditLineGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						.Columns.Add(New DataColumn(Fields.SalesOrderCreditLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						.Columns.Add(New DataColumn(Fields.SalesOrderCreditLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

						' Merges rows that failed a previous save back into the reloaded data,
						' using the same three cases: matched ID, missing ID and no ID.
						If _cfg.Fields.SalesOrderCreditLineGrid.ErrorData IsNot Nothing Then

							Dim errMsgs As New List(Of String)

							For Each row As DataRow In _cfg.Fields.SalesOrderCreditLineGrid.ErrorData.Rows

								Dim id As Integer? = row.Field(Of Integer?)(Fields.SalesOrderCreditLineGrid_Columns.SalesOrderCreditLineID.ColumnName)

								If id IsNot Nothing _
									Then
									'There is an id in the related error row - check that the same id exists in the grid

									Dim gridRows = From row2 As DataRow In .Rows
												   Where row2.Field(Of Integer?) _
																	   (Fields.SalesOrderCreditLineGrid_Columns.SalesOrderCreditLineID.ColumnName) = id

									Dim gridRows2 = From row3 As DataRow In gridRows
													Select row3

									If Not gridRows2.Any _
										Then
										'The grid id does not have a corresponding row - they may have just been deleted

										Dim errorText As String = row.Field(Of String)(Fields.SalesOrderCreditLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName)

										errMsgs.Add(String.Format("{0}: {1}{2}{3}", Fields.SalesOrderCreditLineGrid_Columns.SalesOrderCreditLineID.ColumnName, id, vbNewLine, If(errorText.Substring(errorText.IndexOf("*")) & vbNewLine, "")))
									Else

										'Add the error information to the grid row
										.Rows(.Rows.IndexOf(gridRows2(0))).ItemArray = row.ItemArray

									End If
								Else

									'There is no id in the related error row - treat as a rejected New row
									'Add it to the grid and position it at the top

									Dim newRow As DataRow = .NewRow

									newRow.ItemArray = row.ItemArray

									.Rows.InsertAt(newRow, 0)

								End If

							Next

							If errMsgs.Count > 0 _
								Then
								MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, errMsgs.ToArray)), False)
							End If

							' The error button stays visible while at least one error row could be
							' attached to the grid.
							If _cfg.Fields.SalesOrderCreditLineGrid.ErrorData.Rows.Count > errMsgs.Count Then
								'There are rows with row errors displayed on the grid
								Fields.SalesOrderCreditLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.VisibleDisabled
							Else
								'All the server rows with rowerrors have been successfully deleted by the previous save
								Fields.SalesOrderCreditLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.InvisibleDisabled
							End If

							' Marked dirty so the merged error rows are saved again. The credit
							' grid leaves its insert setting unchanged here.
							_cfg.Fields.SalesOrderCreditLineGrid.IsDirty = True
						Else
							Fields.SalesOrderCreditLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.InvisibleDisabled
							_cfg.Fields.SalesOrderCreditLineGrid.IsDirty = False
						End If
					End With

					' Error rows are consumed once merged; the grid is then refreshed and made
					' visible.
					.SalesOrderCreditLineGrid.ErrorData = Nothing
					.SalesOrderCreditLineGrid.RefreshGrid(gridData, Nothing)
					.SalesOrderCreditLineGrid.ControlPermissions.DesignPermissionType = PermissionType.VisibleEnabled
				Else
					.SalesOrderCreditLineGrid.ControlPermissions.DesignPermissionType = PermissionType.InvisibleDisabled
				End If

				.SalesOrderCreditLineGrid.ControlPermissions.ApplyPermissionType()

			End With

		End Sub

		''' <summary>
		''' Loads the VCIS line list for a saved order and applies the same bookkeeping columns,
		''' error merge and permission handling as the other grids, matching error rows by sales
		''' order line ID.
		''' </summary>
		Public Sub Refresh_SalesOrderLine_VCISGrid()

			With _cfg.Fields


				If .SalesOrderID.HasValue Then

					' Keyed only by the order ID. A failed load throws before the grid is touched.
					SalesOrderLine_VCISGrid_DATA.CacheItem = RENNONOR.DATALAYER.SalesOrderLine_VCISList.Get(.SalesOrderID)
					If Not SalesOrderLine_VCISGrid_DATA.CacheItem.Success Then
						Throw New ScreenDataException(SalesOrderLine_VCISGrid_DATA.CacheItem, False, False)
					End If

					.SalesOrderLine_VCISGrid.ControlPermissions.RuntimePermissionType = PermissionType.VisibleEnabled

					Dim gridData As DataTable = SalesOrderLine_VCISGrid_DATA.CacheItem.Data
					With gridData

						.Columns.Add(New DataColumn(Fields.SalesOrderLine_VCISGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
						.Columns.Add(New DataColumn(Fields.SalesOrderLine_VCISGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						.Columns.Add(New DataColumn(Fields.SalesOrderLine_VCISGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						.Columns.Add(New DataColumn(Fields.SalesOrderLine_VCISGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						.Columns.Add(New DataColumn(Fields.SalesOrderLine_VCISGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

						' Error rows come from an earlier save of this grid and share its column
						' layout.
						If _cfg.Fields.SalesOrderLine_VCISGrid.ErrorData IsNot Nothing Then

							Dim errMsgs As New List(Of String)

							For Each row As DataRow In _cfg.Fields.SalesOrderLine_VCISGrid.ErrorData.Rows

								Dim id As Integer? = row.Field(Of Integer?)(Fields.SalesOrderLine_VCISGrid_Columns.SalesOrderLineID.ColumnName)

								If id IsNot Nothing _
									Then
									'There is an id in the related error row - check that the same id exists in the grid

									Dim gridRows = From row2 As DataRow In .Rows
												   Where row2.Field(Of Integer?) _
																	   (Fields.SalesOrderLine_VCISGrid_Columns.SalesOrderLineID.ColumnName) = id

									Dim gridRows2 = From row3 As DataRow In gridRows
													Select row3

									If Not gridRows2.Any _
										Then
										'The grid id does not have a corresponding row - they may have just been deleted

										Dim errorText As String = row.Field(Of String)(Fields.SalesOrderLine_VCISGrid_Columns.COLUMN_ERRORTEXT.ColumnName)

										errMsgs.Add(String.Format("{0}: {1}{2}{3}", Fields.SalesOrderLine_VCISGrid_Columns.SalesOrderLineID.ColumnName, id, vbNewLine, If(errorText.Substring(errorText.IndexOf("*")) & vbNewLine, "")))
									Else

										'Add the error information to the grid row
										.Rows(.Rows.IndexOf(gridRows2(0))).ItemArray = row.ItemArray

									End If
								Else

									'There is no id in the related error row - treat as a rejected New row
									'Add it to the grid and position it at the top

									Dim newRow As DataRow = .NewRow

									newRow.ItemArray = row.ItemArray

									.Rows.InsertAt(newRow, 0)

								End If

							Next

							If errMsgs.Count > 0 _
								Then
								MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, errMsgs.ToArray)), False)
							End If

							' Counts the error rows that were attached to the grid by subtracting
							' the unmatched ones, as in the other grids.
							If _cfg.Fields.SalesOrderLine_VCISGrid.ErrorData.Rows.Count > errMsgs.Count Then
								'There are rows with row errors displayed on the grid
								Fields.SalesOrderLine_VCISGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.VisibleDisabled
							Else
								'All the server rows with rowerrors have been successfully deleted by the previous save
								Fields.SalesOrderLine_VCISGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.InvisibleDisabled
							End If

							_cfg.Fields.SalesOrderLine_VCISGrid.IsDirty = True
						Else
							Fields.SalesOrderLine_VCISGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.InvisibleDisabled
							_cfg.Fields.SalesOrderLine_VCISGrid.IsDirty = False
						End If
					End With

					' Clearing ErrorData before the refresh means each failure is shown once.
					.SalesOrderLine_VCISGrid.ErrorData = Nothing
					.SalesOrderLine_VCISGrid.RefreshGrid(gridData, Nothing)
					.SalesOrderLine_VCISGrid.ControlPermissions.DesignPermissionType = PermissionType.VisibleEnabled
				Else
					.SalesOrderLine_VCISGrid.ControlPermissions.DesignPermissionType = PermissionType.InvisibleDisabled
				End If

				.SalesOrderLine_VCISGrid.ControlPermissions.ApplyPermissionType()

			End With

		End Sub

		''' <summary>
		''' Loads the receipt reconciliation rows for the order. Only the order ID is passed to the
		''' data layer; the other filters are Nothing or False. The rows then go through the same
		''' merge as the line grids, matched by client receipt ID.
		''' </summary>
		Public Sub Refresh_ClientReceiptReconciliationGrid()

			With _cfg.Fields


				If .SalesOrderID.HasValue Then

					' A failed load throws before any permission is changed.
					ClientReceiptReconciliationGrid_DATA.CacheItem = RENNONOR.DATALAYER.ClientReceiptReconciliation.Get(Nothing, Nothing, Nothing, Nothing, Nothing, .SalesOrderID, False, False)
					If Not ClientReceiptReconciliationGrid_DATA.CacheItem.Success Then
						Throw New ScreenDataException(ClientReceiptReconciliationGrid_DATA.CacheItem, False, False)
					End If

					.ClientReceiptReconciliationGrid.ControlPermissions.RuntimePermissionType = PermissionType.VisibleEnabled

					Dim gridData As DataTable = ClientReceiptReconciliationGrid_DATA.CacheItem.Data
					With gridData

						.Columns.Add(New DataColumn(Fields.ClientReceiptReconciliationGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
						.Columns.Add(New DataColumn(Fields.ClientReceiptReconciliationGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						.Columns.Add(New DataColumn(Fields.ClientReceiptReconciliationGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						.Columns.Add(New DataColumn(Fields.ClientReceiptReconciliationGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						.Columns.Add(New DataColumn(Fields.ClientReceiptReconciliationGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

						If _cfg.Fields.ClientReceiptReconciliationGrid.ErrorData IsNot Nothing Then

							Dim errMsgs As New List(Of String)

							For Each row As DataRow In _cfg.Fields.ClientReceiptReconciliationGrid.ErrorData.Rows

								' Receipt rows are matched by ClientReceiptID instead of a line
								' ID, so error rows must carry that column.
								Dim id As Integer? = row.Field(Of Integer?)(Fields.ClientReceiptReconciliationGrid_Columns.ClientReceiptID.ColumnName)

								If id IsNot Nothing _
									Then
									'There is an id in the related error row - check that the same id exists in the grid

									Dim gridRows = From row2 As DataRow In .Rows
												   Where row2.Field(Of Integer?) _
																	   (Fields.ClientReceiptReconciliationGrid_Columns.ClientReceiptID.ColumnName) = id

									Dim gridRows2 = From row3 As DataRow In gridRows
													Select row3

									If Not gridRows2.Any _
										Then
										'The grid id does not have a corresponding row - they may have just been deleted

										Dim errorText As String = row.Field(Of String)(Fields.ClientReceiptReconciliationGrid_Columns.COLUMN_ERRORTEXT.ColumnName)

										errMsgs.Add(String.Format("{0}: {1}{2}{3}", Fields.ClientReceiptReconciliationGrid_Columns.ClientReceiptID.ColumnName, id, vbNewLine, If(errorText.Substring(errorText.IndexOf("*")) & vbNewLine, "")))
									Else

										'Add the error information to the grid row
										.Rows(.Rows.IndexOf(gridRows2(0))).ItemArray = row.ItemArray

									End If
								Else

									'There is no id in the related error row - treat as a rejected New row
									'Add it to the grid and position it at the top

									Dim newRow As DataRow = .NewRow

									newRow.ItemArray = row.ItemArray

									.Rows.InsertAt(newRow, 0)

								End If

							Next

							If errMsgs.Count > 0 _
								Then
								MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, errMsgs.ToArray)), False)
							End If

							' Same visibility rule for the error button: it is shown when more
							' error rows exist than could not be attached.
							If _cfg.Fields.ClientReceiptReconciliationGrid.ErrorData.Rows.Count > errMsgs.Count Then
								'There are rows with row errors displayed on the grid
								Fields.ClientReceiptReconciliationGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.VisibleDisabled
							Else
								'All the server rows with rowerrors have been successfully deleted by the previous save
								Fields.ClientReceiptReconciliationGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.InvisibleDisabled
							End If

							' Left dirty so the failed reconciliation rows are retried on the next
							' save.
							_cfg.Fields.ClientReceiptReconciliationGrid.IsDirty = True
						Else
							Fields.ClientReceiptReconciliationGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.InvisibleDisabled
							_cfg.Fields.ClientReceiptReconciliationGrid.IsDirty = False
						End If
					End With

					.ClientReceiptReconciliationGrid.ErrorData = Nothing
					.ClientReceiptReconciliationGrid.RefreshGrid(gridData, Nothing)
					.ClientReceiptReconciliationGrid.ControlPermissions.DesignPermissionType = PermissionType.VisibleEnabled
				Else
					.ClientReceiptReconciliationGrid.ControlPermissions.DesignPermissionType = PermissionType.InvisibleDisabled
				End If

				.ClientReceiptReconciliationGrid.ControlPermissions.ApplyPermissionType()

			End With

		End Sub

		''' <summary>
		''' Loads the dispatch view of the order lines for a saved order, adds the bookkeeping
		''' columns and merges earlier failures by sales order line ID before the grid is refreshed.
		''' </summary>
		Public Sub Refresh_SalesOrderLine_DispatchGrid()

			With _cfg.Fields


				If .SalesOrderID.HasValue Then

					' Keyed by the order ID. A failed load throws before the grid is changed.
					SalesOrderLine_DispatchGrid_DATA.CacheItem = RENNONOR.DATALAYER.SalesOrderLine_DispatchList.Get(.SalesOrderID)
					If Not SalesOrderLine_DispatchGrid_DATA.CacheItem.Success Then
						Throw New ScreenDataException(SalesOrderLine_DispatchGrid_DATA.CacheItem, False, False)
					End If

					.SalesOrderLine_DispatchGrid.ControlPermissions.RuntimePermissionType = PermissionType.VisibleEnabled

					Dim gridData As DataTable = SalesOrderLine_DispatchGrid_DATA.CacheItem.Data
					With gridData

						.Columns.Add(New DataColumn(Fields.SalesOrderLine_DispatchGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
						.Columns.Add(New DataColumn(Fields.SalesOrderLine_DispatchGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						.Columns.Add(New DataColumn(Fields.SalesOrderLine_DispatchGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						.Columns.Add(New DataColumn(Fields.SalesOrderLine_DispatchGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
						.Columns.Add(New DataColumn(Fields.SalesOrderLine_DispatchGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

						' Failed rows from the previous save are put back onto the reloaded grid
						' here.
						If _cfg.Fields.SalesOrderLine_DispatchGrid.ErrorData IsNot Nothing Then

							Dim errMsgs As New List(Of String)

							For Each row As DataRow In _cfg.Fields.SalesOrderLine_DispatchGrid.ErrorData.Rows

								Dim id As Integer? = row.Field(Of Integer?)(Fields.SalesOrderLine_DispatchGrid_Columns.SalesOrderLineID.ColumnName)

								If id IsNot Nothing _
									Then
									'There is an id in the related error row - check that the same id exists in the grid

									Dim gridRows = From row2 As DataRow In .Rows
												   Where row2.Field(Of Integer?) _
																	   (Fields.SalesOrderLine_DispatchGrid_Columns.SalesOrderLineID.ColumnName) = id

									Dim gridRows2 = From row3 As DataRow In gridRows
													Select row3

									If Not gridRows2.Any _
										Then
										'The grid id does not have a corresponding row - they may have just been deleted

										Dim errorText As String = row.Field(Of String)(Fields.SalesOrderLine_DispatchGrid_Columns.COLUMN_ERRORTEXT.ColumnName)

										errMsgs.Add(String.Format("{0}: {1}{2}{3}", Fields.SalesOrderLine_DispatchGrid_Columns.SalesOrderLineID.ColumnName, id, vbNewLine, If(errorText.Substring(errorText.IndexOf("*")) & vbNewLine, "")))
									Else

										'Add the error information to the grid row
										.Rows(.Rows.IndexOf(gridRows2(0))).ItemArray = row.ItemArray

									End If
								Else

									'There is no id in the related error row - treat as a rejected New row
									'Add it to the grid and position it at the top

									Dim newRow As DataRow = .NewRow

									newRow.ItemArray = row.ItemArray

									.Rows.InsertAt(newRow, 0)

								End If

							Next

							If errMsgs.Count > 0 _
								Then
								MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, errMsgs.ToArray)), False)
							End If

							If _cfg.Fields.SalesOrderLine_DispatchGrid.ErrorData.Rows.Count > errMsgs.Count Then
								'There are rows with row errors displayed on the grid
								Fields.SalesOrderLine_DispatchGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.VisibleDisabled
							Else
								'All the server rows with rowerrors have been successfully deleted by the previous save
								Fields.SalesOrderLine_DispatchGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.InvisibleDisabled
							End If

							' Marked dirty while error rows are displayed, so they are saved
							' again.
							_cfg.Fields.SalesOrderLine_DispatchGrid.IsDirty = True
						Else
							Fields.SalesOrderLine_DispatchGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.InvisibleDisabled
							_cfg.Fields.SalesOrderLine_DispatchGrid.IsDirty = False
						End If
					End With

					.SalesOrderLine_DispatchGrid.ErrorData = Nothing
					.SalesOrderLine_DispatchGrid.RefreshGrid(gridData, Nothing)
					.SalesOrderLine_DispatchGrid.ControlPermissions.DesignPermissionType = PermissionType.VisibleEnabled
				Else
					' A new order has no dispatch lines, so the grid is hidden and disabled.
					.SalesOrderLine_DispatchGrid.ControlPermissions.DesignPermissionType = PermissionType.InvisibleDisabled
				End If

				.SalesOrderLine_DispatchGrid.ControlPermissions.ApplyPermissionType()

			End With

		End Sub

		''' <summary>
		''' Supplies the product column's combo data. Products are reloaded only when a client is
		''' set. When ClientID is Nothing, whatever cache item an earlier call loaded is kept.
		''' </summary>
		Private Sub RefreshGridCombos_SalesOrderLineGrid()

			With _cfg.Fields


				If .ClientID IsNot Nothing Then

					' Products are filtered by the current client, with the IsActive argument
					' passed as False.
					SalesOrderLineGrid_DATA.ProductID_CACHEITEM = RENNONOR.DATALAYER.Product_ByClientID.Get(IsActive:=False, ClientID:=.ClientID)
					If Not SalesOrderLineGrid_DATA.ProductID_CACHEITEM.Success Then
						Throw New ScreenDataException(SalesOrderLineGrid_DATA.ProductID_CACHEITEM)
					End If

				End If

				' The null-conditional access passes Nothing as combo data when no product cache
				' item has ever been loaded, instead of throwing.
				.SalesOrderLineGrid.SetComboData(Fields.SalesOrderLineGrid_Columns.ProductID, SalesOrderLineGrid_DATA.ProductID_CACHEITEM?.Data)

			End With

		End Sub

		''' <summary>
		''' Returns the subtitle read from the order record. It is Nothing for a new order on first
		''' load.
		''' </summary>
		Public Function GetScreenSubTitle() As String
			Return _cfg.Fields.SubtitleText
		End Function

		''' <summary>
		''' Each report tab method builds its report from SalesOrderID.Value, so it needs a saved
		''' order; a Nothing ID throws InvalidOperationException, which is not caught. Only a
		''' CacheItemException is handled: the tab report is cleared and its message is shown.
		''' </summary>
		Public Sub SalesOrderReportTab_BindReport()
			With _cfg.Fields
				Try
					' The report constructor receives the order ID, and any CacheItemException it
					' raises is turned into a message and a Nothing report.
					.SalesOrderReport_TabReport = New QUAVIRA.Common.Reports.SalesOrder.Custom.Report(.SalesOrderID.Value)
				Catch ex As CacheItemException
					.SalesOrderReport_TabReport = Nothing
					MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
				End Try

			End With
		End Sub

		Public Sub SalesOrder_BrokingReportTab_BindReport()
			With _cfg.Fields
				Try
					' Same pattern, building the broking report for the current order.
					.SalesOrder_BrokingReport_TabReport = New QUAVIRA.Common.Reports.SalesOrder_Broking.Custom.Report(.SalesOrderID.Value)
				Catch ex As CacheItemException
					.SalesOrder_BrokingReport_TabReport = Nothing
					MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
				End Try

			End With
		End Sub

		Public Sub SalesOrder_DispatchReportTab_BindReport()
			With _cfg.Fields
				Try
					' Same pattern, building the dispatch report.
					.SalesOrder_DispatchReport_TabReport = New QUAVIRA.Common.Reports.SalesOrder_Dispatch.Custom.Report(.SalesOrderID.Value)
				Catch ex As CacheItemException
					.SalesOrder_DispatchReport_TabReport = Nothing
					MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
				End Try

			End With
		End Sub

		Public Sub SalesOrder_PickListReportTab_BindReport()
			With _cfg.Fields
				Try
					' Same pattern, building the pick list report.
					.SalesOrder_PickListReport_TabReport = New QUAVIRA.Common.Reports.SalesOrder_PickList.Custom.Report(.SalesOrderID.Value)
				Catch ex As CacheItemException
					.SalesOrder_PickListReport_TabReport = Nothing
					MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
				End Try

			End With
		End Sub

		Public Sub SalesOrder_TastingNotesReportTab_BindReport()
			With _cfg.Fields
				Try
					' The tasting notes report class is built with False here. The gift tab below
					' builds the same class with True, so the two tabs differ only in that
					' argument.
					.SalesOrder_TastingNotesReport_TabReport = New QUAVIRA.Common.Reports.SalesOrder_TastingNotes.Custom.Report(.SalesOrderID.Value, False)
				Catch ex As CacheItemException
					.SalesOrder_TastingNotesReport_TabReport = Nothing
					MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
				End Try

			End With
		End Sub

		Public Sub SalesOrder_TastingNotesGiftReportTab_BindReport()
			With _cfg.Fields
				Try
					.SalesOrder_TastingNotesGiftReport_TabReport = New QUAVIRA.Common.Reports.SalesOrder_TastingNotes.Custom.Report(.SalesOrderID.Value, True)
				Catch ex As CacheItemException
					.SalesOrder_TastingNotesGiftReport_TabReport = Nothing
					MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
				End Try

			End With
		End Sub

		Public Sub SalesOrder_VCISOrderReportTab_BindReport()
			With _cfg.Fields
				Try
					' Same pattern, building the VCIS order report.
					.SalesOrder_VCISOrderReport_TabReport = New QUAVIRA.Common.Reports.SalesOrder_VCISOrder.Custom.Report(.SalesOrderID.Value)
				Catch ex As CacheItemException
					.SalesOrder_VCISOrderReport_TabReport = Nothing
					MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
				End Try

			End With
		End Sub

#Region "[PreSave/Save] Methods"

		''' <summary>
		''' Checks the main section's numeric boxes against their MinValue before Main_Save. All
		''' violations are gathered into one message, and the result is True only when there are
		''' none. Empty boxes are skipped, because each check first requires a non-Nothing value.
		''' </summary>
		Public Function Main_PreSave() As Boolean

			With _cfg.Fields

				Dim errList As New List(Of String)

				' For example, with MinValue 0 and a value of -5, the entry reads "* Default
				' Discount (%) is less than the minimum value (0)".
				If .DefaultDiscPercentTextBox.Value IsNot Nothing AndAlso .DefaultDiscPercentTextBox.Value < .DefaultDiscPercentTextBox.MinValue _
					Then
					errList.Add(String.Format("* Default Discount (%) is less than the minimum value ({0})", .DefaultDiscPercentTextBox.MinValue))
				End If

				If .DeliveryExcVatTextBox.Value IsNot Nothing AndAlso .DeliveryExcVatTextBox.Value < .DeliveryExcVatTextBox.MinValue _
					Then
					errList.Add(String.Format("* Delivery is less than the minimum value ({0})", .DeliveryExcVatTextBox.MinValue))
				End If

				If .DeliveryIncVATTextBox.Value IsNot Nothing AndAlso .DeliveryIncVATTextBox.Value < .DeliveryIncVATTextBox.MinValue _
					Then
					' The VAT-inclusive delivery box is reported under the label "VAT".
					errList.Add(String.Format("* VAT is less than the minimum value ({0})", .DeliveryIncVATTextBox.MinValue))
				End If

				' The user sees every failed check at once, one per line.
				If errList.Count > 0 Then

					MessageBoxHelper.ShowOK(String.Join(vbNewLine, errList), False)

				End If

				' Returns through the function name. Any collected error makes the pre-save check
				' fail.
				Main_PreSave = (errList.Count = 0)

			End With

		End Function

		''' <summary>
		''' Same minimum check for the delivery section, covering only the override delivery cost
		''' before DeliveryDetails_Save.
		''' </summary>
		Public Function DeliveryDetails_PreSave() As Boolean

			With _cfg.Fields

				Dim errList As New List(Of String)

				If .OverrideDeliveryCostTextBox.Value IsNot Nothing AndAlso .OverrideDeliveryCostTextBox.Value < .OverrideDeliveryCostTextBox.MinValue _
					Then
					errList.Add(String.Format("* Override is less than the minimum value ({0})", .OverrideDeliveryCostTextBox.MinValue))
				End If

				If errList.Count > 0 Then

					MessageBoxHelper.ShowOK(String.Join(vbNewLine, errList), False)

				End If

				' True only when the override cost is empty or not below its minimum.
				DeliveryDetails_PreSave = (errList.Count = 0)

			End With

		End Function

		''' <summary>
		''' Saves the main order fields in one data-layer call. On success it adopts the returned ID
		''' and clears IsDirty. On failure it logs non-validation errors and shows the user message.
		''' In both cases it records the row-version flag and returns the success state.
		''' </summary>
		Public Function Main_Save() As Boolean

			With _cfg.Fields
				' SalesOrderID is Nothing for a new order. Both the exclusive and inclusive
				' delivery values are sent, along with the three combo selections.
				Dim result As Framework.ProcResult = RENNONOR.DATALAYER.SalesOrder.Save(.ClientID, .DefaultDiscPercentTextBox.Value, .DeliveryExcVatTextBox.Value, .DeliveryLocationID, .DispatchLocationIDComboBox.SelectedValue, .InvoiceDueDateDatePicker.Value, .SaleByUID, .SaleLocationID, .SalesOrderID, .SellingClientID, .StockTypeID, .WooCommerceID, .WooCommerceNoTextBox.Value, .DeliveryIncVATTextBox.Value, .ClientPORefTextBox.Value, .InvoiceAddressIDComboBox.SelectedValue, .OrderContactIDComboBox.SelectedValue)

				If result.Success Then

					' The return value becomes the order ID, so a newly created order switches to
					' saved mode and the next RefreshControls loads it from the data layer.
					.SalesOrderID = result.ReturnValue
					Me.IsDirty = False

				Else

					' Only non-validation failures are logged; validation failures just show their
					' message.
					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)

				End If

				' Copied whether or not the save succeeded, so the caller can check it after a
				' failure.
				_cfg.HasRowVersionValidation = result.HasRowVersionValidation

				Return result.Success
			End With

		End Function

		''' <summary>
		''' Saves the delivery section for an existing order. It follows the same success, logging
		''' and row-version handling as Main_Save but leaves SalesOrderID unchanged.
		''' </summary>
		Public Function DeliveryDetails_Save() As Boolean

			With _cfg.Fields
				' Passes the delivery contact, messages, dispatch date, names, method, override
				' cost and delivery address. SalesOrderID must identify the order being updated.
				Dim result As Framework.ProcResult = RENNONOR.DATALAYER.SalesOrder_Delivery.Save(.DeliveryContactIDComboBox.SelectedValue, .GiftMsgTextBox.Value, .PersonalMsgTextBox.Value, .PickListMsgTextBox.Value, .SalesOrderID, .ScheduledDispatchDateDatePicker.Value, .DeliveryFirstNameTextBox.Value, .DeliveryLastNameTextBox.Value, .DeliveryMethodIDComboBox.SelectedValue, .OverrideDeliveryCostTextBox.Value, .DeliveryAddressIDComboBox.SelectedValue)

				If result.Success Then

					Me.IsDirty = False

				Else

					If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
					MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)

				End If

				' Recorded on success and on failure, just as in Main_Save.
				_cfg.HasRowVersionValidation = result.HasRowVersionValidation

				Return result.Success
			End With

		End Function

		''' <summary>
		''' Writes pending sales order line changes row by row: deletions first, then changed rows
		''' that are not marked deleted. Each failure is written into the row and copied into
		''' ErrorData, which Refresh_SalesOrderLineGrid later merges back onto the reloaded grid.
		''' </summary>
		Public Function SalesOrderLineGrid_Save() As Boolean
			With _cfg.Fields
				' A clean grid skips every call, and the result comes from IsSuccess as the grid
				' currently reports it.
				If Me._cfg.Fields.SalesOrderLineGrid.IsDirty Then

					' Counts are reset so that ErrorCount and SuccessCount reflect only this pass.
					Me._cfg.Fields.SalesOrderLineGrid.ResetCounts()

					' Selects rows whose deleted flag is True. A Nothing flag counts as not
					' deleted through GetValueOrDefault.
					For Each deletedRow In From deletedRow1 In Me._cfg.Fields.SalesOrderLineGrid.Data
											Where deletedRow1.Field(Of Boolean?)(Fields.SalesOrderLineGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault()
											Select deletedRow1

						' Each deletion is a separate call keyed by the line ID, so one failure
						' does not stop the remaining rows.
						Dim result = RENNONOR.DATALAYER.SalesOrderLine.Delete(deletedRow.Field(Of Integer?)(Silos.SalesOrderLine_GridList.Fields.SALESORDERLINEID))
						If Not result.Success Then

							If result.IsNotValidation Then
								MainForm.LogScreenProcResultError(result)
							End If

							' The error text and flag are set on the row before it is copied, so
							' the copy in ErrorData carries them into the next grid refresh.
							deletedRow.SetField(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
							deletedRow.SetField(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

							' ErrorData is created on the first failure as a clone of the grid
							' table. Clone copies the columns but not the rows, so imported rows
							' line up with the grid's layout.
							If Me._cfg.Fields.SalesOrderLineGrid.ErrorData Is Nothing Then
								Me._cfg.Fields.SalesOrderLineGrid.ErrorData = Me._cfg.Fields.SalesOrderLineGrid.Data.Clone
							End If

							' ImportRow copies the row into ErrorData, including the error columns
							' set just above.
							Me._cfg.Fields.SalesOrderLineGrid.ErrorData.ImportRow(deletedRow)

							Me._cfg.Fields.SalesOrderLineGrid.ErrorCount += 1
						Else
							Me._cfg.Fields.SalesOrderLineGrid.SuccessCount += 1
						End If
					Next

					' Changed rows that are also marked deleted are skipped, so a row is never
					' both deleted and saved in one pass.
					For Each changedRow In From changedRow1 In Me._cfg.Fields.SalesOrderLineGrid.Data
										   Where changedRow1.Field(Of Boolean?)(Fields.SalesOrderLineGrid_Columns.COLUMN_HASCHANGED.ColumnName) And _
												 Not changedRow1.Field(Of Boolean?)(Fields.SalesOrderLineGrid_Columns.COLUMN_ISDELETED.ColumnName)
										   Select changedRow1


						' Every changed line is saved with one call that passes batch size,
						' prices, quantities, notes, product, order and line IDs, dispatch
						' rotation number and the related purchase line. A row without a line ID
						' is passed with a Nothing ID.
						Dim result = RENNONOR.DATALAYER.SalesOrderLine_DutyPaid.Save(changedRow.Field(Of Integer?)(Silos.SalesOrderLine_GridList.Fields.BATCHSIZE), changedRow.Field(Of Decimal?)(Silos.SalesOrderLine_GridList.Fields.ITEMLISTPRICE), changedRow.Field(Of Decimal?)(Silos.SalesOrderLine_GridList.Fields.ITEMPRICE), changedRow.Field(Of Decimal?)(Silos.SalesOrderLine_GridList.Fields.ITEMQTY), changedRow.Field(Of String)(Silos.SalesOrderLine_GridList.Fields.NOTES), changedRow.Field(Of Integer?)(Silos.SalesOrderLine_GridList.Fields.PRODUCTID), changedRow.Field(Of Integer?)(Silos.SalesOrderLine_GridList.Fields.SALESORDERID), changedRow.Field(Of Integer?)(Silos.SalesOrderLine_GridList.Fields.SALESORDERLINEID), changedRow.Field(Of Decimal?)(Silos.SalesOrderLine_GridList.Fields.REQUESTEDQTY), changedRow.Field(Of Integer?)(Silos.SalesOrderLine_GridList.Fields.WOOCOMMERCEID), changedRow.Field(Of String)(Silos.SalesOrderLine_GridList.Fields.DISPATCHROTATIONNO), changedRow.Field(Of Integer?)(Silos.SalesOrderLine_GridList.Fields.RELATEDPURCHASEORDERLINEID))

						If Not result.Success Then

							If result.IsNotValidation Then
								MainForm.LogScreenProcResultError(result)
							End If

							' A failed save is recorded the same way as a failed delete, so both
							' kinds come back through the same merge step.
							changedRow.SetField(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
							changedRow.SetField(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

							' Created lazily here as well, in case no deletion failed earlier in
							' this pass.
							If Me._cfg.Fields.SalesOrderLineGrid.ErrorData Is Nothing Then
								Me._cfg.Fields.SalesOrderLineGrid.ErrorData = Me._cfg.Fields.SalesOrderLineGrid.Data.Clone
							End If

							Me._cfg.Fields.SalesOrderLineGrid.ErrorData.ImportRow(changedRow)

							Me._cfg.Fields.SalesOrderLineGrid.ErrorCount += 1
						Else
							Me._cfg.Fields.SalesOrderLineGrid.SuccessCount += 1
						End If
					Next

				End If

				' The outcome is reported by the grid's IsSuccess, using the error and success
				' counts gathered in this pass.
				Return Me._cfg.Fields.SalesOrderLineGrid.IsSuccess

			End With

		End Function

#End Region
	End Class
End Namespace
