' Screen logic for an error log list: a filter panel, a grid of error log rows and a button that
' opens an editor dialog for one row. Every member works through the Configuration passed to the
' constructor, which holds the controls (Fields), the DataBinder, the SpawnParameters and the
' IsInitialised, IsFilterButtonClicked and IsAbortAndClose flags. Any change to a filter control
' re-runs Filters_IsValid to enable or disable the Filter button, empties Grid_DATA.CacheItem and,
' once the screen is initialised, clears IsFilterButtonClicked and hides the content panel.
' Results only reappear after FilterButton_Click sets the flag and calls Refresh, which leads back
' to RefreshGrids_GridTab and DataBinder.Refresh_Grid. Exceptions in the guarded handlers go to
' SetAbortAndClose, and a Finally block then opens the critical error screen.
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Constants
Imports QUAVIRA.Main.Screens.ErrorLog.List.Fields
Imports QUAVIRA.Common.Constants

Namespace ErrorLog.List

    ''' <summary>
    ''' Holds no state of its own beyond the configuration, so every handler reads and writes the
    ''' shared screen state through _cfg and the shared Grid_DATA cache.
    ''' </summary>
    Public Class BusinessLogic

#Region " Private Fields "

        ''' <summary>
        ''' Set once in the constructor and never replaced; each member dereferences it without a
        ''' null check, so the class relies on a non-null configuration being passed in.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Only stores the configuration; wiring these methods to control events happens outside
        ''' this class.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Keyboard shortcuts for the list screen. F11 and Alt+C are caught and do nothing. F4
        ''' highlights whichever filter panel button applies to the panel's current state. Alt+F and
        ''' Alt+L select the Filter or Clear button and run its click handler, but only when that
        ''' button has FullAccess, so a disabled Filter button (invalid filters) cannot be bypassed
        ''' from the keyboard.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg

                    If _
                        e.KeyCode = Keys.F11 _
                        OrElse e.Alt And e.KeyCode = Keys.C Then

                        ' Ignore these shortcuts.

                    ElseIf e.KeyCode = Keys.F4 Then
                        ' A zero-width expanded-filter column is treated as collapsed, so the
                        ' Expand button is highlighted; any other width highlights Collapse
                        ' instead.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If

                    ElseIf e.Alt And e.KeyCode = Keys.F Then
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess Then
                            ' The button is selected before its handler runs, which moves focus
                            ' off the current filter control first; the handlers ignore sender and
                            ' e, so passing Nothing for both is enough.
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If

                    ElseIf e.Alt And e.KeyCode = Keys.L Then
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If

                    End If

                End With
            Catch ex As ScreenDataException
                ' Screen data errors keep their own error type, message, parameter text and user
                ' message when the screen is flagged to abort.
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                ' Any other exception is recorded with the fixed code 19 and the exception object
                ' itself, with no message text.
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' Runs after either catch, and also when the abort flag was already set before
                ' this call, so the critical error screen can appear even if this handler threw
                ' nothing.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Populates the grid when its tab is shown. The grid is initialised lazily on first use.
        ''' The data refresh is skipped when the configuration is initialised, the grid is not dirty
        ''' and Grid_DATA still holds valid data; this is why the filter handlers empty
        ''' Grid_DATA.CacheItem, which forces the next visit to reload.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            ' Initialisation must come before the dirty check and the data refresh, since both
            ' read the grid's state.
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            ' If we are already initialised, not dirty and the data is valid then just exit.
            If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid() Then Exit Sub

            ' Standard data population sub is called here...
            _cfg.DataBinder.Refresh_Grid()

            ' Grants FullAccess as the dependency permission once data is loaded, so controls that
            ' depend on a valid grid row are not held back by this grid.
            With _cfg.Fields.Grid
                ' Grid specific controls (excluding the grid and the 1st tab) maintain 
                ' a dependency on valid grid row. These permissions are normally handled 
                ' from controls within grids.  (see GridControl.vb in WinForms)

                .ControlPermissions.DependencyPermissionType = PermissionType.FullAccess
            End With
        End Sub

        ''' <summary>
        ''' Handles buttons drawn inside grid rows, dispatched by name; any name other than the edit
        ''' button falls through and does nothing. The row's ErrorLogID is passed to the editor as a
        ''' nullable integer, and rows with no ID open nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As System.Object, buttonName As String, row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                Select Case buttonName

                    Case "GRID_EDITERRORLOGBUTTON"
                        'This option loads the error log editor screen and passes the current selected error log id 
                        'into the editor. It does this by running the error log editor config SYNCRONOUSLY (ie. on the same thread) if any data has 
                        'been changed then the list screen will be refreshed

                        If row.Value(Grid_Columns.ErrorLogID) IsNot Nothing Then
                            ' OpenDialog runs the editor modally and returns only when it closes,
                            ' so the refresh decision below sees the editor's final result.
                            Dim r As CloudStreet.WinForms.Layout.Screens.ScreenResult = App.MainForm _
                                    .OpenDialog(GetType(QUAVIRA.Main.Screens.ErrorLog.Editor.Configuration),
                                                New QUAVIRA.Main.Screens.ErrorLog.Editor.SpawnParameters With {.ErrorLogID = DirectCast(row.Value(Grid_Columns.ErrorLogID), Integer?)})
                            ' The list reloads when the editor closed with anything other than
                            ' Cancel, or when a row version check was flagged even on Cancel. For
                            ' example, a Cancel with HasRowVersionValidation set still refreshes,
                            ' while a plain Cancel leaves the grid as it was.
                            If r.Result <> System.Windows.Forms.DialogResult.Cancel OrElse r.HasRowVersionValidation Then
                                _cfg.Refresh()
                            End If
                        End If
                End Select

            End With
        End Sub


        ''' <summary>
        ''' Double-clicking a row opens the editor only when the edit button column itself would
        ''' allow it: FullAccess, or Edit permission on a button that is neither a data action nor
        ''' modal. Any other permission makes the double-click a no-op, and both routes share one
        ''' path through Grid_ButtonClick.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                If (Grid_Columns.EditErrorLogButton.ControlPermissions.CurrentPermissionType = PermissionType.FullAccess) OrElse _
                         (Grid_Columns.EditErrorLogButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit AndAlso Not Grid_Columns.EditErrorLogButton.IsDataAction AndAlso Not Grid_Columns.EditErrorLogButton.ControlPermissions.IsModal) Then
                    Grid_ButtonClick(sender, "GRID_EDITERRORLOGBUTTON", row)
                End If
            End With
        End Sub


        ''' <summary>
        ''' Applies the filters. Business rules are gathered into a list so every failure shows in
        ''' one message box, joined by new lines. If there are no errors, the cache is emptied, the
        ''' flag is set and the screen refreshes.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim errors As New List(Of String)
                ' Business Rules
                If .DateFromFilterDatePicker.Value > .DateToFilterDatePicker.Value Then errors.Add("'Error Date From' cannot be after 'Error Date To'")
                If errors.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)
                Else
                    ' Apply filters and refresh datasource
                    Grid_DATA.CacheItem = Nothing
                    ' The flag must be set before Refresh so that the refresh sees the filter as
                    ' applied; the filter change handlers clear it again.
                    _cfg.IsFilterButtonClicked = True
                    _cfg.Refresh()
                End If
            End With
        End Sub

        ''' <summary>
        ''' Resets every filter to its default and refreshes. SpawnParameters is replaced with a
        ''' fresh instance so values that opened the screen no longer feed the filters, and the
        ''' cache is emptied so the next grid visit reloads rather than reusing filtered data.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                'Set Data Binded Controls to Default
                Grid_DATA.CacheItem = Nothing
                _cfg.SpawnParameters = New SpawnParameters

                ' An empty Nullable(Of Integer) clears the combo selection instead of choosing an
                ' item.
                .ErrorTypeIDFilterComboBox.SelectedValue = New Nullable(Of Integer)
                .ErrorNoFilterTextBox.Value = Nothing
                .UserNameFilterTextBox.Value = Nothing
                .WebUserNameFilterTextBox.Value = Nothing
                .MajorVersionFilterTextBox.Value = Nothing
                .MinorVersionFilterTextBox.Value = Nothing

                ' Both date filters reset to the same day, RENNONOR.SysDate, so From equals To and
                ' FilterButton_Click's date-order rule passes.
                .DateFromFilterDatePicker.Value = RENNONOR.SysDate
                .DateToFilterDatePicker.Value = RENNONOR.SysDate

                ' The error-only checkbox defaults to checked, unlike the text filters, which are
                ' emptied.
                .IsErrorFilterCheckBox.IsChecked = True
                .DBSearchTextFilterTextBox.Value = Nothing

                ' Unlike FilterButton_Click, this refresh runs with the flag cleared, so the
                ' filters count as not yet applied.
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()

            End With
        End Sub

        ''' <summary>
        ''' Collapses the filter panel, passing whether content is showing, then moves focus from
        ''' the first child of the content panel to the next control. This relies on the content
        ''' panel being found, being a TableLayoutPanel and holding at least one control.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            ' Collapse the Filter panel
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' We want ENTER to activate New button
            _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
        End Sub

        ''' <summary>
        ''' Expands the filter panel, passing whether content is showing, and then puts focus on the
        ''' first filter so the user can type straight away.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            ' Expand the Filter panel
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            ' Select the first filter
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' Shared steps for every filter control's change event, repeated in each handler below.
        ''' Filters_IsValid sets the Filter button's modal permission to FullAccess or Disabled. The
        ''' cache is emptied. Once the screen is initialised, the applied flag is cleared and the
        ''' content panel is hidden, so stale rows are not shown against changed filters.
        ''' </summary>
        Public Sub ErrorTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    ' Has filter button permission changed
                    If _cfg.DataBinder.Filters_IsValid() Then
                        ' The modal permission layer is changed and the button's other permission
                        ' layers are left alone, so validity only decides whether filtering is
                        ' allowed right now.
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
                    Else
                        ' The Filter button is disabled while any filter is invalid.
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Data is being filtered - force it to refresh when posted again
                    Grid_DATA.CacheItem = Nothing

                    ' Before initialisation only the button and the cache are touched, so values
                    ' set while the screen is being built neither hide the content panel nor clear
                    ' the flag.
                    If _cfg.IsInitialised Then
                        ' Filter button must be clicked before content is visible
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch ex As ScreenDataException
                ' Same error routing as KeyDown: a screen data error keeps its own type and texts,
                ' and anything else becomes code 19.
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' Shows the critical error screen when either catch, or earlier code, set the
                ' abort flag.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Runs the shared filter-change steps for the error number filter; its range is enforced
        ''' separately when the box loses focus.
        ''' </summary>
        Public Sub ErrorNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    ' Has filter button permission changed
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Data is being filtered - force it to refresh when posted again
                    Grid_DATA.CacheItem = Nothing

                    ' Any keystroke in the box hides results until Filter is pressed again, even
                    ' when the text ends up unchanged.
                    If _cfg.IsInitialised Then
                        ' Filter button must be clicked before content is visible
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Runs the shared filter-change steps for the user name filter.
        ''' </summary>
        Public Sub UserNameFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    ' Has filter button permission changed
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Data is being filtered - force it to refresh when posted again
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Filter button must be clicked before content is visible
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Runs the shared filter-change steps for the web user name filter.
        ''' </summary>
        Public Sub WebUserNameFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    ' Has filter button permission changed
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Data is being filtered - force it to refresh when posted again
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Filter button must be clicked before content is visible
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Runs the shared filter-change steps for the major version filter; its bounds are checked
        ''' on Leave.
        ''' </summary>
        Public Sub MajorVersionFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    ' Has filter button permission changed
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Data is being filtered - force it to refresh when posted again
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Filter button must be clicked before content is visible
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Runs the shared filter-change steps for the minor version filter; its bounds are checked
        ''' on Leave.
        ''' </summary>
        Public Sub MinorVersionFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    ' Has filter button permission changed
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Data is being filtered - force it to refresh when posted again
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Filter button must be clicked before content is visible
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Runs the shared filter-change steps for the From date. The From-after-To rule is not
        ''' checked here; only FilterButton_Click enforces it.
        ''' </summary>
        Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    ' Has filter button permission changed
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Data is being filtered - force it to refresh when posted again
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Filter button must be clicked before content is visible
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Runs the shared filter-change steps for the To date.
        ''' </summary>
        Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    ' Has filter button permission changed
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Data is being filtered - force it to refresh when posted again
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Filter button must be clicked before content is visible
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Runs the shared filter-change steps for the error-only checkbox whenever its toggle
        ''' state changes.
        ''' </summary>
        Public Sub IsErrorFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    ' Has filter button permission changed
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Data is being filtered - force it to refresh when posted again
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Filter button must be clicked before content is visible
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Runs the shared filter-change steps for the database search text filter.
        ''' </summary>
        Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    ' Has filter button permission changed
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Data is being filtered - force it to refresh when posted again
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        ' Filter button must be clicked before content is visible
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Checks the error number against the text box's own MinValue and MaxValue when focus
        ''' leaves it. An out-of-range value produces a message and is cleared rather than clamped.
        ''' The second check reads Value again, so a value already cleared by the first check skips
        ''' it.
        ''' </summary>
        Public Sub ErrorNoFilterTextBox_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Check If value is less than minimum
                If Not .ErrorNoFilterTextBox.Value Is Nothing AndAlso .ErrorNoFilterTextBox.Value < .ErrorNoFilterTextBox.MinValue Then
                    ' The custom format of # digits prints the bound as a whole number with no
                    ' separators or leading zeros; for example, a MaxValue of 99999 gives "'Error
                    ' No' cannot be greater than 99999" when 100000 is entered.
                    MessageBoxHelper.ShowOK(String.Format("'Error No' cannot be less than {0:#################}", .ErrorNoFilterTextBox.MinValue), False)
                    .ErrorNoFilterTextBox.Value = Nothing
                End If
                ' Check If value is more than maximum
                If Not .ErrorNoFilterTextBox.Value Is Nothing AndAlso .ErrorNoFilterTextBox.Value > .ErrorNoFilterTextBox.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Error No' cannot be greater than {0:#################}", .ErrorNoFilterTextBox.MaxValue), False)
                    .ErrorNoFilterTextBox.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same Leave range check as the error number, applied to the major version against its own
        ''' bounds; a rejected value is cleared.
        ''' </summary>
        Public Sub MajorVersionFilterTextBox_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Check If value is less than minimum
                If Not .MajorVersionFilterTextBox.Value Is Nothing AndAlso .MajorVersionFilterTextBox.Value < .MajorVersionFilterTextBox.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Major Version' cannot be less than {0:#################}", .MajorVersionFilterTextBox.MinValue), False)
                    .MajorVersionFilterTextBox.Value = Nothing
                End If
                ' Check If value is more than maximum
                If Not .MajorVersionFilterTextBox.Value Is Nothing AndAlso .MajorVersionFilterTextBox.Value > .MajorVersionFilterTextBox.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Major Version' cannot be greater than {0:#################}", .MajorVersionFilterTextBox.MaxValue), False)
                    .MajorVersionFilterTextBox.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same Leave range check applied to the minor version; a rejected value is cleared.
        ''' </summary>
        Public Sub MinorVersionFilterTextBox_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Check If value is less than minimum
                If Not .MinorVersionFilterTextBox.Value Is Nothing AndAlso .MinorVersionFilterTextBox.Value < .MinorVersionFilterTextBox.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Minor Version' cannot be less than {0:#################}", .MinorVersionFilterTextBox.MinValue), False)
                    .MinorVersionFilterTextBox.Value = Nothing
                End If
                ' Check If value is more than maximum
                If Not .MinorVersionFilterTextBox.Value Is Nothing AndAlso .MinorVersionFilterTextBox.Value > .MinorVersionFilterTextBox.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Minor Version' cannot be greater than {0:#################}", .MinorVersionFilterTextBox.MaxValue), False)
                    .MinorVersionFilterTextBox.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Checks the From date against the picker's MinValue and MaxValue when focus leaves it.
        ''' HasValue guards the comparison so an empty picker passes, and an out-of-range date is
        ''' reported and cleared.
        ''' </summary>
        Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Check If value is less than minimum
                If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
                    ' In the dd/MM/yyyy format the slash is the current culture's date separator,
                    ' so the message can show a different separator on some systems.
                    MessageBoxHelper.ShowOK(String.Format("'Error Date From' cannot be before {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MinValue), False)
                    .DateFromFilterDatePicker.Value = Nothing
                End If
                ' Check If value is more than maximum
                If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Error Date From' cannot be after {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MaxValue), False)
                    .DateFromFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same Leave bounds check for the To date. An out-of-range date is reported and cleared,
        ''' which leaves the picker empty rather than set to the limit.
        ''' </summary>
        Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Check If value is less than minimum
                If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Error Date To' cannot be before {0:dd/MM/yyyy}", .DateToFilterDatePicker.MinValue), False)
                    .DateToFilterDatePicker.Value = Nothing
                End If
                ' Check If value is more than maximum
                If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Error Date To' cannot be after {0:dd/MM/yyyy}", .DateToFilterDatePicker.MaxValue), False)
                    .DateToFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub

#End Region

    End Class

End Namespace
