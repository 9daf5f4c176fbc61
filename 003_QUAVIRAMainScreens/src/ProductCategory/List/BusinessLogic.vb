' Handles user actions on a product-category list screen: keyboard shortcuts, grid events, row
' validation, save and cancel, and the filter panel. Every handler reaches the screen's controls,
' data binder and refresh logic through the Configuration passed to the constructor, and many
' handlers finish by calling _cfg.Refresh to reload the screen. Grid edits go through
' Grid_GridChanged, which stores a validity flag on the changed row and then calls
' Grid_RefreshControlPermissions. That method switches the application's modal mode and the save
' and cancel buttons from the dirty state and from Grid_IsValid. The _hasChanges field keeps the
' last applied dirty state, so the application-wide modal switch runs only when that state flips.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common.Structures

Namespace ProductCategory.List

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Contains all business logic for the screen.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class BusinessLogic

#Region "Fields"

        ''' <summary>
        ''' Source of every control, the data binder, refresh and abort handling used below; it is
        ''' assigned once in the constructor and never replaced.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Last dirty state pushed to the main form; it starts False, so the first unsaved edit is
        ''' what puts the screen into modal mode.
        ''' </summary>
        Private _hasChanges As Boolean

#End Region

#Region "Constructor"

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        '''   Sets mandatory references to the configuration class.
        ''' </summary>
        ''' <param name="config">The config.</param>
        ''' -----------------------------------------------------------------------------
        Public Sub New(ByVal config As Configuration)
            ' Nothing is checked here, and every method below dereferences _cfg, so a
            ' Configuration must be supplied.
            _cfg = config
        End Sub

#End Region

#Region "Form Routines"
        ''' -----------------------------------------------------------------------------
        ''' <summary>
        '''   Key handler for all keyboard shortcuts.
        ''' </summary>
        ''' <param name="e">The <see cref="System.Windows.Forms.KeyEventArgs">KeyEventArgs</see> instance containing the event data.</param>
        ''' -----------------------------------------------------------------------------
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            ' Each matched shortcut ends with Exit Sub; any other key falls through and does
            ' nothing.
            Try
                With _cfg
                    ' F12 and F11 only move focus to the save or cancel button, whereas Alt+S and
                    ' Alt+C also run the click handler; all four act only while the "Grid" tab is
                    ' selected.
                    If (e.KeyCode = Keys.F12) Then
                        If (.Fields.Tabs.SelectedTab = "Grid") Then _cfg.Fields.GridSaveButton.Select()

                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' Alt+S requires Write permission on the save button; GridSaveButton_Click
                        ' checks that permission again itself, and the Nothing sender and args
                        ' passed in are not read by the handlers.
                        If (.Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Write _
                                AndAlso .Fields.Tabs.SelectedTab = "Grid") Then
                            _cfg.Fields.GridSaveButton.Select()
                            .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F11 Then
                        If (.Fields.Tabs.SelectedTab = "Grid") Then _cfg.Fields.GridCancelButton.Select()

                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If (.Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Write _
                                AndAlso .Fields.Tabs.SelectedTab = "Grid") Then
                            _cfg.Fields.GridCancelButton.Select()
                            ' Cancelling has no confirmation step; CancelButton_Click simply
                            ' reloads the screen and discards the edits.
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If

                        Exit Sub
                    ElseIf e.KeyCode = Keys.F4 Then
                        ' A zero-width expanded filter column means the panel is collapsed, so F4
                        ' highlights the expand button; any other width highlights the collapse
                        ' button.
                        If (CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0) Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.F Then
                        ' Alt+F and Alt+L run the filter and clear handlers only when their
                        ' buttons have Write permission, which Grid_RefreshControlPermissions
                        ' withdraws while there are unsaved edits.
                        If (.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Write) Then
                            _cfg.Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.L Then
                        If (.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Write) Then
                            _cfg.Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException supplies its own error type and user message; any other
                ' exception is recorded with code 19 and the exception object itself.
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' Runs on every path, so a critical error is raised whenever the abort flag is
                ' set, whichever catch set it.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "Grid Business logic"

#Region "Grid Events"

        ''' <summary>
        ''' Builds the grid on first use, then skips the reload only when the screen is initialised,
        ''' the grid has no unsaved edits and Grid_DATA.IsValid; if any of the three fails, the grid
        ''' is rebound.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
            If (_cfg.IsInitialised AndAlso (Not _cfg.Fields.Grid.IsDirty) AndAlso Grid_DATA.IsValid) Then Exit Sub

            _cfg.DataBinder.Refresh_Grid()
            ' Runs only after a reload and makes the grid writable again through its dependency
            ' permission.
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType() = CloudStreet.WinForms.Security.PermissionType.Write
        End Sub

        Public Sub Grid_GridChanged(ByVal sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)
            ' Stores the row's validity in the COLUMN_ISVALID column so Grid_IsValid can scan the
            ' data without revalidating every row; a Nothing row skips this, but permissions are
            ' still refreshed.
            If Not row Is Nothing Then row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
            Grid_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.GridChanged, _cfg.Fields.Grid.Name)
        End Sub

        Public Sub Grid_CellEditorInitialised(ByVal sender As Object, ByVal column As CloudStreet.WinForms.Controls.Grids.GridColumn, row As CloudStreet.WinForms.Controls.Grids.GridRow)
        End Sub

        ''' <summary>
        ''' Dispatches on the button name string; names not listed are ignored.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_VIEWPRODUCTSUBCATEGORYBUTTON"

                        ' A row with no ProductCategoryID cannot open the subcategory list;
                        ' otherwise that ID is passed as the spawn parameter of the new screen.
                        If (row.Value(Fields.Grid_Columns.ProductCategoryID) Is Nothing) Then Exit Sub
                        App.MainForm.OpenScreen(GetType(ProductSubCategory.List.Configuration), New ProductSubCategory.List.SpawnParameters() With {.ProductCategoryID = row.Value(Fields.Grid_Columns.ProductCategoryID)}, False)

                    Case "GRID_DELETEBUTTON"

                        ' A row that was neither added nor has an ID gets only a message. A row
                        ' without an ID, or with a DBNull one, is removed outright. A row with an
                        ' ID is kept and its COLUMN_ISDELETED flag is toggled, so pressing delete
                        ' twice restores it.
                        If (Not .Grid.CurrentRow(False).IsAdded AndAlso .Grid.CurrentRow(False).Value(Fields.Grid_Columns.ProductCategoryID) Is Nothing) Then
                            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                        Else
                            If (.Grid.CurrentRow(False).Value(Fields.Grid_Columns.ProductCategoryID) Is Nothing OrElse .Grid.CurrentRow(False).Value(Fields.Grid_Columns.ProductCategoryID) Is DBNull.Value) Then
                                .Grid.DeleteCurrentRow()
                            Else
                                .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                            End If
                            ' Repainting shows the changed deleted state, marking the grid dirty
                            ' enables save and cancel, and Grid_GridChanged re-flags the row and
                            ' refreshes permissions.
                            .Grid.RepaintCurrentRow()
                            .Grid.IsDirty = True
                            Grid_GridChanged(.Grid, .Grid.CurrentRow(False))
                        End If

                End Select
            End With
        End Sub


        Friend Sub Grid_RowClick(ByVal sender As Object, ByVal column As CloudStreet.WinForms.Controls.Grids.GridColumn, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                ' Only a click on the error button column of a row whose COLUMN_ERRORFLAG is true
                ' shows anything; that column holds the save error text for the row.
                If (column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG))) Then
                    If (row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "") Then
                        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(CType(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT), String), False)
                    Else
                        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If
            End With
        End Sub

        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                ' A double-click acts like the view-subcategory button when that button is
                ' writable, or when it is only viewable but is neither a data action nor modal.
                If (Fields.Grid_Columns.ViewProductSubCategoryButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Write _
                            OrElse (Fields.Grid_Columns.ViewProductSubCategoryButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.View _
                                AndAlso Not Fields.Grid_Columns.ViewProductSubCategoryButton.IsDataAction AndAlso Not Fields.Grid_Columns.ViewProductSubCategoryButton.ControlPermissions.IsModal)) Then
                    Grid_ButtonClick(sender, "GRID_VIEWPRODUCTSUBCATEGORYBUTTON", row)
                End If
            End With
        End Sub

#End Region

#Region "Screen Security"

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        '''   Grid may be read only e.g. if some other screen if it is displaying and thus putting this screen into "read only mode".
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Sub Grid_RefreshControlPermissions(ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
            ' View/Write are applied to menus and the other controls, while the filter buttons use
            ' Hidden/Write so they disappear during edits.
            Dim modalPermissionType As CloudStreet.WinForms.Security.PermissionType
            Dim modalFilterPermissionType As CloudStreet.WinForms.Security.PermissionType

            Dim hasChanges As Boolean
            Dim gridIsValid As Boolean
            With _cfg.Fields
                'after delete the screen comes readonly...so check bindings, if they are dirty then Save and Cancel must be available
                hasChanges = _cfg.DataBinder.IsDirty
                If _cfg.Fields.Grid.IsDirty Then hasChanges = True
                gridIsValid = True

                If (Not Grid_IsValid()) Then
                    gridIsValid = False
                End If

                'if there are changes within any grid on this screen then disable all non-active windows
                If (hasChanges <> _hasChanges) Then
                    _hasChanges = hasChanges

                    'Set the screen to modal mode
                    App.MainForm.IsModal = hasChanges

                    If (hasChanges) Then
                        modalPermissionType = CloudStreet.WinForms.Security.PermissionType.View
                        modalFilterPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                    Else
                        modalPermissionType = CloudStreet.WinForms.Security.PermissionType.Write
                        modalFilterPermissionType = CloudStreet.WinForms.Security.PermissionType.Write
                    End If

                    App.MainForm.SetNonActiveWindows(modalPermissionType)

                    'Turn off all filters when there are changes to the grid
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType() = modalPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType() = modalPermissionType
                    .ProductTypeIDFilterComboBox.ControlPermissions.ModalPermissionType() = modalPermissionType
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType() = modalFilterPermissionType
                    .FilterPanelClearButton.ControlPermissions.ModalPermissionType() = modalFilterPermissionType
                    Fields.Grid_Columns.ViewProductSubCategoryButton.ControlPermissions.ModalPermissionType() = modalPermissionType
                End If

                ' Save is offered only when there are changes and every row is valid, while cancel
                ' is offered whenever there are changes, so invalid edits can still be discarded.
                If (hasChanges AndAlso gridIsValid) Then
                    .GridSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Write
                Else
                    .GridSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                End If

                If hasChanges Then
                    .GridCancelButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Write
                Else
                    .GridCancelButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                End If

                ' Applies the modal permissions set above to the grid.
                .Grid.ApplyPermissionType()
            End With
        End Sub

#End Region

#Region "Validation"

        ''' <summary>
        ''' A hidden grid, or one with no data, counts as valid.
        ''' </summary>
        Public Function Grid_IsValid() As Boolean
            With _cfg.Fields
                If .Grid.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden OrElse .Grid.Data Is Nothing Then Return True

                ' Rows whose stored COLUMN_ISVALID flag is False make the grid invalid; rows
                ' marked deleted are stored as valid by Grid_RowIsValid, so they never block
                ' saving.
                Dim hasInvalidOrDeletedRow As Boolean = (From row In .Grid.Data Where Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)).Any
                ' When no stored flag fails but the grid is dirty, the current row is checked
                ' directly, because its flag may not yet reflect edits still in progress.
                If Not hasInvalidOrDeletedRow AndAlso .Grid.IsDirty Then
                    Return Grid_RowIsValid(.Grid.CurrentRow(True))
                Else
                    Return Not hasInvalidOrDeletedRow
                End If
            End With
        End Function

        ''' <summary>
        ''' A Nothing row is invalid, and a row marked deleted is valid whatever its contents;
        ''' otherwise both ProductTypeID and ProductCategoryName must have a value. Example: a row
        ''' with a name but no type returns False, so save stays hidden.
        ''' </summary>
        Public Function Grid_RowIsValid(ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow) As Boolean
            With _cfg.Fields
                If row Is Nothing Then Return False
                If CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) Then Return True

                If row.ValidationValue(Fields.Grid_Columns.ProductTypeID) Is Nothing Then
                    Return False
                End If

                If row.ValidationValue(Fields.Grid_Columns.ProductCategoryName) Is Nothing Then
                    Return False
                End If

                Return True
            End With
        End Function

#End Region

#Region "Grid Save Routines"

        ''' <summary>
        ''' proceed and validN both start True; validN becomes the result of Grid_Save and decides
        ''' between a full screen refresh and a grid-only reload.
        ''' </summary>
        Public Sub GridSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim proceed As Boolean = True
            Dim validN As Boolean = True
            Dim partialSuccess As Boolean = False

            With _cfg.Fields
                ' Returns without doing anything unless the save button currently has Write
                ' permission.
                If .GridSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Write Then Exit Sub
                If proceed Then
                    If validN Then validN = _cfg.DataBinder.Grid_Save()
                    If .Grid.IsPartialSuccess Then partialSuccess = True

                    If .Grid.HasError Then
                        ' Builds the message from the error count, for example an ErrorCount of 2
                        ' gives "2 record(s) could not be saved...". The message is cleared when
                        ' there are no errors.
                        .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                    Else
                        .Grid.SaveErrorMessage = Nothing
                    End If
                End If
                If proceed And validN Then
                    ' A successful save reloads the whole screen, which clears the dirty state.
                    _cfg.Refresh()
                Else
                    If proceed Then
                        ' A failed save rebinds only the grid, so failed rows and their error
                        ' icons can be inspected before the message is shown.
                        _cfg.DataBinder.Refresh_Grid()

                        If .Grid.HasError Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
                    End If
                End If
            End With
        End Sub

        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                ' Reloading through _cfg.Refresh is what discards unsaved edits here.
                _cfg.Refresh()
            End With
        End Sub

#End Region

        Friend Sub Grid_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' Leaving a valid grid, or one whose current row is missing or not a new row,
                ' changes nothing; only an invalid grid loses its new current row.
                If Grid_IsValid() Then Exit Sub
                If .Grid.CurrentRow(False) Is Nothing Then Exit Sub
                If Not .Grid.CurrentRow(False).IsNewRow Then Exit Sub

                .Grid.DeleteCurrentRow()
            End With
        End Sub

#End Region

#Region "Filters"

        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' Clearing the cached data makes the refresh fetch rows for the current filter
                ' instead of reusing stored results.
                Grid_DATA.CacheItem = Nothing

                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                ' A new SpawnParameters drops any filter values the screen was opened with, and
                ' the combo box is emptied before the refresh runs.
                _cfg.SpawnParameters = New SpawnParameters

                .ProductTypeIDFilterComboBox.SelectedValue = Nothing

                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            'Collpase filter panel and swap sizes of the expand and collapse image
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

            ' After collapsing, focus moves to the first control inside the content panel so
            ' keyboard navigation continues in the grid area.
            _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), Global.System.Windows.Forms.TableLayoutPanel).Controls(0), True)
        End Sub

        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            'Expand filter panel and swap sizes of the expand and collapse image
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

            ' After expanding, focus goes to the first filter control.
            _cfg.SelectFirstFilter()
        End Sub

        Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' The filter button is shown only while the data binder reports the filter
                    ' values as valid.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType() = CloudStreet.WinForms.Security.PermissionType.Write
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType() = CloudStreet.WinForms.Security.PermissionType.Hidden
                    End If

                    Grid_DATA.CacheItem = Nothing
                    ' After initialisation, changing the filter clears the filter-clicked flag and
                    ' hides the content panel until the filter button is pressed again; during
                    ' initialisation the content panel is left as it is.
                    If (_cfg.IsInitialised) Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

    End Class
End Namespace
