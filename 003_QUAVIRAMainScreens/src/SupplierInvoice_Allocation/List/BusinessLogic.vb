' Handles user actions on a screen that lists supplier invoice allocations in an editable grid,
' filtered by supplier and a date range. Every handler works through the shared Configuration in
' _cfg: its Fields hold the controls, its DataBinder loads and saves, and its Refresh reloads the
' screen. A filter change clears the Grid_DATA cache and, once initialised, hides the content
' until the filter button is pressed again. Grid edits go through Grid_GridChanged into
' Grid_RefreshControlPermissions, which locks the rest of the application while unsaved changes
' exist, and save or cancel end in a Refresh.
Imports QUAVIRA.Main.Screens.Supplier
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Structures

Namespace SupplierInvoice_Allocation.List

	Public Class BusinessLogic

		''' <summary>
		''' Shared by every handler; controls are reached through its Fields and data loading
		''' through its DataBinder.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' Shortcuts are checked in order and the first match returns. F12 and F11 only focus the
		''' save or cancel button on the grid tab, while Alt+S, Alt+C, Alt+F and Alt+L also run the
		''' handler, but only when that button's current permission is Add.
		''' </summary>
		Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

			Try
				With _cfg
					If e.KeyCode = Keys.F12 Then
						If .Fields.Tabs.SelectedTab = GRID Then
							_cfg.Fields.GridSaveButton.Select()
							Return
						End If
					End If

					If e.Alt And e.KeyCode = Keys.S Then
						If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Add Then
							If .Fields.Tabs.SelectedTab = GRID Then
								.Fields.GridSaveButton.Select()
								' Handlers are called through the configuration's BusinessLogic
								' with Nothing arguments; the handlers reached this way do not
								' read sender or e.
								.BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
								Return
							End If
						End If
					End If

					If e.KeyCode = Keys.F11 Then

						If .Fields.Tabs.SelectedTab = GRID Then
							_cfg.Fields.GridCancelButton.Select()
							Return
						End If
					End If

					If e.Alt And e.KeyCode = Keys.C Then
						If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Add Then
							If .Fields.Tabs.SelectedTab = GRID Then
								.Fields.GridCancelButton.Select()
								.BusinessLogic.CancelButton_Click(Nothing, Nothing)
								Return
							End If
						End If
					End If

					If e.KeyCode = Keys.F4 Then
						' A zero-width expanded filter column means the panel is collapsed, so F4
						' highlights the expand button; otherwise it highlights the collapse
						' button.
						If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
							_cfg.Fields.FilterPanelExpandButton.Highlight()
							Return
						Else
							_cfg.Fields.FilterPanelCollapseButton.Highlight()
							Return
						End If
					End If

					If e.Alt And e.KeyCode = Keys.F Then
						If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Add Then
							.Fields.FilterPanelFilterButton.Select()
							.BusinessLogic.FilterButton_Click(Nothing, Nothing)
							Return
						End If
					End If

					If e.Alt And e.KeyCode = Keys.L Then
						If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Add Then
							.Fields.FilterPanelClearButton.Select()
							.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
							Return
						End If
					End If

				End With

			Catch exScreen As ScreenDataException
				' ScreenDataException brings its own error type and user message; any other
				' exception is recorded as a BusinessLogic error.
				_cfg.SetAbortAndClose(exScreen.ErrorType, exScreen.Message, Nothing, exScreen.ParameterText, exScreen.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ExceptionTypes.BusinessLogic, Nothing, ex)
			Finally

				' Finally also runs after the early Returns, so any abort flag set on the
				' configuration leads to the critical-error screen.
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If

			End Try

		End Sub

		''' <summary>
		''' Initialises the grid on first use, then reloads it unless all three hold: the screen is
		''' initialised, the grid has no unsaved edits and the cached Grid_DATA is valid. The empty
		''' Then branch means any one failing triggers Refresh_Grid.
		''' </summary>
		Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

			If Not _cfg.Fields.Grid.IsInitialised Then
				_cfg.Fields.Grid.Initialise()
			End If

			If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then
			Else
				_cfg.DataBinder.Refresh_Grid()
				_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Add 'This permission type will only be used for New rows when the user add by clicking, for existing rows DependencyPermissionTypes get evaluated
			End If

		End Sub

		''' <summary>
		''' Stores the row's validity in the IsValid column that Grid_IsValid scans later. A Nothing
		''' row skips that step, but permissions are still recalculated as a Modify interaction.
		''' </summary>
		Public Sub Grid_GridChanged(sender As Object, row As GridRow)
			If row IsNot Nothing Then
				row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
			End If

			Grid_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Modify, _cfg.Fields.Grid.Name)
		End Sub

		''' <summary>
		''' Only the delete button is handled; other button names do nothing.
		''' </summary>
		Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
			With _cfg.Fields
				Select Case buttonName
					Case Constants.GRID_DELETEBUTTON

						' An existing, not-added row with no InvoiceID is refused. Only Nothing is
						' tested here, not DBNull.
						If Not .Grid.CurrentRow.IsAdded AndAlso .Grid.CurrentRow.Value(Fields.Grid_Columns.InvoiceID) Is Nothing Then
							MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
							Exit Select
						End If

						' Rows without an InvoiceID (Nothing or DBNull) are removed outright. Rows
						' with one only have IsDeleted toggled, so a second click restores them.
						If .Grid.CurrentRow.Value(Fields.Grid_Columns.InvoiceID) Is Nothing OrElse .Grid.CurrentRow.Value(Fields.Grid_Columns.InvoiceID) Is DBNull.Value Then
							.Grid.DeleteCurrentRow()
						Else
							.Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)
						End If

						' Marking the grid dirty before Grid_GridChanged makes the permission
						' refresh see unsaved changes and enable Save and Cancel.
						.Grid.RepaintCurrentRow()
						.Grid.IsDirty = True
						Grid_GridChanged(.Grid, .Grid.CurrentRow)

				End Select
			End With
		End Sub

		Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)
			With _cfg.Fields

				' Only a click on the error-button column of a row whose error flag is set shows
				' anything. An empty stored error text falls back to a generic message.
				If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then

					If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
						MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT), False)
					Else
						MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
					End If

				End If

			End With
		End Sub

		''' <summary>
		''' Validation messages are collected and shown joined by new lines, and the refresh is
		''' skipped. For example, From 10/05 with To 01/05 shows one message and does not refresh.
		''' The order is only compared when both dates are set.
		''' </summary>
		Public Sub FilterButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				Dim msgList As New List(Of String)

				If .DateFromFilterDatePicker.Value.HasValue And .DateToFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value > .DateToFilterDatePicker.Value Then
					msgList.Add("'From Date' cannot be after 'To Date'")
				End If

				If msgList.Count > 0 Then
					MessageBoxHelper.ShowOK(String.Join(vbNewLine, msgList), False)
					Return
				End If

				' Clearing the cache before Refresh forces fresh data for the new filter instead
				' of the cached grid data.
				Grid_DATA.CacheItem = Nothing
				_cfg.IsFilterButtonClicked = True
				_cfg.Refresh()
			End With
		End Sub

		Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				Grid_DATA.CacheItem = Nothing

				' New SpawnParameters drop any values the screen was opened with, so the refresh
				' runs with every filter empty.
				_cfg.SpawnParameters = New SpawnParameters()
				.SupplierID = Nothing
				.SupplierIDFilterSelector.Value = Nothing
				.DateFromFilterDatePicker.Value = Nothing
				.DateToFilterDatePicker.Value = Nothing
				_cfg.IsFilterButtonClicked = False
				_cfg.Refresh()
			End With
		End Sub

		Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
			' After collapsing, focus moves into the content panel starting from its first child
			' control.
			App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
			_cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
		End Sub

		Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
			App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
			_cfg.SelectFirstFilter()
		End Sub

		Public Sub SupplierIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				' The selector dialog opens with no supplier preselected. Cancel leaves the
				' current filter untouched.
				Dim result = App.MainForm.OpenDialog(GetType(Selector.Configuration), New Selector.SpawnParameters With {
				 .SupplierID = Nothing
				 })
				If result.Result = DialogResult.Cancel Then
					Return
				End If

				' The ID goes into Fields.SupplierID, while the selector control only shows the
				' name.
				.SupplierID = DirectCast(result.Fields, Selector.Fields).SupplierID
				.SupplierIDFilterSelector.Value = DirectCast(result.Fields, Selector.Fields).SupplierName

			End With
		End Sub

		''' <summary>
		''' The filter button is enabled only while DataBinder.Filters_IsValid passes. The cache is
		''' then cleared, and once the screen is initialised the content is hidden and the filter
		''' flag reset, so results from the old filter are not left showing. The two date handlers
		''' below follow the same steps.
		''' </summary>
		Public Sub SupplierIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Add
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
					End If


					Grid_DATA.CacheItem = Nothing

					' Before initialisation the content visibility and the filter flag are left as
					' they are.
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

				End With
			Catch exScreen As ScreenDataException
				_cfg.SetAbortAndClose(exScreen.ErrorType, exScreen.Message, Nothing, exScreen.ParameterText, exScreen.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ExceptionTypes.BusinessLogic, Nothing, ex)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Same rules as the supplier text handler, applied when the From date changes.
		''' </summary>
		Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Add
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
					End If

					'caching
					Grid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If
				End With
			Catch exScreen As ScreenDataException
				_cfg.SetAbortAndClose(exScreen.ErrorType, exScreen.Message, Nothing, exScreen.ParameterText, exScreen.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ExceptionTypes.BusinessLogic, Nothing, ex)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Same rules as the supplier text handler, applied when the To date changes.
		''' </summary>
		Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Add
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
					End If

					'caching
					Grid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If
				End With
			Catch exScreen As ScreenDataException
				_cfg.SetAbortAndClose(exScreen.ErrorType, exScreen.Message, Nothing, exScreen.ParameterText, exScreen.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ExceptionTypes.BusinessLogic, Nothing, ex)
			Finally
				If _cfg.IsAbortAndClose Then
					My.Forms.MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' An out-of-range date is reported with the bound in dd/MM/yyyy and then emptied. Once
		''' emptied, HasValue is False, so the max check that follows is skipped.
		''' </summary>
		Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
			With _cfg.Fields
				If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
					MessageBoxHelper.ShowOK($"'From Date' cannot be before {.DateFromFilterDatePicker.MinValue:dd/MM/yyyy}", False)

					.DateFromFilterDatePicker.Value = Nothing
				End If

				If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
					MessageBoxHelper.ShowOK($"'From Date' cannot be after {.DateFromFilterDatePicker.MaxValue:dd/MM/yyyy}", False)

					.DateFromFilterDatePicker.Value = Nothing
				End If

			End With
		End Sub

		''' <summary>
		''' Mirrors the From date check: a warning, then the value is cleared when outside
		''' MinValue..MaxValue.
		''' </summary>
		Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
			With _cfg.Fields
				If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
					MessageBoxHelper.ShowOK($"'To Date' cannot be before {.DateToFilterDatePicker.MinValue:dd/MM/yyyy}", False)

					.DateToFilterDatePicker.Value = Nothing
				End If

				If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
					MessageBoxHelper.ShowOK($"'To Date' cannot be after {.DateToFilterDatePicker.MaxValue:dd/MM/yyyy}", False)

					.DateToFilterDatePicker.Value = Nothing
				End If

			End With
		End Sub

		''' <summary>
		''' The Static local keeps, per instance, the last dirty state seen, starting False. The
		''' block that locks or unlocks menus, other windows and filters runs only when that state
		''' changes. Example: the first edit turns dirty from False to True, so IsModal is set,
		''' menus and the other filters become Read, and the supplier button and the filter and
		''' clear buttons become Deny. A later clean refresh restores Add everywhere.
		''' </summary>
		Public Sub Grid_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
			With _cfg.Fields
				Static dataBinderIsDirty As Boolean

				Dim modalPermission As PermissionType
				Dim notModalPermission As PermissionType

				'Grid validation and permissions
				Dim o_dataBinderIsDirty As Boolean = _cfg.DataBinder.IsDirty
				' Unsaved grid edits count as dirty even when the DataBinder itself is clean.
				If _cfg.Fields.Grid.IsDirty Then o_dataBinderIsDirty = True

				Dim gridRowIsValid As Boolean = True
				If Grid_IsValid() = False Then gridRowIsValid = False
				'<-- End grid

				If Not o_dataBinderIsDirty = dataBinderIsDirty Then
					dataBinderIsDirty = o_dataBinderIsDirty

					App.MainForm.IsModal = o_dataBinderIsDirty

					If o_dataBinderIsDirty Then
						modalPermission = PermissionType.Read
						notModalPermission = PermissionType.Deny

					Else
						modalPermission = PermissionType.Add
						notModalPermission = PermissionType.Add
					End If

					App.MainForm.SetNonActiveWindows(modalPermission)

					App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermission
					App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermission

					.SupplierIDFilterSelector.ControlPermissions.ModalPermissionType = modalPermission
					.SupplierIDFilterSelector_Button.ControlPermissions.ModalPermissionType = notModalPermission
					.DateFromFilterDatePicker.ControlPermissions.ModalPermissionType = modalPermission
					.DateToFilterDatePicker.ControlPermissions.ModalPermissionType = modalPermission

					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = notModalPermission
					.FilterPanelClearButton.ControlPermissions.ModalPermissionType = notModalPermission

				End If

				' Runs on every call, not just on transitions. Save needs unsaved changes and a
				' valid grid; Cancel needs only unsaved changes.
				If o_dataBinderIsDirty AndAlso gridRowIsValid Then
					.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Add
				Else
					.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
				End If

				If o_dataBinderIsDirty Then
					.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Add
				Else
					.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
				End If

				.Grid.ApplyPermissionType()
			End With
		End Sub

		Public Function Grid_IsValid() As Boolean
			With _cfg.Fields
				' A denied grid or a grid with no data counts as valid.
				If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Deny OrElse .Grid.Data Is Nothing Then
					Return True
				End If

				Dim noInvalidRows = Not .Grid.Data.AsEnumerable().Any(Function(row) Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))

				' If any row is stored as invalid, or the grid is clean, the scan decides.
				' Otherwise the current row is checked too, so a dirty grid with no current row
				' returns False.
				If noInvalidRows = False OrElse Not .Grid.IsDirty Then
					Return noInvalidRows
				Else
					Return Grid_RowIsValid(.Grid.CurrentRow)
				End If

			End With
		End Function

		''' <summary>
		''' Nothing is invalid; every other row is reported valid, whether flagged deleted or not.
		''' </summary>
		Public Function Grid_RowIsValid(row As GridRow) As Boolean
			With _cfg.Fields

				If row Is Nothing Then
					Return False
				ElseIf row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED) Then
					Return True
				End If

				Return True

			End With
		End Function

		Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)
			Dim _validateResult As Boolean = True
			Dim _saveResult As Boolean = True
			Dim _partialSuccess As Boolean = False

			With _cfg.Fields

				' Repeats the permission check so direct calls cannot save while the button is not
				' at Add.
				If .GridSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Add Then
					Return
				End If

				If _validateResult Then
					' A successful Grid_Save leads to a full Refresh. A failure reloads only the
					' grid and shows the stored error message, if the grid reports errors.
					If _saveResult Then _saveResult = _cfg.DataBinder.Grid_Save()
					If .Grid.IsPartialSuccess Then _partialSuccess = True

					If .Grid.HasError Then
						' Example: with ErrorCount 3 the text begins "3 record(s) could not be
						' saved", pointing users to the error icons handled in Grid_RowClick.
						.Grid.SaveErrorMessage = $"{.Grid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
					Else
						.Grid.SaveErrorMessage = Nothing
					End If
				End If

				If _validateResult And _saveResult Then
					_cfg.Refresh()
				ElseIf _validateResult Then

					_cfg.DataBinder.Refresh_Grid()
					If .Grid.HasError Then
						MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
					End If
				End If

			End With
		End Sub

		''' <summary>
		''' Cancels by refreshing the configuration; nothing is saved here.
		''' </summary>
		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				_cfg.Refresh()
			End With
		End Sub

		''' <summary>
		''' When the grid is invalid and focus leaves on a new row, that row is removed. A valid
		''' grid or a missing current row leaves everything as it is.
		''' </summary>
		Friend Sub Grid_Leave(sender As Object, e As EventArgs)
			With _cfg.Fields
				If Grid_IsValid() Then
				ElseIf .Grid.CurrentRow Is Nothing Then
					'do nothing
				ElseIf .Grid.CurrentRow.IsNewRow Then
					.Grid.DeleteCurrentRow()
				End If
			End With
		End Sub


	End Class

End Namespace
