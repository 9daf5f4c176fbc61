' Loads one current-stock record into the stock-move editor, fills the location and destination
' stock-location lists, validates the quantity and runs the stock move. RefreshControls drives
' loading: it resets fields on first use, calls LoadScreenData to cache the record in SCREENDATA,
' then copies cached values into fields and text boxes. The location combo's selection decides
' whether the destination combo is enabled and what it lists. Saving goes through Main_PreSave and
' then Main_Save, which stores the returned id as CurrentStockID and clears IsDirty.
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL.Framework
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.Plugin.Validation
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.Modularisation
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers

Namespace BrokingStock_Move.Editor
	Partial Public Class DataBinder

		''' <summary>
		''' Shared configuration giving access to the screen's fields, spawn parameters and
		''' screen-wide flags such as IsInitialised, IsAbortAndClose and HasRowVersionValidation.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Cleared after each completed refresh and after each successful save.
		''' </summary>
		Public Property IsDirty As Boolean = False

		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration
			IsDirty = False
		End Sub

#Region "Load Screen Data"

		''' <summary>
		''' With no CurrentStockID the cache is set to Nothing, so RefreshControls must skip every
		''' cached read in that case.
		''' </summary>
		Private Sub LoadScreenData()
			With _cfg.Fields
				If .CurrentStockID.HasValue Then
					Dim r = RENNONOR.DataLayer.Movement_CurrentStock_Editor.Get(.CurrentStockID)
					If Not r.Success Then Throw New ScreenDataException(r)
					' A successful query that does not return exactly one row is also treated as a
					' load failure.
					If Not r.IsSingleRow Then Throw New ScreenDataException(r, True)
					SCREENDATA.CacheItem = r
				Else
					SCREENDATA.CacheItem = Nothing
				End If

			End With
		End Sub

#End Region

#Region "Load Control Data When Records Selected"

#End Region

#Region "Begin Control Data"

#End Region

#Region "Refresh Controls"

		''' <summary>
		''' Places the screen into a consistent state, loading all data 
		''' </summary>
		''' <remarks></remarks>
		Public Sub RefreshControls()
			With _cfg.Fields
				' Suppresses events so that clearing and re-initialising the controls does not
				' trigger the handlers wired by Controller; the Finally block turns them back on
				' even when a ScreenDataException escapes.
				WFSV.IsSuppressEvents = True
				Try
				' The reset and the spawn-parameter id apply only before initialisation, so a
				' later refresh keeps the current CurrentStockID, such as the id stored by
				' Main_Save.
				If Not _cfg.IsInitialised Then

					.ClientID = Nothing
					.CurrentStockID = Nothing
					.FromStockLocationID = Nothing
					.ProductID = Nothing
					.StockTypeID = Nothing
					.Notes = Nothing
					.ClientNameTextBox.Value = Nothing
					.LocationNameTextBox.Value = Nothing
					.ProductFullNameTextBox.Value = Nothing
					.StockLocationNameTextBox.Value = Nothing
					.StockQtyTextBox.Value = Nothing

					' controls - might not have a selected value
					.LocationIDComboBox.SelectedValue = Nothing
					.ToStockLocationIDComboBox.SelectedValue = Nothing

					.CurrentStockID = _cfg.SpawnParameters.CurrentStockID
				End If
				LoadScreenData()
				' An abort leaves early, before IsDirty is cleared.
				If _cfg.IsAbortAndClose Then
					WFSV.IsSuppressEvents = False
					Exit Sub
				End If

				' Each cached read is guarded because the cache is Nothing when there is no
				' CurrentStockID.
				If .CurrentStockID.HasValue Then

					.ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Movement_CurrentStock_Editor.Fields.CLIENTID)

				End If

				If .CurrentStockID.HasValue Then

					.ProductID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Movement_CurrentStock_Editor.Fields.PRODUCTID)

				End If

				If .CurrentStockID.HasValue Then

					.StockTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Movement_CurrentStock_Editor.Fields.STOCKTYPEID)
					.FromStockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Movement_CurrentStock_Editor.Fields.STOCKLOCATIONID)

				End If

				If .CurrentStockID.HasValue Then

					.ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Movement_CurrentStock_Editor.Fields.CLIENTNAME)

				End If

				If .CurrentStockID.HasValue Then

					.LocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Movement_CurrentStock_Editor.Fields.LOCATIONNAME)

				End If

				If .CurrentStockID.HasValue Then

					.ProductFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Movement_CurrentStock_Editor.Fields.PRODUCTFULLNAME)

				End If

				If .CurrentStockID.HasValue Then

					.StockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Movement_CurrentStock_Editor.Fields.STOCKLOCATIONNAME)

				End If

				If .CurrentStockID.HasValue Then

					.StockQtyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Movement_CurrentStock_Editor.Fields.STOCKQTY)

				End If

				' The first argument is True only when no current-stock record is loaded.
				SCREENDATA.LocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(Not .CurrentStockID.HasValue, False, True, True, False, True, False)
				If Not SCREENDATA.LocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.LocationIDComboBox_CACHEITEM)

				.LocationIDComboBox.Initialize(SCREENDATA.LocationIDComboBox_CACHEITEM.Data, Location_SimpleList.Fields.LOCATIONID, Location_SimpleList.Fields.LOCATIONNAME)
				' The destination combo depends on the location combo: with a selected location it
				' becomes changeable and lists only that location's stock locations. With no
				' selection it is disabled and its list is not reloaded.
				If .LocationIDComboBox.SelectedValue.HasValue Then
					.ToStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Changable
					SCREENDATA.ToStockLocationIDComboBox_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(, .LocationIDComboBox.SelectedValue)
					If Not SCREENDATA.ToStockLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ToStockLocationIDComboBox_CACHEITEM)

					.ToStockLocationIDComboBox.Initialize(SCREENDATA.ToStockLocationIDComboBox_CACHEITEM.Data, Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)

				Else
					.ToStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
				End If
				Finally
				WFSV.IsSuppressEvents = False
				End Try
				' This line is not reached if loading throws, so IsDirty keeps its earlier value.
				IsDirty = False
			End With
		End Sub

		''' <summary>
		''' Sets the initial property values for the relevant controls. Call once when initialising this screen.
		''' </summary>
		''' <remarks></remarks>
		Public Sub SetControlInitialValues()
		End Sub

#End Region

#Region "Main Save Logic"

		''' <summary>
		''' Occurs immediately before the user-initiated save is attempted. Can contain GUI form validation.
		''' </summary>
		''' <returns>True to proceed with saving, or False to indicate that there are validation errors.</returns>
		''' <remarks></remarks>
		Public Function Main_PreSave() As Boolean
			With _cfg.Fields
				Dim lstErrors = New List(Of String)
				' Only the quantity is checked, and an empty quantity passes; for example, with a
				' MinValue of 1, a value of 0.5 adds one error line.
				If .StockQtyTextBox.Value IsNot Nothing AndAlso .StockQtyTextBox.Value < .StockQtyTextBox.MinValue Then lstErrors.Add($"* Qty is less than the minimum value ({.StockQtyTextBox.MinValue})")
				If lstErrors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, lstErrors))
				' Errors are joined one per line into a single message; the result is True only
				' when the list is empty.
				Return (lstErrors.Count = 0)
			End With
		End Function

		''' <summary>
		''' Perform and report on the user-initiated save operation. 
		''' </summary>
		''' <returns>True if the save was successful (or no operation took place), or False otherwise.</returns>
		''' <remarks></remarks>
		Public Function Main_Save() As Boolean
			With _cfg.Fields
				' The source location, client, product and stock type come from the loaded record;
				' the quantity and the destination come from the user's controls.
				Dim oSaveResult = RENNONOR.DataLayer.Movement_StockMove.Execute(.ClientID, .FromStockLocationID, .Notes, .ProductID, .StockQtyTextBox.Value, .StockTypeID, .ToStockLocationIDComboBox.SelectedValue)
				If oSaveResult.Success Then
					' The returned value becomes CurrentStockID, so the next LoadScreenData
					' fetches that record.
					.CurrentStockID = oSaveResult.ReturnValue
					IsDirty = False
				Else
					' Only non-validation failures are logged, but every failure shows its user
					' message.
					If oSaveResult.IsNotValidation Then Main.MainForm.LogScreenProcResultError(oSaveResult)
					MessageBoxHelper.ShowOK(oSaveResult.UserErrorMessage)
				End If
				' The row-version flag is copied whether or not the save succeeded.
				_cfg.HasRowVersionValidation = oSaveResult.HasRowVersionValidation
				Return oSaveResult.Success
			End With
		End Function

#End Region

	End Class
End Namespace
