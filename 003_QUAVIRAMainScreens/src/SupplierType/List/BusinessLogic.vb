' Drives the supplier type list screen's editable grid: keyboard shortcuts, the delete toggle, row
' and grid validation, Save and Cancel, and the permissions that lock the rest of the main form
' while edits are pending. Validity is stored per row: Grid_GridChanged writes Grid_RowIsValid
' into COLUMN_ISVALID, and Grid_IsValid then scans that column, so a row counts only after it has
' passed through Grid_GridChanged. Grid_GridChanged ends in Grid_RefreshControlPermissions, which
' combines the dirty flags and grid validity to set Save, Cancel, the menus and the other windows.
' A successful save and Cancel both end in the configuration's Refresh.
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.Grids

Namespace SupplierType.List
	''' <summary>
	''' Handles events for the supplier type grid: keys, validation, deletion flags, saving and
	''' control permissions.
	''' </summary>
	Public Class BusinessLogic

#Region " Constructor "
		''' <summary>
		''' Shared with the other parts of the screen; every handler here reaches the fields, data
		''' binder and abort state through it.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub
#End Region

#Region " Form Methods "

#Region " F12 Key Press Down "
		''' <summary>
		''' F12 and F11 only move focus to Save or Cancel; Alt+S and Alt+C also run them, and only
		''' while the Grid tab is selected and the button is Enabled.
		''' </summary>
		Public Sub KeyDown(e As KeyEventArgs)
			Try
				With _cfg
					If e.KeyCode = Keys.F12 Then
						If .Fields.Tabs.SelectedTab = "Grid" Then
							_cfg.Fields.GridSaveButton.Select()
						End If
						' Returning here means F12 never falls through to the Alt checks below.
						Return
					End If
					If e.Alt AndAlso e.KeyCode = Keys.S AndAlso .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
						_cfg.Fields.GridSaveButton.Select()
						' Passing Nothing is safe for the handler because GridSaveButton_Click
						' ignores both arguments and checks the Save permission again itself.
						.BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
					End If
					If e.KeyCode = Keys.F11 Then
						If .Fields.Tabs.SelectedTab = "Grid" Then
							_cfg.Fields.GridCancelButton.Select()
						End If
						Return
					End If
					If e.Alt AndAlso e.KeyCode = Keys.C AndAlso .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
						_cfg.Fields.GridCancelButton.Select()
						.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
				End With
			Catch ex As ScreenDataException
				' Both catches only record the abort; the Finally block acts on it, and runs on
				' every exit path, including the early Returns above.
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.UnknownError, Nothing, ex)
			Finally
				If _cfg.IsAbortAndClose Then
					' Fires whenever the abort flag is set by the time this handler exits, even if
					' it was set before this key press.
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
#End Region


#End Region

#Region " Controls Methods "

#Region " Grid Tab "
		''' <summary>
		''' The grid is initialised lazily, on the first visit to its tab.
		''' </summary>
		Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
			If Not _cfg.Fields.Grid.IsInitialised Then
				_cfg.Fields.Grid.Initialise()
			End If
			' Reloads unless all three hold: the configuration is initialised, the grid has no
			' unsaved edits, and Grid_DATA.IsValid reports a live cache. For example, a clean grid
			' on an initialised screen with a live cache is kept as it is.
			If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid Then
				_cfg.DataBinder.Refresh_Grid()
				_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
			End If
		End Sub
#End Region

#Region " Grid "

#Region " GridChanged Event "
		Public Sub Grid_GridChanged(sender As Object, row As GridRow)

			If row IsNot Nothing Then
				' This stored value is what Grid_IsValid later scans; a Nothing row skips the
				' store but still refreshes permissions.
				row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
			End If
			Grid_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.GridRowValidChanged, _cfg.Fields.Grid.Name)

		End Sub
#End Region

#Region " Button Click "
		Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
			With _cfg.Fields
				Select Case buttonName
					Case "GRID_DELETEBUTTON"
						' An added row with no SupplierTypeID is refused outright. A row that is
						' not added but has a Nothing or DBNull ID is removed from the grid; a row
						' with an ID is only flagged, so pressing again on the same row clears the
						' flag.
						If .Grid.CurrentRow(False).IsAdded AndAlso .Grid.CurrentRow(False).Value(Fields.Grid_Columns.SupplierTypeID) Is Nothing Then
							MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
							Return
						End If
						If .Grid.CurrentRow(False).Value(Fields.Grid_Columns.SupplierTypeID) Is Nothing OrElse .Grid.CurrentRow(False).Value(Fields.Grid_Columns.SupplierTypeID) Is DBNull.Value Then
							.Grid.DeleteCurrentRow()
						Else
							.Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED)
						End If
						.Grid.RepaintCurrentRow()
						' Either way the grid is marked dirty and revalidated, which makes the
						' screen modal until Save or Cancel.
						.Grid.IsDirty = True
						Grid_GridChanged(.Grid, .Grid.CurrentRow(False))

				End Select

			End With
		End Sub

		Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)
			With _cfg.Fields
				' Only the error button column reacts, and only on rows whose error flag is set.
				If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
					If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
						MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)))
					Else
						MessageBoxHelper.ShowOK("The error message could not be retrieved")
					End If
				End If
			End With
		End Sub


#End Region

#Region " Refresh Grid Control Permissions "
		'Grid control permission setup can be overridden here. Base functionality sets all incomplete controls to mandatory and 
		'complete controls to enabled. Validating controls are set to enabled unless form is dirty, in this case data actions are disabled
		Public Sub Grid_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)

			With _cfg.Fields
				'initialise
				Dim isModal As Boolean = _cfg.DataBinder.IsDirty
				' Modal means unsaved edits exist in the data binder or the grid.
				If _cfg.Fields.Grid.IsDirty Then
					isModal = True
				End If
				Dim isGridValid As Boolean = True
				If Not Grid_IsValid() Then
					isGridValid = False
				End If

				'work out modal status
				Static _wasModal As Boolean
				Dim currentModalPermissionType, currentNonModalPermissionType As PermissionType
				' Static keeps _wasModal on this instance between calls, starting False, so the
				' main form, menus and other windows are touched only when the modal state flips;
				' a first call that is not modal changes none of them.
				If _wasModal <> isModal Then
					'if modal status changes then update controls
					_wasModal = isModal
					'update main form IsModal
					App.MainForm.IsModal = isModal

					'Set permission types
					If isModal Then
						' While modal, other windows and menus are hidden.
						currentModalPermissionType = PermissionType.Hidden
						currentNonModalPermissionType = PermissionType.Mandatory
					Else
						currentModalPermissionType = PermissionType.Enabled
						currentNonModalPermissionType = PermissionType.Enabled
					End If

					'Buttons
					App.MainForm.SetNonActiveWindows(currentModalPermissionType)

					'Menu
					App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = currentModalPermissionType
					App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = currentModalPermissionType

				End If

				'individual control state change
				If isModal Then
					' Save needs both unsaved edits and a valid grid, while Cancel below needs
					' only unsaved edits.
					If isGridValid Then
						.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
					End If
				Else
					' When nothing is modal, Save and Cancel are both Disabled.
					.GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If


				If isModal Then
					.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				' Run last so the grid applies the permission types set above.
				.Grid.ApplyPermissionType()

			End With

		End Sub
#End Region

#Region " Is Valid Methods "
		Public Function Grid_IsValid() As Boolean
			With _cfg.Fields
				' A Mandatory grid or a grid with no data is treated as valid without scanning
				' rows.
				If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Mandatory OrElse .Grid.Data Is Nothing Then
					Return True
				End If
				Dim gridInvalid As Boolean = (From row In CType(.Grid.Data, DataTable) Where Not row.Field(Of Boolean)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)).Any()
				' The current row is checked directly because its stored flag may predate the
				' latest edit. For example, three rows stored valid while the current row's name
				' is now empty gives False.
				If gridInvalid = False AndAlso .Grid.IsDirty Then
					Return Grid_RowIsValid(.Grid.CurrentRow)
				Else
					Return Not gridInvalid
				End If
			End With
		End Function

		Public Function Grid_RowIsValid(row As GridRow) As Boolean
			With _cfg.Fields
				If row Is Nothing Then
					Return False
				End If
				'deleted rows are always valid regardless of their contents
				If CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) Then
					Return True
				End If

				' Apart from the deletion flag, a row's only requirement is a supplier type name.
				If row.ValidationValue(Fields.Grid_Columns.SupplierTypeName) Is Nothing Then
					Return False
				End If

				Return True
			End With
		End Function

#End Region

#Region " Grid Save Button "
		Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)
			' Both flags start True and nothing clears them before the save, so Grid_Save always
			' runs once Save is Enabled.
			Dim modalValid As Boolean = True
			Dim validateSuccess As Boolean = True
			Dim partialSuccess As Boolean = False
			With _cfg.Fields
				If .GridSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then
					Return
				End If

				'User approval to save has already been confirmed
				If modalValid Then
					If validateSuccess Then
						validateSuccess = _cfg.DataBinder.Grid_Save() 'save no questions asked
					End If
					If .Grid.IsPartialSuccess Then
						partialSuccess = True
					End If
					If .Grid.HasError Then
						' With ErrorCount 2 the message reads "2 record(s) could not be saved...".
						.Grid.SaveErrorMessage = $"{.Grid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
					Else
						.Grid.SaveErrorMessage = Nothing
					End If
				End If

				' On success the whole configuration refreshes; on failure only the grid is
				' reloaded and the stored error message is shown.
				If modalValid AndAlso validateSuccess Then
					_cfg.Refresh()
				Else
					If modalValid Then
						_cfg.DataBinder.Refresh_Grid()
						If .Grid.HasError Then
							MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
						End If
					End If
				End If

			End With
		End Sub
#End Region
		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				' Discards pending edits by refreshing the whole configuration rather than only
				' the grid.
				_cfg.Refresh()
			End With
		End Sub

#End Region

#End Region

#Region " Other Controls Methods "
		Friend Sub Grid_Leave(sender As Object, e As EventArgs)
			With _cfg.Fields
				' Leaving an invalid grid while on its new row drops that row, so an abandoned
				' blank row does not keep the grid invalid.
				If Not Grid_IsValid() AndAlso .Grid.CurrentRow(False) IsNot Nothing AndAlso .Grid.CurrentRow(False).IsNewRow Then
					.Grid.DeleteCurrentRow()
				End If
			End With
		End Sub
#End Region

	End Class

End Namespace
