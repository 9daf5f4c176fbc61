' Moves one delivery order line between the database and the editor fields held in the shared
' configuration. RefreshControls blanks the fields on first load and calls LoadScreenData, which
' puts the stored row in SCREENDATA.CacheItem. It then fills each control from that row for an
' existing line, or, for a new line, copies defaults from the parent purchase order. Events are
' suppressed while the controls load. Main_PreSave checks lower bounds before Main_Save writes
' every field and keeps the returned ID, and Delete removes the row by the current ID. IsDirty is
' cleared after a successful refresh or save.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Structures
Imports Silos = QUAVIRA.Common.DAL.Silos

Namespace DeliveryOrderLine.Editor

	''' <summary>
	''' Keeps no record values of its own apart from IsDirty: field values live in _cfg.Fields, and
	''' loaded rows live in SCREENDATA.
	''' </summary>
	Public Class DataBinder

#Region "Constructors"

		''' <summary>
		''' Keeps the configuration that every method reads and writes, and starts the binder in a
		''' clean state.
		''' </summary>
		Public Sub New(ByVal configuration As Configuration)

			' Initialise properties
			Me.IsDirty = False

			' Initialise members
			_cfg = configuration

			' Reset flags
			Me.IsDirty = False

		End Sub

#End Region

#Region "Members"

		''' <summary>
		''' Shared screen configuration: fields, spawn parameters and flags. It also leads back to a
		''' binder through _cfg.DataBinder.
		''' </summary>
		Private ReadOnly _cfg As Configuration

#End Region

#Region "Properties"

		''' <summary>
		''' This class only ever clears it, after a successful refresh or save, and never sets it to
		''' True.
		''' </summary>
		Public Property IsDirty As Boolean

#End Region

#Region "Methods"

		''' <summary>
		''' If we are editing an existing line, then get it's values
		''' </summary>
		''' <remarks></remarks>
		Private Sub LoadScreenData()

			' Local variables
			With _cfg.Fields

				' If we are editing an existing record then read the data from the db
				If .DeliveryOrderLineID.HasValue Then

					' Get the record
					Dim item As CacheItem = DataLayer.DeliveryOrderLine.Get(.DeliveryOrderLineID)
					' A failed read and a result that is not exactly one row both raise
					' ScreenDataException; the row-count case passes True as well.
					If Not item.Success Then
						Throw New ScreenDataException(item)
					ElseIf Not item.IsSingleRow Then
						Throw New ScreenDataException(item, True)
					End If
					' Stored in SCREENDATA so RefreshControls can read every column from this same
					' row.
					SCREENDATA.CacheItem = item

				Else
					' A new line has no row. Every read of CacheItem in RefreshControls is guarded
					' by DeliveryOrderLineID.HasValue, so this Nothing is not read there.
					SCREENDATA.CacheItem = Nothing
				End If

			End With

		End Sub

		''' <summary>
		''' Refresh the controls on the screen
		''' </summary>
		''' <remarks></remarks>
		Public Sub RefreshControls()

			With _cfg.Fields

				' Suppress events while we load the controls
				WFSV.IsSuppressEvents = True
				' The Finally turns suppression off even when a ScreenDataException escapes while
				' loading.
				Try

				' Reset the controls if this is the first load
				If Not _cfg.IsInitialised Then
					' On first load every field is blanked and the ID is then taken from the spawn
					' parameters, where Nothing means a new line. Later refreshes keep the current
					' ID, so after Main_Save has stored a new ID the saved row is read back.
					.DeliveryOrderLineID = Nothing
					.PurchaseOrderID = Nothing
					.SubtitleText = Nothing
					.ApproxWeightTextBox.Value = Nothing
					.CollectionDateDatePicker.Value = Nothing
					.CollectionLocationTextBox.Value = Nothing
					.DeliveryLocationTextBox.Value = Nothing
					.DeliveryServiceLevelIDComboBox.SelectedValue = Nothing
					.LinePriceTextBox.Value = Nothing
					.NoOfCasesTextBox.Value = Nothing
					.NoOfPalletsTextBox.Value = Nothing
					.NoteTextBox.Value = Nothing
					.RedsExcVATTextBox.Value = Nothing
					.ReleaseCodeTextBox.Value = Nothing
					.IsCancelled = False
					.IsConfirmed = False
					.IsPending = False
					.CurrencyCodeTextBox.Value = Nothing
					.RelatedPurchaseOrderID = Nothing
					.ScheduledDeliveryDateDatePicker.Value = Nothing
					.DeliveryOrderLineID = _cfg.SpawnParameters.DeliveryOrderLineID
				End If

				' Load the data
				LoadScreenData()

				' When the configuration asks to abort and close, no control is bound and IsDirty
				' keeps its value.
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
				Else

					' PurchaseOrderID
					If .DeliveryOrderLineID.HasValue Then .PurchaseOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.DeliveryOrderLine.Fields.PURCHASEORDERID, True)
					' A new line takes its purchase order from the spawn parameters only on first
					' load. On a later refresh the value already in the field stays.
					If Not .DeliveryOrderLineID.HasValue AndAlso Not _cfg.IsInitialised Then .PurchaseOrderID = _cfg.SpawnParameters.PurchaseOrderID

					' SubtitleText
					If .DeliveryOrderLineID.HasValue Then .SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DeliveryOrderLine.Fields.SUBTITLETEXT, True)

					' ApproxWeight
					If .DeliveryOrderLineID.HasValue Then .ApproxWeightTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.DeliveryOrderLine.Fields.APPROXWEIGHT, True)

					' CollectionDate
					If .DeliveryOrderLineID.HasValue Then .CollectionDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.DeliveryOrderLine.Fields.COLLECTIONDATE, True)

					' CollectionLocation
					If .DeliveryOrderLineID.HasValue Then .CollectionLocationTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DeliveryOrderLine.Fields.COLLECTIONLOCATION, True)

					' DeliveryLocation
					If .DeliveryOrderLineID.HasValue Then .DeliveryLocationTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DeliveryOrderLine.Fields.DELIVERYLOCATION, True)

					' DeliveryServiceLevelID
					SCREENDATA.DeliveryServiceLevelIDComboBox_CACHEITEM = DataLayer.DeliveryServiceLevel.Get()
					' The service-level list is fetched again on every refresh for new and
					' existing lines, and a failed fetch throws. The combo is initialised with
					' that list before the stored ID is selected.
					If Not SCREENDATA.DeliveryServiceLevelIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DeliveryServiceLevelIDComboBox_CACHEITEM, False, False)
					.DeliveryServiceLevelIDComboBox.Initialize(SCREENDATA.DeliveryServiceLevelIDComboBox_CACHEITEM.Data, Silos.DeliveryServiceLevel.Fields.DELIVERYSERVICELEVELID, Silos.DeliveryServiceLevel.Fields.DELIVERYSERVICELEVELNAME)
					If .DeliveryOrderLineID.HasValue Then .DeliveryServiceLevelIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.DeliveryOrderLine.Fields.DELIVERYSERVICELEVELID, True)

					' LinePrice
					If .DeliveryOrderLineID.HasValue Then .LinePriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.DeliveryOrderLine.Fields.LINEPRICE, True)

					' NoOfCases
					If .DeliveryOrderLineID.HasValue Then .NoOfCasesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.DeliveryOrderLine.Fields.NOOFCASES, True)

					' NoOfPallets
					If .DeliveryOrderLineID.HasValue Then .NoOfPalletsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.DeliveryOrderLine.Fields.NOOFPALLETS, True)

					' Note
					If .DeliveryOrderLineID.HasValue Then .NoteTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DeliveryOrderLine.Fields.NOTE, True)

					' RedsExcVAT
					If .DeliveryOrderLineID.HasValue Then .RedsExcVATTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.DeliveryOrderLine.Fields.REDSEXCVAT, True)

					' ReleaseCode
					If .DeliveryOrderLineID.HasValue Then .ReleaseCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DeliveryOrderLine.Fields.RELEASECODE, True)

					' IsCancelled
					If .DeliveryOrderLineID.HasValue Then .IsCancelled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DeliveryOrderLine.Fields.ISCANCELLED, True)
					' For a new line with a parent order, this flag and the ones below, plus
					' currency, related order and scheduled date, default from that purchase
					' order. Each of these lines calls DataLayer.PurchaseOrder.Get again for it.
					If Not .DeliveryOrderLineID.HasValue AndAlso .PurchaseOrderID.HasValue Then .IsCancelled = DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Boolean)(Silos.PurchaseOrder.Fields.ISCANCELLED, True)

					' IsConfirmed
					If .DeliveryOrderLineID.HasValue Then .IsConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DeliveryOrderLine.Fields.ISCONFIRMED, True)
					If Not .DeliveryOrderLineID.HasValue AndAlso .PurchaseOrderID.HasValue Then .IsConfirmed = DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Boolean)(Silos.PurchaseOrder.Fields.ISCONFIRMED, True)

					' IsPending
					If .DeliveryOrderLineID.HasValue Then .IsPending = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.DeliveryOrderLine.Fields.ISPENDING, True)
					If Not .DeliveryOrderLineID.HasValue AndAlso .PurchaseOrderID.HasValue Then .IsPending = DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Boolean)(Silos.PurchaseOrder.Fields.ISPENDING, True)

					' CurrencyCode
					If .DeliveryOrderLineID.HasValue Then .CurrencyCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.DeliveryOrderLine.Fields.CURRENCYCODE, True)
					If Not .DeliveryOrderLineID.HasValue AndAlso .PurchaseOrderID.HasValue Then .CurrencyCodeTextBox.Value = DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of String)(Silos.PurchaseOrder.Fields.CURRENCYCODE, True)

					' RelatedPurchaseOrderID
					.RelatedPurchaseOrderIDSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.View
					If .DeliveryOrderLineID.HasValue Then .RelatedPurchaseOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.DeliveryOrderLine.Fields.RELATEDPURCHASEORDERID, True)
					If Not .DeliveryOrderLineID.HasValue AndAlso .PurchaseOrderID.HasValue Then
						' For a new line the related purchase order defaults to the parent order's
						' own ID, and the selector text is looked up through _cfg.DataBinder.
						.RelatedPurchaseOrderID = DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of Integer?)(Silos.PurchaseOrder.Fields.PURCHASEORDERID, True)
						_cfg.DataBinder.RelatedPurchaseOrderIDSelector_SetDisplayValue()
					End If
					If Not .DeliveryOrderLineID.HasValue AndAlso .RelatedPurchaseOrderID.HasValue Then
						' The TextChanged custom method is called directly here while events are
						' suppressed. Its result is kept in _cfg.CustomMethodResult, and any user
						' message is shown before loading continues.
						_cfg.CustomMethodResult = _cfg.CustomMethods.RelatedPurchaseOrderIDSelector_TextChanged(.RelatedPurchaseOrderIDSelector, Nothing)
						If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
					End If
					' Runs on every load, so an existing line's stored related order, or an empty
					' one, also gets its display text. For a new line with a parent order this
					' repeats the lookup above.
					RelatedPurchaseOrderIDSelector_SetDisplayValue()

					' ScheduledDeliveryDate
					If .DeliveryOrderLineID.HasValue Then .ScheduledDeliveryDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.DeliveryOrderLine.Fields.SCHEDULEDDELIVERYDATE, True)
					If Not .DeliveryOrderLineID.HasValue AndAlso .PurchaseOrderID.HasValue Then .ScheduledDeliveryDateDatePicker.Value = DataLayer.PurchaseOrder.Get(.PurchaseOrderID).GetSingleValue(Of DateTime?)(Silos.PurchaseOrder.Fields.SCHEDULEDDELIVERYDATE, True)

					' Turn events back on
					WFSV.IsSuppressEvents = False

					' Reset flags
					IsDirty = False

				End If
				Finally
					' Runs on every path, including abort and exceptions, so suppression never
					' stays on after RefreshControls.
					WFSV.IsSuppressEvents = False
				End Try

			End With

		End Sub

		''' <summary>
		''' Set the initial values of the controls
		''' </summary>
		''' <remarks></remarks>
		Public Sub SetControlInitialValues()

			With _cfg.Fields
				' Only the two date pickers record a starting value here; the other controls get
				' none from this method.
				.CollectionDateDatePicker.InitialValue = .CollectionDateDatePicker.Value
				.ScheduledDeliveryDateDatePicker.InitialValue = .ScheduledDeliveryDateDatePicker.Value
			End With

		End Sub

		''' <summary>
		''' Set the display value of the related purchase order selector
		''' </summary>
		''' <remarks></remarks>
		Public Sub RelatedPurchaseOrderIDSelector_SetDisplayValue()

			With _cfg.Fields

				' With no related order, or when the search returns no row, the selector shows
				' nothing.
				If .RelatedPurchaseOrderID.HasValue Then

					' Look up the display text
					Dim searchResult = DataLayer.PurchaseOrder_Search.Get(Nothing, .RelatedPurchaseOrderID, Nothing)
					If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
					Dim data As DataTable = searchResult.Data
					If GeneralHelpers.IsNotEmpty(data) Then
						' The search is by ID only, and the first row's PurchaseOrderNoText
						' becomes the display text. A failed search throws ScreenDataException.
						.RelatedPurchaseOrderIDSelector.Value = data.Rows(0).Field(Of String)(Silos.PurchaseOrder_Search.Fields.PURCHASEORDERNOTEXT).ToString()
					Else
						.RelatedPurchaseOrderIDSelector.Value = Nothing
					End If

				Else
					.RelatedPurchaseOrderIDSelector.Value = Nothing
				End If

			End With

		End Sub

		''' <summary>
		''' Set the screen sub title
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetScreenSubTitle() As String
			' Returns whatever RefreshControls bound: the stored subtitle for an existing line,
			' and Nothing for a new line because it is blanked on first load and never set from
			' the purchase order.
			Return _cfg.Fields.SubtitleText
		End Function

		''' <summary>
		''' Checks to see if the pre save checks pass
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function Main_PreSave() As Boolean

			' Local variables
			Dim errorList As New List(Of String)

			' Validate the screen
			With _cfg.Fields

				' Are the values we are trying to save larger than the database columns?
				If .ApproxWeightTextBox.Value IsNot Nothing AndAlso .ApproxWeightTextBox.Value < .ApproxWeightTextBox.MinValue Then errorList.Add(String.Format("* Approx Weight (KG) is less than the minimum value ({0})", .ApproxWeightTextBox.MinValue))
				' Only lower bounds are checked, and an empty box passes. All failures are
				' gathered and shown as one message joined by new lines, so False means the user
				' has already been told. For example, NoOfCases -1 against a MinValue of 0 adds "*
				' No of Cases is less than the minimum value (0)".
				If .LinePriceTextBox.Value IsNot Nothing AndAlso .LinePriceTextBox.Value < .LinePriceTextBox.MinValue Then errorList.Add(String.Format("* Delivery Cost is less than the minimum value ({0})", .LinePriceTextBox.MinValue))
				If .NoOfCasesTextBox.Value IsNot Nothing AndAlso .NoOfCasesTextBox.Value < .NoOfCasesTextBox.MinValue Then errorList.Add(String.Format("* No of Cases is less than the minimum value ({0})", .NoOfCasesTextBox.MinValue))
				If .NoOfPalletsTextBox.Value IsNot Nothing AndAlso .NoOfPalletsTextBox.Value < .NoOfPalletsTextBox.MinValue Then errorList.Add(String.Format("* No of Pallets is less than the minimum value ({0})", .NoOfPalletsTextBox.MinValue))
				If .RedsExcVATTextBox.Value IsNot Nothing AndAlso .RedsExcVATTextBox.Value < .RedsExcVATTextBox.MinValue Then errorList.Add(String.Format("* Reds is less than the minimum value ({0})", .RedsExcVATTextBox.MinValue))

			End With

			' Show any errors
			If errorList.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorList), False)

			' Return result
			Return errorList.Count = 0

		End Function

		''' <summary>
		''' Save the record
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function Main_Save() As Boolean

			' Local variables
			Dim result As ProcResult

			' Save the record
			With _cfg.Fields

				' Do the save
				result = DataLayer.DeliveryOrderLine.Save(.ApproxWeightTextBox.Value, .CollectionDateDatePicker.Value, .CollectionLocationTextBox.Value, .DeliveryLocationTextBox.Value, .DeliveryOrderLineID, .DeliveryServiceLevelIDComboBox.SelectedValue, .LinePriceTextBox.Value, .NoOfCasesTextBox.Value, .NoOfPalletsTextBox.Value, .NoteTextBox.Value, .PurchaseOrderID, .RedsExcVATTextBox.Value, .RelatedPurchaseOrderID, .ReleaseCodeTextBox.Value, .ScheduledDeliveryDateDatePicker.Value)

				' If all is good, then update our binding key
				If result.Success Then
					' The returned ID becomes the binding key, so a new line turns into an edit of
					' the saved row. HasRowVersionValidation is copied to the configuration after
					' both success and failure.
					.DeliveryOrderLineID = result.ReturnValue
					IsDirty = False
				Else

					' Log an error
					If result.IsNotValidation Then
						' Only non-validation failures are logged, but every failure message is
						' shown to the user before False is returned.
						MainForm.LogScreenProcResultError(result)
					End If

					' Show any error message
					MessageBoxHelper.ShowOK(result.UserErrorMessage())

				End If

				' Save the result
				_cfg.HasRowVersionValidation = result.HasRowVersionValidation

			End With

			' Return result
			Return result.Success

		End Function

		''' <summary>
		''' Delete the record
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function Delete() As Boolean

			' Local variables
			Dim result As ProcResult

			' Get the id of the record 
			result = DataLayer.DeliveryOrderLine.Delete(_cfg.Fields.DeliveryOrderLineID)
			' On success True is returned without changing IsDirty or the ID. On failure a
			' non-validation error is logged, the message is shown and False is returned.
			If result.Success Then
				Return True
			Else

				' Log an error
				If result.IsNotValidation Then
					MainForm.LogScreenProcResultError(result)
				End If

				' Show any error message
				MessageBoxHelper.ShowOK(result.UserErrorMessage())
				Return False

			End If

		End Function

#End Region

	End Class

End Namespace
