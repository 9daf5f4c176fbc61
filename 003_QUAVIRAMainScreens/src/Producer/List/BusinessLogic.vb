Imports CloudStreet
Imports System.Windows.Forms
Imports QUAVIRA.Main.WW.Helpers
Imports QUAVIRA.Main.Screens.Producer.Editor
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers
Imports params = QUAVIRA.Main.Screens.Producer.Editor.SpawnParameters

Namespace Producer.List
Public Class BusinessLogic

#Region " Constructor "

    Private ReadOnly _cfg As Configuration

    Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region "ADDPRODUCERBUTTON_Click"

    Sub ADDPRODUCERBUTTON_Click(sender As Object, e As EventArgs)

        With _cfg.Fields
            Dim result = WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.Producer.Editor.Configuration), New Screens.Producer.Editor.SpawnParameters)
            ' A dirty screen is not refreshed here, because a refresh would discard the unsaved
            ' grid edits. The refresh runs on OK, or when the dialog reports a row-version
            ' validation even after Cancel.
            If Not _cfg.DataBinder.IsDirty Then
                ' refresh if isvalidchange found or pressed OK
                If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                    _cfg.Refresh()
                End If
                If result.Result = DialogResult.Cancel Then
                    ' After a cancelled add, focus returns to the first filter.
                    _cfg.SelectFirstFilter()
                End If
            End If

        End With

    End Sub

#End Region

#Region " KeyDown "

    Sub KeyDown(ByVal e As KeyEventArgs)

        Try
            With _cfg
                ' F12 and F11 only move focus to the Save or Cancel button. The Alt shortcuts
                ' below also run the handler.
                If e.KeyCode = Keys.F12 Then
                    If .Fields.Tabs.SelectedTab = "Grid" Then
                        _cfg.Fields.GridSaveButton.Select()
                    End If
                    ' Each shortcut exits after handling, so one key press triggers at most one
                    ' action.
                    Exit Sub
                End If
                'Save e.Keycode Keys.S
                If e.Alt And e.KeyCode = Keys.S Then
                    ' Alt+S checks the save permission itself because it calls the handler
                    ' directly and bypasses the button.
                    If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allowed Then

                        If .Fields.Tabs.SelectedTab = "Grid" Then
                            _cfg.Fields.GridSaveButton.Select()
                            .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                        End If
                    End If
                    Exit Sub
                End If
                'Cancel e.Keycode Keys.F11
                If e.KeyCode = Keys.F11 Then
                    If .Fields.Tabs.SelectedTab = "Grid" Then
                        _cfg.Fields.GridCancelButton.Select()
                    End If
                    Exit Sub
                End If
                'Cancel e.Keycode Keys.C
                If e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Allowed Then
                        If .Fields.Tabs.SelectedTab = "Grid" Then
                            _cfg.Fields.GridCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                    Exit Sub
                End If

                'Filter panel e.Keycode Keys.F4
                If e.KeyCode = Keys.F4 Then
                    ' A filter panel column of width 0 means the panel is collapsed, so the expand
                    ' button is highlighted instead of the collapse button.
                    If WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    Exit Sub
                End If
                'Filter e.Keycode Keys.F
                If e.Alt And e.KeyCode = Keys.F Then
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Allowed Then
                        _cfg.Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If
                'Clear filter e.Keycode Keys.L
                If e.Alt And e.KeyCode = Keys.L Then
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Allowed Then
                        _cfg.Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

                End With

        Catch ex As Common.Structures.ScreenDataException
            ' ScreenDataException carries its own error type and user message. Any other exception
            ' is wrapped as a BusinessLogic error.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' The screen reports a critical error whenever an abort has been flagged, including
            ' one set by a handler called above.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try

    End Sub

#End Region

#Region " ChangeBinding "

    Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)

        ' The grid must be initialised before Refresh_Grid can bind data to it.
        If Not _cfg.Fields.Grid.IsInitialised Then
            _cfg.Fields.Grid.Initialise()
        End If

        ' Refreshes the grid when selected 2nd tab, either if setting up ot if the
        ' filters are valid and the data is not dirty.  Bear in mind that 2-tab screens can
        ' be disabled (if no detail row), or invisible (if no export), then this will not raise grid changed 
        ' so the data wil never be loaded from automation
        If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
            _cfg.DataBinder.Refresh_Grid()
            ' Allow the Grid permissions to initialise when the tab is selected. Potentially, the user
            ' may select the grid tab and click an action before the screen is initialised.
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Allowed
        End If


    End Sub

#End Region

#Region " GridChanged "

    Sub Grid_GridChanged(ByVal sender As Object, ByVal row As GridRow)

        If row IsNot Nothing Then
            ' The result is stored in the row's ISVALID column, which Grid_IsValid scans across
            ' all rows. Rows therefore count as invalid only after a grid change has evaluated
            ' them.
            row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
        End If

        Grid_RefreshControlPermissions(UserInteractionType.GridChange, _cfg.Fields.Grid.Name)

    End Sub

#End Region

#Region " Grid_ButtonClick "

    Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

        With _cfg.Fields

            Select Case buttonName

                'Btnedit_Click
                Case "GRID_EDITPRODUCERBUTTON"

                    'When not record return
                    If row.Value(Fields.Grid_Columns.ProducerID) Is Nothing Then
                        Exit Sub
                    End If

                    Dim result = WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.Producer.Editor.Configuration), New params With {.ProducerID = row.Value(Fields.Grid_Columns.ProducerID)})
                    ' The grid reloads after OK, or after a row-version validation even if the
                    ' dialog was cancelled.
                    If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                        _cfg.Refresh()
                    End If

                Case "GRID_DELETEBUTTON"

                    'check current row to checking button
                    'If current row is added then continue
                    If .Grid.CurrentRow.IsAdded = False Then
                        'If row has not been added and there is no Producer ID it cannot be deleted
                        If .Grid.CurrentRow.Value(Fields.Grid_Columns.ProducerID) Is Nothing Then
                            'set error message and exit sub.
                            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                            Exit Sub
                        End If
                    End If

                    'If no ProducerID delete current row right away
                    If .Grid.CurrentRow.Value(Fields.Grid_Columns.ProducerID) Is Nothing OrElse .Grid.CurrentRow.Value(Fields.Grid_Columns.ProducerID) Is DBNull.Value Then
                        ' A row without an ID has never been saved, so it is dropped from the grid
                        ' instead of being marked.
                        .Grid.DeleteCurrentRow() 'Remove the unsaved row from the grid
                    Else
                        ' This toggles the flag, so a second delete click on a saved row restores
                        ' it. The row is only marked here; removal happens on save.
                        .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                    End If

                    .Grid.RepaintCurrentRow()
                    ' The grid is flagged dirty before permissions are recalculated, so the modal
                    ' lock and the Save and Cancel buttons switch on.
                    .Grid.IsDirty = True

                    Grid_GridChanged(.Grid, .Grid.CurrentRow)

            End Select

        End With

    End Sub

#End Region

#Region " OpenOnClick "

    Friend Sub Grid_RowClick(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)
        With _cfg.Fields
            'Show the row error when the error button is clicked
            If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) = True Then
                ' Empty error text gets a generic message instead of an empty popup.
                If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)), False)
                Else
                    MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                End If

            End If

        End With
    End Sub

    Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)

        With _cfg.Fields
            ' Ensure the controlPermissions to click the default button are not disabled
            ' or set to IsModal= true and also the button being clicked is not a dataaction to prevent the action from being triggered more than once.
            If Fields.Grid_Columns.EditProducerButton.ControlPermissions.CurrentPermissionType = PermissionType.Allowed OrElse (Fields.Grid_Columns.EditProducerButton.ControlPermissions.CurrentPermissionType = PermissionType.AllowedIfModalButtonOrNoModal AndAlso Not Fields.Grid_Columns.EditProducerButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditProducerButton.ControlPermissions.IsModal) Then
                Grid_ButtonClick(sender, "GRID_EDITPRODUCERBUTTON", row)
            End If
        End With

    End Sub

#End Region

#Region "FilterButton_Click"

    ''' <summary>
    ''' Populates the grid. This function resets the cache, and sets the flag to populate the grid and the misc lookup cache data.
    ''' </summary>
    ''' <param name="sender">the filter button</param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields

            ' Clearing the cache forces the refresh to query again instead of reusing cached grid
            ' data.
            Grid_DATA.CacheItem = Nothing

            _cfg.IsFilterButtonClicked = True

            _cfg.Refresh()

        End With

    End Sub

#End Region

#Region "ClearFilterButton_Click"

    Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields

            Grid_DATA.CacheItem = Nothing

            ' Clearing replaces the spawn parameters as well as the search text, so no filter
            ' passed in when the screen opened survives.
            _cfg.SpawnParameters = New SpawnParameters

            .DBSearchTextFilterTextBox.Value = Nothing

            _cfg.IsFilterButtonClicked = False

            _cfg.Refresh()

        End With

    End Sub

#End Region

#Region "CollapseFilterButton_Click"
    Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        ' Focus moves to the first control in the content panel. The cast requires that panel to
        ' be a TableLayoutPanel.
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
    End Sub
#End Region

#Region "ExpandFilterButton_Click"
    Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()
    End Sub
#End Region

#Region "DBSearchTextFilterTextBox_TextChanged"

    Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                ' The filter button is usable only while the filter values are valid.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allowed
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NotAllowed
                End If
            End With

            ' Any text change drops cached data, so old results are never shown for new search
            ' text.
            Grid_DATA.CacheItem = Nothing

            ' Databinder slection can be generic for DATA Filter changes
            If _cfg.IsInitialised Then
                ' After initialisation, editing the search text hides the content until the filter
                ' is applied again.
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If
        Catch odbex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(odbex.ErrorType, odbex.Message, Nothing, odbex.ParameterText, odbex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(QUAVIRA.Common.Structures.ScreenDataException.ErrorTypes.Exception, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg, Nothing)
            End If
        End Try
    End Sub

#End Region

#Region "Grid_RefreshControlPermissions"

    ''' <summary>
    ''' Refreshes the control permissions for the screen
    ''' </summary>
    ''' <param name="userInteractionType">Whether it's parent automation, grid change, child automation</param>
    ''' <param name="gridName">Only applicable for gridchanges to handle different grids on a screen (i.e. 2 grids on this screen)</param>
    ''' <remarks></remarks>
    Sub Grid_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        ' Static keeps the last applied dirty state between calls, so the modal block below runs
        ' only when that state flips. It starts False, so a clean first call applies nothing.
        Static gridModalChangedFlag As Boolean

        With _cfg.Fields

            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

            If _cfg.Fields.Grid.IsDirty Then
                isDirty = True
            End If

            ' Check that all records in the grid have been validated      
            Dim isValid As Boolean = True
            If Not Grid_IsValid() Then
                isValid = False
            End If

            ' Only a change in dirtiness re-applies screen locking. Save and cancel permissions
            ' are recomputed on every call because validity can change without dirtiness changing.
            If Not isDirty = gridModalChangedFlag Then

                '***
                'Apply Modal changes (dirty flag + validation)
                '***

                gridModalChangedFlag = isDirty

                ' While the grid or binder is dirty, other screens are locked until the changes
                ' are saved or cancelled.
                WinForms.Base.App.MainForm.IsModal = isDirty

                ' If the screen is dirty revert the screen. Revert the button back to allowed to making programming 
                ' easier (thus not having to re-enable the button).
                ' Assign the refresh button to be the opposite permission level to the modal type to prevent  refresh
                ' events from being executed as it screws up the database data
                Dim modalPermissionType As PermissionType
                Dim negativeModalPermissionType As PermissionType
                If isDirty Then
                    ' When dirty, the menus, the search box and the edit button are read-only
                    ' under the modal rules. Filter, clear and add get NotAllowed so they cannot
                    ' reload data over unsaved edits.
                    modalPermissionType = PermissionType.AllowedIfModalButtonOrNoModal
                    negativeModalPermissionType = PermissionType.NotAllowed ' permission that is not allowed so that it will not be active
                Else
                    modalPermissionType = PermissionType.Allowed
                    negativeModalPermissionType = PermissionType.Allowed
                End If

                WinForms.Base.App.MainForm.SetNonActiveWindows(modalPermissionType)

                ' Disable all the screen buttons so the user can't click them while the screen is dirty
                WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType

                ' Apply permissions changes to controls permitted to change otherwise set to modal level
                .DBSearchTextFilterTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = negativeModalPermissionType
                .FilterPanelClearButton.ControlPermissions.ModalPermissionType = negativeModalPermissionType
                ' Grid permission levels are automatically set to allowed when a grid change is being triggered.
                .AddProducerButton.ControlPermissions.ModalPermissionType = negativeModalPermissionType

                ' Grid_RowDoubleClick reads this permission, so double-click editing follows the
                ' same modal rule as the edit button.
                Fields.Grid_Columns.EditProducerButton.ControlPermissions.ModalPermissionType = modalPermissionType

            End If

            ' The save button is only enabled if the screen is dirty and valid
            If isDirty AndAlso isValid Then
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Allowed
            Else
                ' If the screen is not dirty or not valid, disable the Save button.
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NotAllowed
            End If

            'Enable undo if screen is dirty; otherwise disable it.
            If isDirty Then
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Allowed
            Else
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.NotAllowed
            End If

            '***
            'Apply row level changes to cells
            '***

            .Grid.ApplyPermissionType()

        End With

    End Sub

#End Region

#Region " Grid_IsValid "

    ''' <summary>
    ''' Checks to see if any records have been changed in the grid/searchform and the values are validated through onvalidating event thus saved
    ''' </summary>
    ''' <returns>True if Grid DATA is valid; otherwise False.</returns>
    ''' <remarks></remarks>
    Function Grid_IsValid() As Boolean

        With _cfg.Fields
            ' A grid that is not allowed, or has no data yet, counts as valid, so it never blocks
            ' saving.
            If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.NotAllowed OrElse .Grid.Data Is Nothing Then
                Return True
            End If

            'If its dirty - then are we allowed to save - if so validate
            If _
             .Grid.Data.AsEnumerable().Any(Function(row) Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)) Then
                Return False
            ElseIf .Grid.IsDirty Then
                ' Beyond the stored ISVALID flags, only the current row is re-checked when the
                ' grid is dirty.
                Return Grid_RowIsValid(.Grid.CurrentRow(True))
            End If
        End With

        Return True

    End Function

#End Region

#Region " RowIsValid "

    ''' <summary>
    ''' Checks that a row has no validation issues (ie mandatory fields completed).
    ''' </summary>
    ''' <param name="row">The grid row to check</param>
    ''' <returns>True if no validation issues found; false otherwise</returns>
    ''' <remarks></remarks>
    Function Grid_RowIsValid(ByVal row As GridRow) As Boolean

        With _cfg.Fields

            ' A missing row is invalid. Every other row passes, whether or not it is marked
            ' deleted.
            If row Is Nothing Then Return False

            'Allow row invalidation if the row is deleted
            If CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) Then Return True

        End With
        Return True

    End Function

#End Region

#Region "GridSaveButton_Click"

    ''' <summary>
    ''' Saves any changes within the grid
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Sub GridSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim isGridValid = True
        Dim isDataValid = True
        Dim isPartialSuccess = False

        With _cfg.Fields

            ' This guard also applies when the method is called directly rather than clicked, for
            ' example from the Alt+S shortcut.
            If Not .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allowed Then
                Exit Sub
            End If

            'check Grid DATA first
            If isGridValid Then
                'check Grid DATA
                If isDataValid Then
                    'Save grid data now
                    isDataValid = _cfg.DataBinder.Grid_Save
                End If

                If .Grid.IsPartialSuccess Then
                    isPartialSuccess = True
                End If

                ' only shows error popup when there is an error in the grid
                If .Grid.HasError Then
                    ' For example, an ErrorCount of 3 gives "3 record(s) could not be saved. ...".
                    .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                Else
                    .Grid.SaveErrorMessage = Nothing
                End If
            End If

            'All saved successfully therefore refresh grid
            If isGridValid And isDataValid Then
                _cfg.Refresh()
            Else
                If isGridValid Then
                    ' On failure only the grid is reloaded, and the popup appears only if the grid
                    ' reports errors.
                    _cfg.DataBinder.Refresh_Grid()

                    If .Grid.HasError Then
                        MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
                    End If
                End If

            End If

        End With

    End Sub

#End Region

#Region "CancelButton_Click"

    Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields
            ' Cancel discards pending grid changes by reloading the screen.
            _cfg.Refresh()
        End With

    End Sub

#End Region

#Region " TAB/FocusLeave check for Grid."

    ''' <summary>
    ''' When the Grid loses focus remove any new not valid rows
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Friend Sub Grid_Leave(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields

            'If Tab is pressed and row invalid
            If Not Grid_IsValid() AndAlso .Grid.CurrentRow(False) IsNot Nothing Then
                'If the row is new then remove it.
                If .Grid.CurrentRow(False).IsNewRow Then
                    .Grid.DeleteCurrentRow()
                End If
            End If

        End With
    End Sub
#End Region

End Class
End Namespace
