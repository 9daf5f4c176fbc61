' Binds one bonded pick list record and its item grid to the screen fields held in the shared
' configuration, and writes edits back through RENNONOR.DataLayer. RefreshControls loads the
' header row into the fields. RefreshMainFilters fills the filter lists and sets their defaults,
' and Refresh_Grid loads the items that match those filters. Grid_Save saves each changed row on
' its own and gathers failed rows in the grid's ErrorData. The next Refresh_Grid merges those rows
' into the reloaded data and then clears ErrorData. Field writes made while loading run with
' WFSV.IsSuppressEvents set.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Reports


Imports QUAVIRA.Main.Screens.BondedPickList.Details.Fields



Namespace BondedPickList.Details
	Public Class DataBinder


#Region " Constructor and Raw Data Properties "

		''' <summary>
		''' Set to False after RefreshControls and after a successful Notes_Save.
		''' </summary>
		Public Property IsDirty As Boolean = False

		''' <summary>
		''' Holds the shared screen state: the Fields, the spawn parameters and the initialisation
		''' and abort flags that every method here reads.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Sub New(configuration As Configuration)
			_cfg = configuration

			Me.IsDirty = False

		End Sub

#End Region


#Region " Screen Level "

		''' <summary>
		''' Fetches the single header row when an ID is present, and clears SCREENDATA.CacheItem
		''' when there is none. A failed call throws ScreenDataException. A result that is not
		''' exactly one row also throws, with True as the second argument.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields

				If .BondedPickListID.HasValue Then ' Some interaction with the server
					Dim cacheItem As CacheItem = RENNONOR.DataLayer.BondedPickList.Get(.BondedPickListID)
					If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
					If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)

					SCREENDATA.CacheItem = cacheItem
				Else
					SCREENDATA.CacheItem = Nothing
				End If

			End With
		End Sub


		''' <summary>
		''' Copies the loaded header values into the fields. On the first call, before
		''' initialisation, it clears every field and then takes the ID from the spawn parameters.
		''' Without an ID the fields keep their cleared values, so a new record starts blank.
		''' </summary>
		Public Sub RefreshControls()

			With _cfg.Fields

				' Suppresses events so that setting field values here does not fire change
				' handlers. The Finally block turns suppression off again, even when loading
				' throws.
				WFSV.IsSuppressEvents = True
				Try

				If Not _cfg.IsInitialised Then
					.BondedPickListID = Nothing
					.BondedPickListTypeID = Nothing
					.ClientID = Nothing
					.ConfirmedByUID = Nothing
					.ConfirmedDateTime = Nothing
					.FromLocationID = Nothing
					.HasRelatedBondedPickList = False
					.IsConfirmedDutyPayment = False
					.IsNotToUnit = False
					.RelatedBondedPickListID = Nothing
					.RelatedPurchaseOrderID = Nothing
					.RelatedSalesOrderID = Nothing
					.SubtitleText = Nothing
					.ToLocationID = Nothing

					.LocationID = Nothing
					.MovementTypeID = Nothing

					.NotesTextBox.Value = Nothing

					' Must be set after the clearing above and before LoadScreenData, which reads
					' this ID to decide whether to query the server.
					.BondedPickListID = _cfg.SpawnParameters.BondedPickListID
				End If

				' Populate
				LoadScreenData()

				' Stops here without copying values or resetting IsDirty when the screen has been
				' flagged to close.
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Return
				End If

				' Each field is read from the single cached row only when an ID exists, since
				' SCREENDATA.CacheItem is Nothing otherwise.
				If .BondedPickListID.HasValue Then .BondedPickListTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.BondedPickList.Fields.BONDEDPICKLISTTYPEID, True)
				If .BondedPickListID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.BondedPickList.Fields.CLIENTID, True)
				If .BondedPickListID.HasValue Then .ConfirmedByUID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.BondedPickList.Fields.CONFIRMEDBYUID, True)
				If .BondedPickListID.HasValue Then .ConfirmedDateTime = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(QUAVIRA.Common.DAL.Silos.BondedPickList.Fields.CONFIRMEDDATETIME, True)
				If .BondedPickListID.HasValue Then .FromLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.BondedPickList.Fields.FROMLOCATIONID, True)
				If .BondedPickListID.HasValue Then .HasRelatedBondedPickList = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.BondedPickList.Fields.HASRELATEDBONDEDPICKLIST, True)
				If .BondedPickListID.HasValue Then .IsConfirmedDutyPayment = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.BondedPickList.Fields.ISCONFIRMEDDUTYPAYMENT, True)
				If .BondedPickListID.HasValue Then .IsNotToUnit = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.BondedPickList.Fields.ISNOTTOUNIT, True)
				If .BondedPickListID.HasValue Then .RelatedBondedPickListID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.BondedPickList.Fields.RELATEDBONDEDPICKLISTID, True)
				If .BondedPickListID.HasValue Then .RelatedPurchaseOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.BondedPickList.Fields.RELATEDPURCHASEORDERID, True)
				If .BondedPickListID.HasValue Then .RelatedSalesOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.BondedPickList.Fields.RELATEDSALESORDERID, True)
				If .BondedPickListID.HasValue Then .SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.BondedPickList.Fields.SUBTITLETEXT, True)
				If .BondedPickListID.HasValue Then .ToLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.BondedPickList.Fields.TOLOCATIONID, True)

				If .BondedPickListID.HasValue Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.BondedPickList.Fields.NOTES, True)

				Finally
				WFSV.IsSuppressEvents = False
				End Try

				' Reset after every value is written, so the load itself never leaves the screen
				' marked as changed.
				Me.IsDirty = False

			End With
		End Sub


		Public Sub SetControlInitialValues()
		End Sub


#End Region


#Region " Grid Level "

		''' <summary>
		''' Reloads the item rows using the current filter values and adds the screen-only status
		''' columns. It then restores rows that failed in the last Grid_Save. With no header ID, the
		''' grid is hidden instead.
		''' </summary>
		Public Sub Refresh_Grid()

			With _cfg.Fields

				If .BondedPickListID.HasValue Then

					Grid_DATA.CacheItem = RENNONOR.DataLayer.BondedPickListItem_List.Get(.DBSearchTextFilterTextBox.Value, .BondedPickListID, .HasStockFilterCheckBox.IsChecked.Value, .IsNotZeroFilterCheckBox.IsChecked.Value, .ProducerIDFilterComboBox.SelectedValue, .ProductID, .PurchaseOrderNoFilterTextBox.Value, .SupplierIDFilterComboBox.SelectedValue)
					If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

					.Grid.ControlPermissions.RuntimePermissionType = PermissionType.FullAccess

					Dim dt As DataTable = Grid_DATA.CacheItem.Data


					' Add screen specific columns

					' IsValid - allows data level validation settings
					Dim isValidColumn As DataColumn = New DataColumn(Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean))
					' Every fetched row starts valid, not deleted, unchanged and without error.
					' Grid_Save only sends rows whose changed flag is True.
					isValidColumn.DefaultValue = True
					dt.Columns.Add(isValidColumn)

					' IsDeleted - allows the grid rows marked for delete to be displayed
					Dim isDeletedColumn As DataColumn = New DataColumn(Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean))
					isDeletedColumn.DefaultValue = False
					dt.Columns.Add(isDeletedColumn)

					' HasChanged
					Dim hasChangedColumn As DataColumn = New DataColumn(Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean))
					hasChangedColumn.DefaultValue = False
					dt.Columns.Add(hasChangedColumn)

					Dim errorFlagColumn As DataColumn = New DataColumn(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean))
					errorFlagColumn.DefaultValue = False
					dt.Columns.Add(errorFlagColumn)

					Dim errorTextColumn As DataColumn = New DataColumn(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String))
					errorTextColumn.DefaultValue = ""
					dt.Columns.Add(errorTextColumn)


					' Add any error data just returned from saving, for display
					If .Grid.ErrorData IsNot Nothing Then

						Dim affectedRows As List(Of String) = New List(Of String)

						For Each row As DataRow In .Grid.ErrorData.Rows

							Dim findID As Integer? = row.Field(Of Integer?)(Grid_Columns.BondedPickListItemID.ColumnName)

							If findID.HasValue Then
								' Finds the freshly loaded row with the same item ID. If it is
								' found, the failed row's values, including its edits and error
								' text, replace it.
								Dim updates = From changedRow As DataRow In dt.Rows Where changedRow.Field(Of Integer?)(Grid_Columns.BondedPickListItemID.ColumnName) = findID Select changedRow

								If (Not updates.Any()) Then
									Dim existingErrorText As String = row.Field(Of String)(Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
									' The row has vanished from the reload. Its ID and the error
									' text from the first "*" onward are kept for the message
									' shown below.
									affectedRows.Add($"{Grid_Columns.BondedPickListItemID.ColumnName}: {findID}{vbCrLf}{existingErrorText.Substring(existingErrorText.IndexOf("*")) & vbCrLf}")
								Else
									dt.Rows(dt.Rows.IndexOf(updates(0))).ItemArray = row.ItemArray
								End If

							Else
								' Rows with no item ID were never saved, so they have no match.
								' They are inserted at the top so the user sees them first.
								Dim newRow As DataRow = dt.NewRow()
								newRow.ItemArray = row.ItemArray
								dt.Rows.InsertAt(newRow, 0)
							End If

						Next

						If affectedRows.Count > 0 Then
							MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, affectedRows.ToArray())}")
						End If

						' The error column stays visible while at least one error row reached the
						' grid. For example, 3 error rows with 1 missing gives 3 > 1, so the
						' column shows. With all 3 missing, it is hidden.
						If .Grid.ErrorData.Rows.Count > affectedRows.Count Then
							Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadAccess
						Else
							Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
						End If

						' The restored rows still hold unsaved edits, so the grid stays dirty.
						' Otherwise it is clean after a fresh load.
						.Grid.IsDirty = True

					Else
						Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
						.Grid.IsDirty = False
					End If

					' Cleared so the same errors are not merged again on the next refresh.
					.Grid.ErrorData = Nothing

					.Grid.RefreshGrid(dt, Nothing)

					.Grid.ControlPermissions.DesignPermissionType = PermissionType.FullAccess

				Else
					.Grid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
				End If

				' Now all permission settings have been applied, modify control enabled status
				.Grid.ControlPermissions.ApplyPermissionType()

			End With
		End Sub

#End Region


#Region " Main Filters "

		''' <summary>
		''' On first initialisation it resets every filter. On every call it reloads the producer
		''' and supplier lists and redisplays the product name. Afterwards it shows or hides the
		''' filter button according to Filters_IsValid.
		''' </summary>
		Public Sub RefreshMainFilters()
			With _cfg.Fields

				WFSV.IsSuppressEvents = True
				Try

				If Not _cfg.IsInitialised Then
					.DBSearchTextFilterTextBox.Value = Nothing
					.ProductID = Nothing
					.ProducerIDFilterComboBox.SelectedValue = Nothing
					.PurchaseOrderNoFilterTextBox.Value = Nothing
					.SupplierIDFilterComboBox.SelectedValue = Nothing
					.IsNotZeroFilterCheckBox.IsChecked = False
					.HasStockFilterCheckBox.IsChecked = False
				End If

				' A failed list fetch throws ScreenDataException before the combo box is
				' initialised.
				FILTER_PANEL_DATA.ProducerID_CACHEITEM = RENNONOR.DataLayer.Producer_List.Get
				If Not FILTER_PANEL_DATA.ProducerID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProducerID_CACHEITEM)
				.ProducerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProducerID_CACHEITEM.Data, Producer_List.Fields.PRODUCERID, Producer_List.Fields.PRODUCERNAME)

				FILTER_PANEL_DATA.SupplierID_CACHEITEM = RENNONOR.DataLayer.Supplier_SimpleList.Get()
				If Not FILTER_PANEL_DATA.SupplierID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.SupplierID_CACHEITEM)
				.SupplierIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SupplierID_CACHEITEM.Data, Supplier_SimpleList.Fields.SUPPLIERID, Supplier_SimpleList.Fields.SUPPLIERNAME)

				' Stock filtering defaults to on only for the first load, and only when the screen
				' was not opened with a spawn call value.
				If Not _cfg.IsInitialised Then
					If Not _cfg.SpawnParameters.HasSpawnCallValue Then
						.HasStockFilterCheckBox.IsChecked = True
					End If
				End If

				ProductIDFilterSelector_SetDisplayValue()

				Finally
				WFSV.IsSuppressEvents = False
				End Try

				' Runs after suppression ends. The button stays hidden until the purchase order
				' number is in range.
				If _cfg.DataBinder.Filters_IsValid() Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
				End If


			End With
		End Sub


		''' <summary>
		''' A blank purchase order number passes. A value below MinValue or above MaxValue fails.
		''' </summary>
		Public Function Filters_IsValid() As Boolean
			With _cfg.Fields

				If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value < .PurchaseOrderNoFilterTextBox.MinValue Then
					Return False
				ElseIf .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value > .PurchaseOrderNoFilterTextBox.MaxValue Then
					Return False
				Else
					Return True
				End If

			End With
		End Function

		''' <summary>
		''' Looks up the selected product by ID and shows the full name from the first result row.
		''' The selector is cleared when there is no ID or no matching product. A failed search
		''' throws ScreenDataException.
		''' </summary>
		Public Sub ProductIDFilterSelector_SetDisplayValue()
			With _cfg.Fields

				If .ProductID.HasValue Then


					Dim searchResult = RENNONOR.DataLayer.Product_Search.Get(productID:=.ProductID)
					If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
					Dim product_List As DataTable = searchResult.Data

					If QUAVIRA.Common.Helpers.GeneralHelpers.IsNotEmpty(product_List) Then

						.ProductIDFilterSelector.Value = product_List.Rows(0).Field(Of String)(Product_Search.Fields.PRODUCTFULLNAME).ToString()

					Else

						.ProductIDFilterSelector.Value = Nothing

					End If

				Else

					.ProductIDFilterSelector.Value = Nothing

				End If

			End With
		End Sub

#End Region


#Region " Other Screen Values "

		''' <summary>
		''' Returns the subtitle loaded by RefreshControls, which is Nothing before a record is
		''' loaded or when there is no ID.
		''' </summary>
		Public Function GetScreenSubTitle() As String

			With _cfg.Fields

				Return .SubtitleText

			End With

		End Function

#End Region


#Region " Report Tabs Bindings "

		''' <summary>
		''' Builds the report from the header ID and the current filter values, so it matches the
		''' grid's filtering. A CacheItemException clears the report and shows its message. Any
		''' other exception is passed on to the caller.
		''' </summary>
		Public Sub BondedPickListReportTab_BindReport()

			With _cfg.Fields

				Try

					.BondedPickListReport_TabReport = New QUAVIRA.Common.Reports.BondedPickList.Custom.Report(.BondedPickListID, .ProductID, .ProducerIDFilterComboBox.SelectedValue, .PurchaseOrderNoFilterTextBox.Value, .SupplierIDFilterComboBox.SelectedValue, .DBSearchTextFilterTextBox.Value, .IsNotZeroFilterCheckBox.IsChecked.Value, .HasStockFilterCheckBox.IsChecked.Value)

				Catch exCache As CacheItemException
					.BondedPickListReport_TabReport = Nothing
					MessageBoxHelper.ShowOK(exCache.UserErrorMessage)
				End Try


			End With

		End Sub

#End Region


#Region " Notes Tab Bindings "

		''' <summary>
		''' Collects validation messages and shows them joined by line breaks. It returns True only
		''' when there are none.
		''' </summary>
		Public Function Notes_PreSave() As Boolean
			With _cfg.Fields

				Dim validationErrors As New List(Of String)

				If validationErrors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationErrors))

				Return (validationErrors.Count = 0)

			End With
		End Function


		''' <summary>
		''' Saves the header fields together with the notes. On success the screen is marked clean.
		''' On failure, errors that are not validation errors are logged, and the user's message is
		''' shown either way.
		''' </summary>
		Public Function Notes_Save() As Boolean

			With _cfg.Fields

				Dim save_Result As ProcResult = RENNONOR.DataLayer.BondedPickList.Save(.BondedPickListID, .BondedPickListTypeID, .ClientID, .FromLocationID, .ToLocationID, .NotesTextBox.Value, .RelatedBondedPickListID)

				If save_Result.Success Then

					Me.IsDirty = False

				Else

					If save_Result.IsNotValidation Then MainForm.LogScreenProcResultError(save_Result)
					MessageBoxHelper.ShowOK(save_Result.UserErrorMessage())

				End If

				' Recorded whether or not the save succeeded, so the caller can detect a
				' concurrency conflict.
				_cfg.HasRowVersionValidation = save_Result.HasRowVersionValidation

				Return save_Result.Success

			End With

		End Function

#End Region


#Region " Grid Bindings "


		''' <summary>
		''' Does nothing unless the grid is dirty. Otherwise it resets the counts and saves each
		''' changed row that is not marked deleted, one call per row. A failed row gets its error
		''' text and flag and is copied into ErrorData for Refresh_Grid to restore. The result comes
		''' from the grid's own IsSuccess.
		''' </summary>
		Public Function Grid_Save() As Boolean

			With _cfg.Fields

				If .Grid.IsDirty Then

					.Grid.ResetCounts()

					For Each dr As DataRow In (From changedRow In .Grid.Data Where (changedRow.Field(Of Boolean?)(Grid_Columns.COLUMN_HASCHANGED.ColumnName)) AndAlso Not (changedRow.Field(Of Boolean?)(Grid_Columns.COLUMN_ISDELETED.ColumnName)) Select changedRow)


						' Save all fields including concurrency fields and Deleted flag, these are mapped automatically by the underlying Data Access syntax code
						Dim saveResult As ProcResult = RENNONOR.DataLayer.BondedPickListItem.Save(dr.Field(Of Decimal?)(BondedPickListItem_List.Fields.ACTUALITEMQTY), dr.Field(Of Integer?)(BondedPickListItem_List.Fields.BONDEDPICKLISTID), dr.Field(Of Integer?)(BondedPickListItem_List.Fields.BONDEDPICKLISTITEMID), dr.Field(Of Decimal?)(BondedPickListItem_List.Fields.BOTTLINGCOSTEXCVAT), dr.Field(Of String)(BondedPickListItem_List.Fields.FROMROTATIONNO), dr.Field(Of Integer?)(BondedPickListItem_List.Fields.FROMSTOCKLOCATIONID), dr.Field(Of Decimal?)(BondedPickListItem_List.Fields.MISCCOSTEXCVAT), dr.Field(Of Integer?)(BondedPickListItem_List.Fields.PRODUCTID), dr.Field(Of Integer?)(BondedPickListItem_List.Fields.PURCHASEORDERLINEID), dr.Field(Of Integer?)(BondedPickListItem_List.Fields.SALESORDERLINEID), dr.Field(Of Decimal?)(BondedPickListItem_List.Fields.TOITEMQTY), dr.Field(Of Integer?)(BondedPickListItem_List.Fields.TOPRODUCTID), dr.Field(Of String)(BondedPickListItem_List.Fields.TOROTATIONNO), dr.Field(Of Integer?)(BondedPickListItem_List.Fields.TOSTOCKLOCATIONID), dr.Field(Of String)(BondedPickListItem_List.Fields.NOTES))
						If Not saveResult.Success Then

							If saveResult.IsNotValidation Then MainForm.LogScreenProcResultError(saveResult)

							dr.SetField(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, saveResult.UserErrorMessage())
							dr.SetField(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

							' The schema is cloned on the first failure only, so every later
							' failure is added to the same table.
							If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone()
							.Grid.ErrorData.ImportRow(dr)

							.Grid.ErrorCount += 1

						Else
							.Grid.SuccessCount += 1
						End If

					Next

				End If

				Return .Grid.IsSuccess

			End With

		End Function

#End Region


	End Class
End Namespace
