' Drives the stock location list screen: keyboard shortcuts, the filter panel, the editable grid's
' events, validation, and save and cancel. Each handler reaches controls through the shared
' Configuration's Fields and hands data loading and saving to its DataBinder and Refresh. Grid
' edits pass through Grid_GridChanged, which stamps each row's validity and then recomputes
' control permissions, making the main form modal while the grid or binder holds unsaved changes.
' Filter changes clear Grid_DATA.CacheItem before any refresh. The shortcut and filter-combo
' handlers route exceptions into SetAbortAndClose and call ScreenCriticalError once the abort flag
' is set.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security

Namespace StockLocation.List
    ' ReSharper disable once UnusedMember.Global
    Public Class BusinessLogic
        ''' <summary>
        ''' Screen configuration passed in at construction; every handler reads controls, the data
        ''' binder and screen flags through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Shortcut keys
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
            ' A ScreenDataException passes its own error type, message, parameter text and user
            ' message to SetAbortAndClose, while any other exception passes the exception itself;
            ' the Finally escalates whenever the abort flag is set after the handler has run.
            Try
                With _cfg
                    'Shortcut keys
                    If e.KeyCode = Keys.F12 Then 'Select Save button on grid save tab
                        If .Fields.Tabs.SelectedTab = "Grid" Then
                            _cfg.Fields.GridSaveButton.Select()
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.S Then 'Click Save Button (requires Alt key)
                        If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Run AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
                            .Fields.GridSaveButton.Select()
                            ' Sender and event args are Nothing; GridSaveButton_Click checks Run
                            ' permission again on its own.
                            .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then 'Select Cancel button on grid save tab
                        If .Fields.Tabs.SelectedTab = "Grid" Then
                            _cfg.Fields.GridCancelButton.Select()
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.C Then 'Click Cancel Button (requires Alt key)
                        If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Run AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
                            .Fields.GridCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F4 Then 'Toggle filters panel
                        ' A zero-width expanded filter column means the panel is collapsed, so F4
                        ' highlights the expand button; any other width highlights the collapse
                        ' button.
                        If CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.F Then 'Click Filter Button (requires Alt key)
                        ' Filter and clear shortcuts need only Run permission, with no tab check.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Run Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.L Then 'Click Clear Filter Button (requires Alt key)
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Run Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                    End If

                End With
            Catch sdEx As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, , sdEx.ParameterText, sdEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Refreshes grids on the Grid tab, only when the tab is actually selected for the first time. 
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            ' The grid is initialised lazily, the first time this handler runs.
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            ' Reloads when the screen is not yet initialised, when the grid is dirty, or when
            ' Grid_DATA reports invalid data; for example an initialised screen with a clean grid
            ' and valid data skips the reload.
            If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_Grid()
                ' After a reload the grid's dependency permission becomes Run.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Run
            End If
        End Sub

        Public Sub Grid_GridChanged(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)
            If row IsNot Nothing Then
                ' The result is stored in the row's ISVALID column, which Grid_IsValid later scans
                ' across all rows; a null row skips this, but permissions are still recomputed.
                row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
            End If
            Grid_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Grid, _cfg.Fields.Grid.Name)
        End Sub


        Public Sub Grid_CellEditorInitialised(sender As Object, column As CloudStreet.WinForms.Controls.Grids.GridColumn, row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                Select Case column.ColumnName
                    ' Only rows with no StockLocationID get the location combo rebound to a fresh
                    ' location list; rows that already have an ID keep the combo's existing data.
                    Case Fields.Grid_Columns.LocationID.ColumnName
                        If row.Value(Fields.Grid_Columns.StockLocationID) Is Nothing Then
                            Dim CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

                            CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.Get(True, False, False, True, False, True, False, False)

                            ' There is no catch here, so this exception goes back to whoever
                            ' raised the editor event.
                            If Not CacheItem.Success Then
                                Throw New QUAVIRA.Common.Structures.ScreenDataException(CacheItem)
                            End If

                            .Grid.RebindCombo(CacheItem.Data)
                        End If
                End Select
            End With
        End Sub

        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_DELETEBUTTON"
                        ' A row that was not added in this session yet has no StockLocationID is
                        ' refused with a message instead of being deleted.
                        If Not .Grid.CurrentRow.IsAdded AndAlso .Grid.CurrentRow.Value(Fields.Grid_Columns.StockLocationID) Is Nothing Then
                            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                            Exit Sub
                        End If
                        ' Rows without an ID are removed from the grid outright; rows with an ID
                        ' stay and have their ISDELETED flag toggled, so a second click clears the
                        ' flag again.
                        If .Grid.CurrentRow.Value(Fields.Grid_Columns.StockLocationID) Is Nothing OrElse .Grid.CurrentRow.Value(Fields.Grid_Columns.StockLocationID) Is DBNull.Value Then
                            .Grid.DeleteCurrentRow()
                        Else
                            .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                        End If

                        .Grid.RepaintCurrentRow()
                        ' Marks the grid dirty and reruns the change handler so row validity, the
                        ' modal state and the save and cancel buttons update at once.
                        .Grid.IsDirty = True
                        Grid_GridChanged(.Grid, .Grid.CurrentRow)

                End Select
            End With
        End Sub

        Friend Sub Grid_RowClick(sender As Object, column As CloudStreet.WinForms.Controls.Grids.GridColumn, row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                ' A message appears only for clicks on the error button column of a row whose
                ' error flag is set; blank error text falls back to a generic message.
                If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
                    If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)))
                    Else
                        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved")
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Sets CacheItem object as null in Grid_DATA, then calls tree and grid refresh.
        ''' This zeroes the Filter variables and repopulates the grids using the Set Filters
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Cached grid data is dropped and the clicked flag is set before Refresh reloads
                ' the screen.
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Sets CacheItem object as null in Grid_DATA, then clears filters and calls tree and grid refresh.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                ' Clearing replaces the spawn parameters with a new instance and empties the
                ' location filter with a null Integer before refreshing.
                _cfg.SpawnParameters = New SpawnParameters
                .LocationIDFilterComboBox.SelectedValue = New System.Nullable(Of Integer)()
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Collapse filters panel
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            CloudStreet.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' After collapsing, focus moves through SelectNextControl, starting from the first
            ' control in the content panel; the cast throws if that panel is not a
            ' TableLayoutPanel.
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
        End Sub

        ''' <summary>
        ''' Expand filters panel
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            CloudStreet.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            ' After expanding, focus goes to the first filter control.
            _cfg.SelectFirstFilter()
        End Sub

        Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' The filter button is runnable only while the data binder reports the filters
                    ' as valid; otherwise it is set to Ignored.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Run
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Ignored
                    End If

                    ' Any filter change drops the cached grid data.
                    Grid_DATA.CacheItem = Nothing

                    ' Once the screen is initialised, a filter change also resets the clicked flag
                    ' and hides the content panel, so rows loaded under the previous filter are
                    ' not left on screen.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch sdEx As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(sdEx.ErrorType, sdEx.Message, , sdEx.ParameterText, sdEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub Grid_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
            With _cfg.Fields
                ' The screen counts as dirty if either the data binder or the grid reports unsaved
                ' changes.
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                If _cfg.Fields.Grid.IsDirty Then isDirty = True

                ' Static keeps the last applied modal state between calls on this instance; it
                ' starts False, so only changes of dirty state touch the menus, other windows and
                ' filters. For example, the first edit takes it from False to True and makes the
                ' form modal, later edits skip the block, and a clean refresh takes it back to
                ' False.
                Static isModal As Boolean

                Dim isValid As Boolean = True
                'Saved parameter needed - in this form one tab
                If Not Grid_IsValid() Then
                    isValid = False
                End If

                'Needs recalculating
                'SetModal
                If isDirty <> isModal Then
                    isModal = isDirty
                    CloudStreet.WinForms.Base.App.MainForm.IsModal = isDirty

                    Dim AllButNotActivePermission As PermissionType
                    Dim AllButTopAndFiltersPermission As PermissionType

                    If isDirty Then
                        '-----------------------------------------------------------
                        'Form becoming modal
                        '-----------------------------------------------------------
                        AllButNotActivePermission = PermissionType.Disabled
                        ' While modal, other windows, both menus and the location filter are
                        ' disabled, and the filter and clear buttons are set to Ignored; leaving
                        ' the modal state sets all of them back to Run.
                        AllButTopAndFiltersPermission = PermissionType.Ignored
                    Else
                        AllButNotActivePermission = PermissionType.Run
                        AllButTopAndFiltersPermission = PermissionType.Run
                    End If

                    CloudStreet.WinForms.Base.App.MainForm.SetNonActiveWindows(AllButNotActivePermission)
                    CloudStreet.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = AllButNotActivePermission
                    CloudStreet.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = AllButNotActivePermission

                    .LocationIDFilterComboBox.ControlPermissions.ModalPermissionType = AllButNotActivePermission
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = AllButTopAndFiltersPermission
                    .FilterPanelClearButton.ControlPermissions.ModalPermissionType = AllButTopAndFiltersPermission

                End If

                ' Save runs only when there are changes and every row is valid; unlike the modal
                ' block, save and cancel are recomputed on every call.
                If isDirty AndAlso isValid Then
                    .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Run
                Else
                    .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Ignored
                End If

                If isDirty Then
                    .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Run
                Else
                    .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Ignored
                End If

                ' The grid reapplies its own permissions last, after the other controls have been
                ' updated.
                .Grid.ApplyPermissionType()

            End With
        End Sub


        Public Function Grid_IsValid() As Boolean
            With _cfg.Fields
                ' A grid with Ignored permission or no data counts as valid.
                If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Ignored OrElse .Grid.Data Is Nothing Then Return True

                Dim gridRows As System.Data.EnumerableRowCollection(Of DataRow) = .Grid.Data.AsEnumerable()
                ' ReSharper disable once ReplaceWithSingleCallToAny
                Dim hasErrors = gridRows.Any(Function(row) Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))
                ' When all rows pass and the grid is dirty, the outcome depends on the current row
                ' as well, checked by Grid_RowIsValid.
                If Not hasErrors AndAlso .Grid.IsDirty Then Return Grid_RowIsValid(.Grid.CurrentRow(True))
                Return Not hasErrors
            End With
        End Function

        Public Function Grid_RowIsValid(row As CloudStreet.WinForms.Controls.Grids.GridRow) As Boolean
            With _cfg.Fields
                ' A null row is invalid, while a row flagged for deletion is valid whatever its
                ' contents.
                If row Is Nothing Then Return False
                If CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) Then Return True

                ' Rows not flagged for deletion need both a stock location name and a location;
                ' either one missing makes the row invalid.
                If row.ValidationValue(Fields.Grid_Columns.StockLocationName) Is Nothing Then Return False
                If row.ValidationValue(Fields.Grid_Columns.LocationID) Is Nothing Then Return False

                Return True
            End With
        End Function

        Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)
            Dim isValid As Boolean = True
            Dim success As Boolean = True
            Dim partialSuccess As Boolean = False

            With _cfg.Fields
                ' Permission is checked again here because the Alt+S shortcut calls this handler
                ' directly.
                If .GridSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Run Then Exit Sub

                If isValid Then
                    If success Then
                        ' Success comes from the data binder's grid save.
                        success = _cfg.DataBinder.Grid_Save
                    End If

                    If .Grid.IsPartialSuccess Then partialSuccess = True
                    If .Grid.HasError Then
                        ' The message reports the grid's error count; for example an ErrorCount of
                        ' 3 yields "3 record(s) could not be saved" followed by the instructions.
                        .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                    Else
                        .Grid.SaveErrorMessage = Nothing
                    End If
                End If

                ' A full success refreshes the whole screen; otherwise only the grid is reloaded,
                ' and the save error message is shown if the grid still reports errors.
                If isValid And success Then
                    _cfg.Refresh()
                Else
                    If isValid Then
                        _cfg.DataBinder.Refresh_Grid()
                        If .Grid.HasError Then
                            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
                        End If
                    End If
                End If

            End With
        End Sub


        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Cancel simply refreshes the whole screen; no separate rollback happens here.
                _cfg.Refresh()
            End With
        End Sub

        Friend Sub Grid_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Leaving an invalid grid deletes the current row only when it is a new row; other
                ' invalid rows remain for the user to correct.
                If Not Grid_IsValid() Then
                    If .Grid.CurrentRow IsNot Nothing AndAlso .Grid.CurrentRow.IsNewRow Then .Grid.DeleteCurrentRow()
                End If
            End With
        End Sub
    End Class
End Namespace
