' Runs the details screen for client price group prices. The filter panel chooses which prices
' load into an editable grid, and grid edits are validated and saved through the configuration's
' data binder. Every filter change clears the cached grid data in Grid_DATA, re-evaluates the
' Filter button and hides the content until the filter is applied again; Filter, Clear, Save and
' Cancel all end in a screen refresh. Grid events write each row's validity into its ISVALID
' column, and Grid_RefreshControlPermissions reads those flags to enable Save and Cancel and to
' lock the rest of the application while edits are pending. RefreshState builds a State snapshot
' that disables the export when no grid data is held.
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.Reporting
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.WinForms.Controls.Base

Namespace ClientPriceGroupPrice.Details
	Public Class BusinessLogic
		''' <summary>
		''' The screen configuration, through which every handler reaches the controls (Fields), the
		''' data binder and the refresh and abort-and-close logic.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Snapshot set by RefreshState through the auto-property's backing field _currentState; it
		''' is Nothing until RefreshState first runs.
		''' </summary>
		Friend ReadOnly Property CurrentState As State

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' Builds the Excel report from the filter controls as they currently stand, whether or not
		''' Filter has been clicked since they last changed.
		''' </summary>
		Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				Try
					Dim reporter = New ReportHelper(New Common.Reports.ExceptionGroupPrices.Excel.Report(
													.DBSearchTextFilterTextBox.Value,
													.ClientPriceGroupIDFilterComboBox.SelectedValue,
													.ProductTypeIDFilterComboBox.SelectedValue,
													.ProductID,
													.MinProductStrengthFilterTextBox.Value,
													.MaxProductStrengthFilterTextBox.Value
													))

					' A False return from OpenAsExcel is reported with the helper's own message
					' rather than as an exception.
					If Not reporter.OpenAsExcel() Then MessageBoxHelper.ShowOK(reporter.ErrorMessage)


				Catch ex As Common.Structures.CacheItemException
					' Cache failures carry their own user-facing text, which is shown instead of
					' the raw exception message.
					MainForm.LogCustomMethodException(ex)
					MessageBoxHelper.ShowOK(ex.UserErrorMessage)
					Exit Sub
				Catch ex As Exception
					' Unexpected errors are logged and the user is told the export did not run.
					MainForm.LogCustomMethodException(ex)
					MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
					Exit Sub
				End Try
			End With
		End Sub

		''' <summary>
		''' Keyboard shortcuts for the screen. Because And binds looser than =, a test such as e.Alt
		''' And e.KeyCode = Keys.S reads as Alt held and S pressed. F12 and F11 only move focus to
		''' Save or Cancel. Alt+S and Alt+C also run the click, but only when that button is Active
		''' and the grid tab is showing.
		''' </summary>
		Public Sub KeyDown(e As KeyEventArgs)
			Try
				With _cfg
					If e.KeyCode = Keys.F12 Then
						'Grid Save Button
						If .Fields.Tabs.SelectedTab = TAB_GRID Then _cfg.Fields.GridSaveButton.Select()

					ElseIf e.Alt And e.KeyCode = Keys.S Then
						'Grid Save Button
						If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Active AndAlso
							.Fields.Tabs.SelectedTab = TAB_GRID Then
							_cfg.Fields.GridSaveButton.Select()
							.BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
						End If

					ElseIf e.KeyCode = Keys.F11 Then
						'Grid Cancel Button
						If .Fields.Tabs.SelectedTab = TAB_GRID Then _cfg.Fields.GridCancelButton.Select()

					ElseIf e.Alt And e.KeyCode = Keys.C Then
						'Grid Cancel Button
						If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Active AndAlso
							.Fields.Tabs.SelectedTab = TAB_GRID Then
							_cfg.Fields.GridCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If

					ElseIf e.KeyCode = Keys.F4 Then
						'Expand/Collapse  Button
						If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
							_cfg.Fields.FilterPanelExpandButton.Highlight()
						Else
							_cfg.Fields.FilterPanelCollapseButton.Highlight()
						End If

					ElseIf e.Alt And e.KeyCode = Keys.F Then
						'Filter Button
						If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Active Then
							_cfg.Fields.FilterPanelFilterButton.Select()
							.BusinessLogic.FilterButton_Click(Nothing, Nothing)
						End If

					ElseIf e.Alt And e.KeyCode = Keys.L Then
						'Clear Button
						If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Active Then
							_cfg.Fields.FilterPanelClearButton.Select()
							.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
						End If

					End If
				End With 'config

			Catch ex As Common.Structures.ScreenDataException
				' A ScreenDataException keeps its parameter text and user message for the abort,
				' and any other exception is recorded as unexpected. Either way, the Finally block
				' raises the critical error once the configuration is flagged.
				_cfg.SetAbortAndClose(ControlException.ExceptionTypeId, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ControlException.UnexpectedExceptionLayoutTypeId, Nothing, ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Loads the grid when the grid tab is shown, initialising the grid on first use. On an
		''' initialised screen with no pending edits, a still-valid Grid_DATA cache skips the
		''' reload. A dirty grid or an uninitialised screen always reloads.
		''' </summary>
		Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
			If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

			'Only perform the following if the screen has been initialised
			If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty Then
				If Grid_DATA.IsValid Then Exit Sub
			End If
			_cfg.DataBinder.Refresh_Grid()
			_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Active 'In some circumstances it was Passive
		End Sub

		''' <summary>
		''' Recomputes one row's ISVALID flag and then the screen-wide permissions. A Nothing row
		''' skips the flag but still refreshes permissions.
		''' </summary>
		Public Sub Grid_GridChanged(sender As Object, row As GridRow)
			If row IsNot Nothing Then row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
			Grid_RefreshControlPermissions(UserInteractionType.GridChanged, _cfg.Fields.Grid.Name)
		End Sub

		''' <summary>
		''' Validates the edited row first, then applies column dependencies.
		''' </summary>
		Public Sub Grid_CellValueChanged(sender As Object, column As GridColumn, row As GridRow)
			With _cfg.Fields
				'This is the order of validation checks that need to be performed
				Grid_GridChanged(sender, row)

				Select Case column.ColumnName
					' A new product type invalidates the chosen product, so ProductID is blanked
					' and its own change is replayed before a final revalidation. ProductID has no
					' case of its own here, so the recursion stops after one level.
					Case Fields.Grid_Columns.ProductTypeID.ColumnName
						row.Value(Fields.Grid_Columns.ProductID) = Nothing
						Grid_CellValueChanged(sender, Fields.Grid_Columns.ProductID, row)
						Grid_GridChanged(sender, row)
				End Select
			End With 'config
		End Sub

		''' <summary>
		''' Runs as a cell editor opens, before the user types into it.
		''' </summary>
		Public Sub Grid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)
			With _cfg.Fields
				'Default columns based upon the current search criteria
				If row.Value(Fields.Grid_Columns.ClientPriceGroupPriceID) Is Nothing Then
					If row.Value(Fields.Grid_Columns.MaxProductStrength) Is Nothing Then row.Value(Fields.Grid_Columns.MaxProductStrength) = .MaxProductStrengthFilterTextBox.Value
				End If

				If row.Value(Fields.Grid_Columns.ClientPriceGroupPriceID) Is Nothing Then
					If row.Value(Fields.Grid_Columns.MinProductStrength) Is Nothing Then row.Value(Fields.Grid_Columns.MinProductStrength) = .MinProductStrengthFilterTextBox.Value
				End If

				Select Case column.ColumnName
					' The product combo lists only products of the row's product type, and it is
					' emptied when no type is chosen. A failed lookup throws ScreenDataException,
					' which is not caught here and so reaches the caller.
					Case Fields.Grid_Columns.ProductID.ColumnName
						If row.Value(Fields.Grid_Columns.ProductTypeID) IsNot Nothing Then
							Dim cacheItem As Common.DAL.Framework.CacheItem = Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.Get(True, False, row.Value(Fields.Grid_Columns.ProductTypeID))
							If Not cacheItem.Success Then Throw New Common.Structures.ScreenDataException(cacheItem, False, False)
							.Grid.RebindCombo(cacheItem.Data)
						Else
							.Grid.RebindCombo(Nothing)
						End If
				End Select
			End With 'config
		End Sub

		Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
			With _cfg.Fields
				Select Case buttonName
					Case GRID_DELETEBUTTON
						' There are three cases. A row that is neither newly added nor has an ID
						' is refused. A row with no ID (Nothing or DBNull) is removed from the
						' grid outright. A row with an ID is only flagged through
						' COLUMN_ISDELETED, and a second click clears the flag again.
						If Not .Grid.CurrentRow(False).IsAdded AndAlso	'Cannot delete rows that have not been inserted
								.Grid.CurrentRow(False).Value(Fields.Grid_Columns.ClientPriceGroupPriceID) Is Nothing Then
							MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
						Else
							If .Grid.CurrentRow(False).Value(Fields.Grid_Columns.ClientPriceGroupPriceID) Is Nothing OrElse .Grid.CurrentRow(False).Value(Fields.Grid_Columns.ClientPriceGroupPriceID) Is DBNull.Value Then
								'This is the first time we have attempted to delete a newly inserted row, unchecked and then checked it again
								.Grid.DeleteCurrentRow()
							Else
								.Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED)
							End If
						End If
						.Grid.RepaintCurrentRow() 'Ensure the correct cell value is seen
						' Marking the grid dirty before revalidating lets
						' Grid_RefreshControlPermissions enable Save and enter the modal state.
						.Grid.IsDirty = True
						Grid_GridChanged(.Grid, .Grid.CurrentRow(False))
				End Select
			End With 'config
		End Sub

		Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)
			With _cfg.Fields
				' The error icon shows the save error stored on the row, or a fallback text when
				' that text is empty.
				If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then
					If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
						MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT))
					Else
						MessageBoxHelper.ShowOK("The error message could not be retrieved")
					End If
				End If
			End With 'config
		End Sub

		Public Sub FilterButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				'Ensure we always go back to the database and retrieve the data
				Grid_DATA.CacheItem = Nothing

				'Set a flag so we know whether the filter button has been clicked
				_cfg.IsFilterButtonClicked = True
				' The flag is set before Refresh runs, so anything the refresh reads from it sees
				' the filter as applied.
				_cfg.Refresh()
			End With 'config
		End Sub

		''' <summary>
		''' Returns the filter panel to empty and reloads. Both ProductID and the selector's
		''' displayed text are cleared because they are held separately, and the export reads the
		''' ID.
		''' </summary>
		Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				'Reset all properties to their default state
				Grid_DATA.CacheItem = Nothing

				'Ensure we complete a full reset by cancelling any additional spawn parameters
				_cfg.SpawnParameters = New SpawnParameters

				'Blank out any filters
				.DBSearchTextFilterTextBox.Value = Nothing
				.ClientPriceGroupIDFilterComboBox.SelectedValue = Nothing
				.ProductTypeIDFilterComboBox.SelectedValue = Nothing
				.ProductID = Nothing
				.ProductIDFilterSelector.Value = Nothing
				.MinProductStrengthFilterTextBox.Value = Nothing
				.MaxProductStrengthFilterTextBox.Value = Nothing

				'Set a flag so we know whether the filter button has been clicked
				_cfg.IsFilterButtonClicked = False

				'Valid data
				_cfg.Refresh()
			End With 'config
		End Sub

		''' <summary>
		''' Collapses the filter panel column and moves focus into the content panel, starting from
		''' its first control. That panel must contain at least one control for Controls(0) to
		''' exist.
		''' </summary>
		Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
			App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
			'Select the first control in the content tab
			_cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
		End Sub

		Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
			App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
			_cfg.SelectFirstFilter()
		End Sub

		''' <summary>
		''' Picks a product through the selector dialog, pre-filtered by the product type chosen in
		''' the filter panel. Cancel leaves the current selection unchanged. Otherwise the ID is
		''' stored for filtering and the full name is shown in the selector.
		''' </summary>
		Public Sub ProductIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Product.Selector.Configuration), New Product.Selector.SpawnParameters With {.Main_ProductTypeID = _cfg.Fields.ProductTypeIDFilterComboBox.SelectedValue, .ProductID = Nothing})
				If result.Result = DialogResult.Cancel Then Exit Sub
				.ProductID = CType(result.Fields, Product.Selector.Fields).ProductID
				.ProductIDFilterSelector.Value = CType(result.Fields, Product.Selector.Fields).ProductFullName
			End With
		End Sub

#Region "Filter Events"
		''' <summary>
		''' Each filter-change handler follows the same order. It enables or greys the Filter button
		''' from Filters_IsValid and drops the cached data. On an initialised screen it also marks
		''' the filter as not applied and hides the content, so results never sit beside filters
		''' that no longer match them. RefreshState then greys the export, since the cache is now
		''' empty.
		''' </summary>
		Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Passive
					End If

					Grid_DATA.CacheItem = Nothing
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If
					RefreshState()
				End With 'config
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ControlException.ExceptionTypeId, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ControlException.UnexpectedExceptionLayoutTypeId, Nothing, ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub ClientPriceGroupIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Passive
					End If

					Grid_DATA.CacheItem = Nothing
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If
					RefreshState()
				End With 'config
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ControlException.ExceptionTypeId, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ControlException.UnexpectedExceptionLayoutTypeId, Nothing, ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Product selection depends on product type, so a type change clears both the product ID
		''' and its displayed name before the usual filter-change steps.
		''' </summary>
		Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Passive
					End If

					.ProductID = Nothing
					.ProductIDFilterSelector.Value = Nothing
					.ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Active 'In some circumstances it was Passive

					Grid_DATA.CacheItem = Nothing
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If
					RefreshState()
				End With 'config
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ControlException.ExceptionTypeId, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ControlException.UnexpectedExceptionLayoutTypeId, Nothing, ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub ProductIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Passive
					End If

					Grid_DATA.CacheItem = Nothing
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If
					RefreshState()
				End With 'config
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ControlException.ExceptionTypeId, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ControlException.UnexpectedExceptionLayoutTypeId, Nothing, ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub MinProductStrengthFilterTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Passive
					End If

					Grid_DATA.CacheItem = Nothing
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If
					RefreshState()
				End With 'config
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ControlException.ExceptionTypeId, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ControlException.UnexpectedExceptionLayoutTypeId, Nothing, ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub MaxProductStrengthFilterTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Passive
					End If

					Grid_DATA.CacheItem = Nothing
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If
					RefreshState()
				End With 'config
			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ControlException.ExceptionTypeId, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ControlException.UnexpectedExceptionLayoutTypeId, Nothing, ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' On leaving the box, an out-of-range minimum is reported and blanked rather than clamped.
		''' The p2 format shows the limit as a percentage, so a MinValue of 0.05 appears as roughly
		''' 5.00 %, depending on culture.
		''' </summary>
		Public Sub MinProductStrengthFilterTextBox_Leave(sender As Object, e As EventArgs)
			With _cfg.Fields
				If .MinProductStrengthFilterTextBox.Value IsNot Nothing AndAlso .MinProductStrengthFilterTextBox.Value < .MinProductStrengthFilterTextBox.MinValue Then
					MessageBoxHelper.ShowOK(String.Format("'Min Strength (%)' cannot be less than {0:p2}", .MinProductStrengthFilterTextBox.MinValue))
					.MinProductStrengthFilterTextBox.Value = Nothing
				End If

				If .MinProductStrengthFilterTextBox.Value IsNot Nothing AndAlso .MinProductStrengthFilterTextBox.Value > .MinProductStrengthFilterTextBox.MaxValue Then
					MessageBoxHelper.ShowOK(String.Format("'Min Strength (%)' cannot be greater than {0:p2}", .MinProductStrengthFilterTextBox.MaxValue))
					.MinProductStrengthFilterTextBox.Value = Nothing
				End If
			End With 'config
		End Sub

		''' <summary>
		''' Same bound checks for the maximum. Once the first check blanks the value, the IsNot
		''' Nothing test makes the second check pass over it.
		''' </summary>
		Public Sub MaxProductStrengthFilterTextBox_Leave(sender As Object, e As EventArgs)
			With _cfg.Fields
				If .MaxProductStrengthFilterTextBox.Value IsNot Nothing AndAlso .MaxProductStrengthFilterTextBox.Value < .MaxProductStrengthFilterTextBox.MinValue Then
					MessageBoxHelper.ShowOK(String.Format("'Max Strength (%)' cannot be less than {0:p2}", .MaxProductStrengthFilterTextBox.MinValue))
					.MaxProductStrengthFilterTextBox.Value = Nothing
				End If

				If .MaxProductStrengthFilterTextBox.Value IsNot Nothing AndAlso .MaxProductStrengthFilterTextBox.Value > .MaxProductStrengthFilterTextBox.MaxValue Then
					MessageBoxHelper.ShowOK(String.Format("'Max Strength (%)' cannot be greater than {0:p2}", .MaxProductStrengthFilterTextBox.MaxValue))
					.MaxProductStrengthFilterTextBox.Value = Nothing
				End If

			End With 'config
		End Sub

#End Region

#Region "Validation"

		''' <summary>
		''' Last dirty state applied to the modal controls. It starts False, so nothing is locked
		''' until the screen first becomes dirty.
		''' </summary>
		Private isDirtyState As Boolean
		''' <summary>
		''' Recomputes permissions after any grid change. The screen counts as dirty when either the
		''' data binder or the grid reports changes. The application-wide lock is touched only when
		''' that dirty state flips, so repeated edits do not re-apply it, while Save and Cancel are
		''' reset on every call. Example: the first cell edit turns dirty from False to True, which
		''' sets IsModal, sets other windows, both menus and the filter inputs to None, and greys
		''' the filter, clear, export and product-selector buttons.
		''' </summary>
		Public Sub Grid_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
			With _cfg.Fields
				'Determine whether the user is in a dirty state
				Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
				If _cfg.Fields.Grid.IsDirty Then isDirty = True

				'Determine whether the grid is valid
				Dim isValid As Boolean = True
				If Not Grid_IsValid() Then isValid = False

				'Only change the modal state when the dirty state of the screen has changed
				If isDirty <> isDirtyState Then

					'Set the field to its current state
					isDirtyState = isDirty
					App.MainForm.IsModal = isDirty

					'Apply the modal state to the main screen and those passed into this procedure as parameters
					Dim modalScreenPermissionType As PermissionType
					Dim modalFilterButtonPermissionType As PermissionType
					If isDirty Then
						modalScreenPermissionType = PermissionType.None
						modalFilterButtonPermissionType = PermissionType.Passive
					Else
						modalScreenPermissionType = PermissionType.Active
						modalFilterButtonPermissionType = PermissionType.Active
					End If

					'Windows
					App.MainForm.SetNonActiveWindows(modalScreenPermissionType)

					'Menu Bars
					App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalScreenPermissionType
					App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalScreenPermissionType

					'Filters
					.DBSearchTextFilterTextBox.ControlPermissions.ModalPermissionType = modalScreenPermissionType
					.ClientPriceGroupIDFilterComboBox.ControlPermissions.ModalPermissionType = modalScreenPermissionType
					.ProductTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = modalScreenPermissionType
					.ProductIDFilterSelector.ControlPermissions.ModalPermissionType = modalScreenPermissionType
					.ProductIDFilterSelector_Button.ControlPermissions.ModalPermissionType = modalFilterButtonPermissionType
					.MinProductStrengthFilterTextBox.ControlPermissions.ModalPermissionType = modalScreenPermissionType
					.MaxProductStrengthFilterTextBox.ControlPermissions.ModalPermissionType = modalScreenPermissionType

					'Filter buttons
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = modalFilterButtonPermissionType
					.FilterPanelClearButton.ControlPermissions.ModalPermissionType = modalFilterButtonPermissionType

					'Report buttons
					.ExportReportButton.ControlPermissions.ModalPermissionType = modalFilterButtonPermissionType
				End If

				'Save
				If isDirty AndAlso isValid Then
					' Save needs pending changes that all validate, while Cancel below needs only
					' pending changes.
					_cfg.Fields.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Active
				Else
					_cfg.Fields.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Passive
				End If

				'Cancel
				If isDirty Then
					_cfg.Fields.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Active
				Else
					_cfg.Fields.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Passive
				End If

				'Iterate through every cell and set the state
				_cfg.Fields.Grid.ApplyPermissionType()
			End With 'config
		End Sub

		''' <summary>
		''' Returns False, the Boolean default, when the grid is Passive or holds no data. Rows
		''' whose ISVALID is null are not counted as invalid, because Where drops rows whose
		''' condition evaluates to Nothing.
		''' </summary>
		Public Function Grid_IsValid() As Boolean
			With _cfg.Fields
				If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Passive OrElse .Grid.Data Is Nothing Then Exit Function

				'With an invalid row in a dirty grid, the current row is checked afresh and no other row may be flagged invalid.
				If (From row In .Grid.Data Where Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)).Any AndAlso .Grid.IsDirty Then
					If Not Grid_RowIsValid(.Grid.CurrentRow()) Then Return False
					' The current row's stored flag may be stale, so that row may be the single
					' invalid row if it now revalidates. Example: the current row is stored False
					' but passes Grid_RowIsValid, so a count of 1 passes and a count of 2 fails
					' because another row is invalid. If its stored flag is True, no invalid row
					' is tolerated.
					Return (From row In .Grid.Data Where Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)).Count <= If(CBool(.Grid.CurrentRow().Value(Fields.Grid_Columns.COLUMN_ISVALID)), 0, 1)
				Else
					Return Not (From row In .Grid.Data Where Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)).Any
				End If
			End With 'config
		End Function

		''' <summary>
		''' Deleted rows are valid whatever they contain, so a row flagged for deletion never blocks
		''' Save. Every other row needs a client price group, product type, product and price. The
		''' price may be zero but not negative.
		''' </summary>
		Public Function Grid_RowIsValid(row As GridRow) As Boolean
			With _cfg.Fields
				If row Is Nothing Then Return False
				If row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED) Then Return True
				If row.ValidationValue(Fields.Grid_Columns.ClientPriceGroupID) Is Nothing Then Return False
				If row.ValidationValue(Fields.Grid_Columns.ProductTypeID) Is Nothing Then Return False
				If row.ValidationValue(Fields.Grid_Columns.ProductID) Is Nothing Then Return False
				If row.ValidationValue(Fields.Grid_Columns.ItemPrice) Is Nothing Then Return False
				If row.ValidationValue(Fields.Grid_Columns.ItemPrice) < 0 Then Return False

				Return True
			End With 'config
		End Function

#End Region

#Region "Save"

		''' <summary>
		''' State carries only whether grid data is missing. It is True when nothing is cached or
		''' the cached data is empty.
		''' </summary>
		Protected Function GetState() As State
			With _cfg.Fields
				'There is no grid data when nothing has been retrieved or the retrieved data is empty
				Return New State(Grid_DATA.CacheItem Is Nothing OrElse Common.Helpers.GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
			End With 'config
		End Function

		''' <summary>
		''' Resets the state permissions on the grid tab and export button before applying the new
		''' state, so a Passive left from an earlier empty result does not linger once data exists.
		''' </summary>
		Public Sub RefreshState()
			Try
				With _cfg.Fields
					'Ensure that the form control permissions are reset
					_currentState = GetState()
					.GridTab.ControlPermissions.ResetState()
					.ExportReportButton.ControlPermissions.ResetState()

					If _currentState.HasNoGridData Then .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Passive

					'Ensure the form control permissions are applied
					.ExportReportButton.ControlPermissions.ApplyPermissionType()
					.GridTab.ControlPermissions.ApplyPermissionType()

				End With 'config

			Catch ex As Common.Structures.ScreenDataException
				_cfg.SetAbortAndClose(ControlException.ExceptionTypeId, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ControlException.UnexpectedExceptionLayoutTypeId, Nothing, ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)
			'Check the Data Binder
			Dim isValid As Boolean = True
			Dim isSavedSuccess As Boolean = True
			Dim isPartialSuccess As Boolean = False
			With _cfg.Fields
				' This guard also covers callers that invoke the handler directly rather than
				' through the button.
				If .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Passive Then Exit Sub

				'Check the whole control for errors and display the appropriate error messages against it
				If isValid Then
					'Check the grid for errors and display the appropraite error messages against it
					If isSavedSuccess Then isSavedSuccess = _cfg.DataBinder.Grid_Save()
					If .Grid.IsPartialSuccess Then isPartialSuccess = True
					If .Grid.HasError Then
						' Example: with three rows rejected, an ErrorCount of 3 gives "3 record(s)
						' could not be saved...", and the rows keep their error icons for
						' Grid_RowClick.
						.Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
					Else
						.Grid.SaveErrorMessage = Nothing
					End If
				End If
			End With 'config

			' A full save refreshes the whole screen. A failed save reloads only the grid, then
			' shows the summary message if any row still reports an error.
			If isValid AndAlso isSavedSuccess Then
				'We have successfully passed all validation checks for every record. Refresh the entire screen.
				_cfg.Refresh()
			ElseIf isValid Then
				_cfg.DataBinder.Refresh_Grid()
				If _cfg.Fields.Grid.HasError Then MessageBoxHelper.ShowOK(_cfg.Fields.Grid.SaveErrorMessage)
			End If
		End Sub

		''' <summary>
		''' Cancel is simply a screen refresh, the same step that follows a successful save.
		''' </summary>
		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			_cfg.Refresh()
		End Sub

#End Region

		''' <summary>
		''' On leaving the grid, an unfinished new current row is removed whenever the grid is
		''' invalid, so an abandoned blank row cannot hold Save back.
		''' </summary>
		Friend Sub Grid_Leave(sender As Object, e As EventArgs)
			With _cfg.Fields
				'If the row is invalid then remove the record
				If Not Grid_IsValid() AndAlso .Grid.CurrentRow(False) IsNot Nothing AndAlso .Grid.CurrentRow(False).IsNewRow Then .Grid.DeleteCurrentRow()
			End With 'config
		End Sub

	End Class

End Namespace
