' Drives an editable list screen of product subcategories. It handles keyboard shortcuts, the
' filter panel, row validation and deletion, and saving or cancelling grid edits, with all state
' kept in the shared Configuration object. Grid edits flow through Grid_GridChanged, which stores
' each row's validity and then calls Grid_RefreshControlPermissions to recompute which buttons,
' menus and windows are usable. Filter actions clear Grid_DATA.CacheItem before calling Refresh so
' the data is selected again. KeyDown and the filter combo handler record any exception as
' abort-and-close on the configuration, and their Finally blocks then raise the screen's critical
' error.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Screens.BaseForm.List
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Structures
Imports System.ComponentModel
Imports CloudStreet.WinForms.Helpers
Imports System.Windows.Forms
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.Grids
Imports System.Linq

Namespace ProductSubCategory.List
	Public Class BusinessLogic
		''' <summary>
		''' Shared screen configuration through which every handler reaches the fields, the data
		''' binder and the screen-level flags.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		Public Sub New(ByVal config As Configuration)
			Me._cfg = config
		End Sub

		''' <summary>
		''' Select Case True runs only the first Case whose condition holds, so one key press
		''' triggers at most one shortcut. F12 and F11 only move focus to Save or Cancel, while
		''' Alt+S and Alt+C also run the click, and only when that button is Enabled and the Grid
		''' tab is selected.
		''' </summary>
		Public Sub KeyDown(ByVal e As KeyEventArgs)
			Try
				With Me._cfg
					Select Case True
							' GRID
						Case (e.KeyCode = Keys.F12)
							If .Fields.Tabs.SelectedTab = "Grid" Then
								Me._cfg.Fields.GridSaveButton.Select()
							End If

						Case (e.Alt And e.KeyCode = Keys.S)
							If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
								.Fields.GridSaveButton.Select()
								.BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
							End If

						Case (e.KeyCode = Keys.F11)
							If .Fields.Tabs.SelectedTab = "Grid" Then
								Me._cfg.Fields.GridCancelButton.Select()
							End If

						Case (e.Alt And e.KeyCode = Keys.C)
							If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
								.Fields.GridCancelButton.Select()
								.BusinessLogic.CancelButton_Click(Nothing, Nothing)
							End If

						Case (e.KeyCode = Keys.F4)
							' A zero-width expanded filter column means the panel is collapsed, so
							' F4 highlights the expand button; otherwise it highlights the
							' collapse button.
							If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
								Me._cfg.Fields.FilterPanelExpandButton.Highlight()
							Else
								Me._cfg.Fields.FilterPanelCollapseButton.Highlight()
							End If

						Case (e.Alt And e.KeyCode = Keys.F)
							If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
								.Fields.FilterPanelFilterButton.Select()
								.BusinessLogic.FilterButton_Click(Nothing, Nothing)
							End If

						Case (e.Alt And e.KeyCode = Keys.L)
							If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
								.Fields.FilterPanelClearButton.Select()
								.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
							End If

					End Select
				End With
			Catch ex As ScreenDataException
				' ScreenDataException passes its own error type, parameter text and user message;
				' any other exception is recorded under the generic Exception type.
				Me._cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
			Finally
				' Checked in Finally so the critical error is raised once, whichever Catch set the
				' flag.
				If Me._cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me._cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' The grid is initialised lazily on the first call.
		''' </summary>
		Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As System.EventArgs)
			If Not Me._cfg.Fields.Grid.IsInitialised Then
				Me._cfg.Fields.Grid.Initialise()
			End If

			' Reloads when the configuration is not yet initialised, when the grid is dirty, or
			' when Grid_DATA reports invalid; otherwise the rows already bound are kept.
			If Not (Me._cfg.IsInitialised AndAlso Not Me._cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid() Then
				Me._cfg.DataBinder.Refresh_Grid()
				Me._cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
			End If
		End Sub

		Public Sub Grid_GridChanged(ByVal sender As Object, ByVal row As GridRow)
			If row IsNot Nothing Then
				' Stores each row's validity in the COLUMN_ISVALID column so that Grid_IsValid can
				' scan every row without validating each one again.
				row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Me.Grid_RowIsValid(row)
			End If

			Me.Grid_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Interaction, Me._cfg.Fields.Grid.Name)
		End Sub

		Public Sub Grid_CellEditorInitialised(ByVal sender As Object, ByVal column As CloudStreet.WinForms.Controls.Grids.GridColumn, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
		End Sub

		Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
			With Me._cfg.Fields
				Select Case buttonName
					Case "GRID_DELETEBUTTON"
						' A row that was not added in this session yet has no ProductSubCategoryID
						' is refused with a message.
						If Not .Grid.CurrentRow.IsAdded AndAlso .Grid.CurrentRow.Value(Fields.Grid_Columns.ProductSubCategoryID) Is Nothing Then
							MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
							Exit Sub
						End If

						' Rows without an ID (Nothing or DBNull) are removed outright. Rows with
						' an ID have COLUMN_ISDELETED toggled instead, so a second click undoes
						' the first.
						If .Grid.CurrentRow.Value(Fields.Grid_Columns.ProductSubCategoryID) Is Nothing OrElse .Grid.CurrentRow.Value(Fields.Grid_Columns.ProductSubCategoryID) Is DBNull.Value Then
							.Grid.DeleteCurrentRow()
						Else
							.Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)
						End If

						.Grid.RepaintCurrentRow()
						' Marking the grid dirty before Grid_GridChanged lets the permission
						' refresh enable Save and Cancel.
						.Grid.IsDirty = True
						Me.Grid_GridChanged(.Grid, .Grid.CurrentRow)
				End Select
			End With
		End Sub

		Friend Sub Grid_RowClick(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)
			With Me._cfg.Fields
				' Shows the row's error only when the error-button column is clicked on a row
				' whose error flag is set, with a fallback text when the error text is empty.
				If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
					If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
						MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)))
					Else
						MessageBoxHelper.ShowOK("The error message could not be retrieved")
					End If
				End If
			End With
		End Sub

		Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			With Me._cfg.Fields
				' Clear cache so data reloads with new params on Selecting
				Grid_DATA.CacheItem = Nothing
				' Records that the filter was applied explicitly before Refresh reloads the
				' screen.
				Me._cfg.IsFilterButtonClicked = True
				Me._cfg.Refresh()
			End With
		End Sub

		Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			With Me._cfg.Fields
				' Clear cache so data reloads without Params on Selecting
				Grid_DATA.CacheItem = Nothing
				' Resets the spawn parameters so the reload is not narrowed by values the screen
				' was opened with.
				Me._cfg.SpawnParameters = New SpawnParameters

				.ProductCategoryIDFilterComboBox.SelectedValue = Nothing

				Me._cfg.IsFilterButtonClicked = False
				Me._cfg.Refresh()
			End With
		End Sub

		Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			App.MainForm.CollapseFilterPanel(Me._cfg.IsContentShowing)
			' By this stage the content panel contains the controls!
			Me._cfg.SelectNextControl(CType(Me._cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
		End Sub

		Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			' Opens the filter panel and then moves focus to its first filter.
			App.MainForm.ExpandFilterPanel(Me._cfg.IsContentShowing)
			Me._cfg.SelectFirstFilter()
		End Sub

		Public Sub ProductCategoryIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
			Try
				With Me._cfg.Fields
					' The Filter button is enabled only while the data binder reports the filters
					' as valid.
					If Me._cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DependencyDisabled
					End If

					' Clear cache so SelectData reloads on Refresh
					Grid_DATA.CacheItem = Nothing

					' Once the screen is initialised, a filter change hides the content until
					' Filter is clicked again, so the grid never shows rows for the previous
					' filter. Before initialisation this step is skipped.
					If Me._cfg.IsInitialised Then
						Me._cfg.IsFilterButtonClicked = False
						Me._cfg.SetContentPanelVisibility(False)
					End If
				End With
			Catch dex As ScreenDataException
				Me._cfg.SetAbortAndClose(dex.ErrorType, dex.Message, , dex.ParameterText, dex.UserErrorMessage)
			Catch ex As Exception
				Me._cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)
			Finally
				If Me._cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me._cfg)
				End If
			End Try
		End Sub

		Public Sub Grid_RefreshControlPermissions(ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
			With Me._cfg.Fields
				' The grid counts as dirty if either the data binder or the grid control reports
				' changes.
				Dim isGridDirty As Boolean = Me._cfg.DataBinder.IsDirty
				If Me._cfg.Fields.Grid.IsDirty Then
					isGridDirty = True
				End If
				Dim isGridValid As Boolean = True
				If Not Me.Grid_IsValid() Then
					isGridValid = False
				End If

				' Outer permissions change only on a transition of the dirty state. For example,
				' the first edit makes the main form modal, sets the menus, other windows and
				' combo to ModalDisabled, and sets the filter buttons to DependencyDisabled. Later
				' edits skip this block until a clean state restores Enabled.
				If isGridDirty <> _isGridDirty Then
					_isGridDirty = isGridDirty
					App.MainForm.IsModal = isGridDirty

					Dim nonActiveWindows As PermissionType
					Dim filterPanel As PermissionType
					If isGridDirty Then
						nonActiveWindows = PermissionType.ModalDisabled
						filterPanel = PermissionType.DependencyDisabled
					Else
						nonActiveWindows = PermissionType.Enabled
						filterPanel = PermissionType.Enabled
					End If

					App.MainForm.SetNonActiveWindows(nonActiveWindows)

					App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = nonActiveWindows
					App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = nonActiveWindows
					.ProductCategoryIDFilterComboBox.ControlPermissions.ModalPermissionType = nonActiveWindows
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = filterPanel
					.FilterPanelClearButton.ControlPermissions.ModalPermissionType = filterPanel
				End If

				' Set permissions in the tab for control specific types

				If isGridDirty AndAlso isGridValid Then
					.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.DependencyDisabled
				End If

				If isGridDirty Then
					.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.DependencyDisabled
				End If

				' Applies the permission types set above to the grid control itself.
				.Grid.ApplyPermissionType()
			End With
		End Sub

		''' <summary>
		''' Last dirty state seen by Grid_RefreshControlPermissions. It starts False, so a first
		''' call on a clean grid leaves the outer windows untouched.
		''' </summary>
		Private _isGridDirty As Boolean

		Public Function Grid_IsValid() As Boolean
			With Me._cfg.Fields
				' If the Grid is not visible and therefore not initialised treat it as valid 
				' or if there is no data
				If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.DependencyDisabled OrElse .Grid.Data Is Nothing Then
					Return True
				End If

				' A row whose stored COLUMN_ISVALID is False makes the whole grid invalid.
				Dim gridHasInvalidRows As Boolean = .Grid.Data.AsEnumerable.Any(Function(row) Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))
				Dim isGridValid As Boolean = Not gridHasInvalidRows

				' Only validate the current row if there are no other invalid rows and the grid and current row IS dirty 
				If Not gridHasInvalidRows AndAlso .Grid.IsDirty Then
					' New row is dirty and has no other invalid rows
					Return Me.Grid_RowIsValid(.Grid.CurrentRow(True))
				Else
					' If we've made it to here all existing rows are valid and the new row in the grid does not need to be checked
					Return isGridValid
				End If
			End With
		End Function

		''' <summary>
		''' A missing row is invalid. A row flagged deleted is always valid, so it cannot block a
		''' save. Any other row needs both a ProductCategoryID and a ProductSubCategoryName value.
		''' </summary>
		Public Function Grid_RowIsValid(ByVal row As GridRow) As Boolean
			With Me._cfg.Fields
				If row Is Nothing Then Return False
				If CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) Then Return True

				If row.ValidationValue(Fields.Grid_Columns.ProductCategoryID) Is Nothing Then Return False

				If row.ValidationValue(Fields.Grid_Columns.ProductSubCategoryName) Is Nothing Then Return False

				Return True
			End With
		End Function

		''' <summary>
		''' doRefresh and saveResult start True, so an Enabled Save always runs Grid_Save and then
		''' refreshes. The permission check also guards calls that bypass the button.
		''' </summary>
		Public Sub GridSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			Dim doRefresh As Boolean = True
			Dim saveResult As Boolean = True
			Dim partialSuccess As Boolean = False

			With Me._cfg.Fields
				If Not .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then Exit Sub

				If doRefresh Then ' ... then it's OK to do the save then the refresh
					If saveResult Then
						saveResult = Me._cfg.DataBinder.Grid_Save()
					End If

					If .Grid.IsPartialSuccess Then partialSuccess = True

					If .Grid.HasError Then
						' For example, an ErrorCount of 2 gives "2 record(s) could not be saved…",
						' which the error path shows.
						.Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
					Else
						.Grid.SaveErrorMessage = Nothing
					End If
				End If

				' A successful save reloads the whole configuration. A failed save rebinds only
				' the grid and shows the error message, so the failing rows stay visible with
				' their error icons.
				If doRefresh And saveResult Then
					Me._cfg.Refresh()
				Else
					If doRefresh Then
						Me._cfg.DataBinder.Refresh_Grid()

						If .Grid.HasError Then
							MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
						End If
					End If
				End If
			End With
		End Sub

		''' <summary>
		''' Cancel discards edits by refreshing the configuration; Alt+C reaches this method as
		''' well.
		''' </summary>
		Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			With Me._cfg.Fields
				' If this screen has multiple grids then this should clear them all (part of the config refresh)
				Me._cfg.Refresh()
			End With
		End Sub

		''' <summary>
		''' Removes the current row only when it is the grid's new row and the grid is invalid, so
		''' an empty new row left behind does not keep Save disabled.
		''' </summary>
		Friend Sub Grid_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
			With Me._cfg.Fields
				' Handles the scenario where the New row becomes Invalid (i.e user enters and leaves the grid without entering data)
				If Not Me.Grid_IsValid() AndAlso .Grid.CurrentRow IsNot Nothing AndAlso .Grid.CurrentRow.IsNewRow Then
					.Grid.DeleteCurrentRow()
				End If
			End With
		End Sub
	End Class
End Namespace
