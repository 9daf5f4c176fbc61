' Drives a list screen of database users: the toolbar, the filter panel, the grid buttons and
' keyboard shortcuts all act through the Configuration held in _cfg, using its Fields, DataBinder
' and Refresh. A change to any filter clears Grid_DATA.CacheItem, clears IsFilterButtonClicked,
' hides the content once the screen is initialised and calls RefreshState. RefreshState rebuilds
' State from the cached grid data and disables export when that data is missing or empty. The
' editor dialog and the password reset call _cfg.Refresh after their changes. Most event handlers
' send failures through SetAbortAndClose and then check IsAbortAndClose to hand the screen to
' ScreenCriticalError.
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer
Imports CloudStreet.WinForms.Layout.Screens

Namespace DBUser.List
    Public Class BusinessLogic


#Region "Members"
        ''' <summary>
        ''' Set once by the constructor; every handler reads and writes screen state through it
        ''' rather than keeping its own copy.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Written only by RefreshState, so it stays Nothing until the first RefreshState call.
        ''' </summary>
        Private _currentState As State
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property
#End Region '/Members

#Region "Controller Methods"
        ''' <summary>
        ''' Only stores the configuration; no controls are touched here.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub
#End Region '/Controller Methods

#Region "Toolbar Events"
        Public Sub ADDDBUSERBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' Opens the editor without a DBUserID, unlike the grid edit button, which passes
                ' the row's DBUserID.
                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters())
                ' A cancelled dialog still reloads the list when it reports a row-version
                ' validation, so the grid does not keep showing the stale row.
                If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
                ' Runs after the refresh check, so a cancel with row-version validation both
                ' reloads and returns focus to the first filter.
                If result.Result = DialogResult.Cancel Then _cfg.SelectFirstFilter()
            End With
        End Sub

        Public Sub ExportReportButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Try
                    ' The report takes the current filter control values, not the cached grid
                    ' rows, so it follows whatever the filter panel shows at the time of the
                    ' click.
                    Dim report As CloudStreet.Reporting.Helpers.ReportHelper = _
                        New CloudStreet.Reporting.Helpers.ReportHelper( _
                        New Common.Reports.DBUser.Excel.Report( _
                                CStr(.DBSearchTextFilterTextBox.Value), _
                                .UserRoleIDFilterComboBox.SelectedValue, _
                                .IsCompositeActiveFilterCheckBox.IsChecked.Value, _
                                .IsNotSystemFilter))
                    ' A False result means the helper could not open the workbook, and its
                    ' ErrorMessage is shown as the only feedback.
                    If Not report.OpenAsExcel Then
                        MessageBoxHelper.ShowOK(report.ErrorMessage)
                    End If
                Catch ex As Common.Structures.CacheItemException
                    ' Only CacheItemException carries a message for the user. Other failures are
                    ' logged and their exception message is shown.
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
                End Try
            End With
        End Sub

#End Region '/Toolbar Events

#Region "Screen Events"

        ''' <summary>
        ''' F11 and Alt+C are matched and ignored so that they never reach the later branches. In
        ''' "e.Alt And e.KeyCode = Keys.C" the comparison binds first, so it reads as Alt combined
        ''' with the key test.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F11 Then
                        'Do Nothing
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        'Do Nothing
                    ElseIf e.KeyCode = Keys.F4 Then
                        ' A zero width on the expanded filter column means the panel is collapsed,
                        ' so F4 points at the expand button; otherwise it points at the collapse
                        ' button.
                        If CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            .Fields.FilterPanelExpandButton.Highlight()
                        Else
                            .Fields.FilterPanelCollapseButton.Highlight()
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.F Then
                        ' Alt+F and Alt+L only act when the button is enabled, which keeps the
                        ' shortcut from bypassing a disabled Filter or Clear button. The handlers
                        ' are called with Nothing for sender and e, which they never read.
                        If .[Fields].FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .[Fields].FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.L Then
                        If .[Fields].FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .[Fields].FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As Common.Structures.ScreenDataException
                ' ScreenDataException carries its own error type and user texts, and these are
                ' passed on as they are.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception is reported as a ScreenCriticalError, with the exception
                ' attached.
                _cfg.SetAbortAndClose(Common.DAL.Constants.Enums.ErrorType.ScreenCriticalError, Nothing, ex)
            Finally
                ' This runs in Finally, so the abort check happens whether the Try finished
                ' normally or through either Catch.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region '/Screen Events

#Region "Tab Events"

        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
            ' The grid is initialised once, lazily, when the tab is first refreshed.
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If
            ' Reloads unless the screen is initialised, the grid is clean and Grid_DATA is valid.
            ' For example, initialised + not dirty + valid skips the reload, while a dirty grid or
            ' invalid data always reloads.
            If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()
                ' The grid's dependency permission is enabled only on the path that reloaded it.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End Sub


#End Region '/Tab Events

#Region "Grid Button Click Events"
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                ' The branch is chosen by the button name string, so these literals must match the
                ' names the grid raises. Names that do not match are ignored.
                Select Case buttonName
                    Case "GRID_RESETPASSWORDBUTTON"
                        _cfg.BusinessLogic.Grid_ResetPasswordButton_Action(row)
                    Case "GRID_EDITDBUSERBUTTON"
                        ' A row without a DBUserID opens nothing.
                        If row(Fields.Grid_Columns.DBUserID) Is Nothing Then Return
                        Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters With {.DBUserID = row(Fields.Grid_Columns.DBUserID)})
                        ' Same refresh rule as the add button, but a cancel here does not move
                        ' focus to the filters.
                        If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
                End Select
            End With
        End Sub

        Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
            With _cfg.Fields
                ' A double-click edits only when the edit button is Enabled, or when it is Modal
                ' but neither a data action nor IsModal. Any other permission makes the
                ' double-click do nothing.
                If Fields.Grid_Columns.EditDBUserButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse _
                (Fields.Grid_Columns.EditDBUserButton.ControlPermissions.CurrentPermissionType = PermissionType.Modal AndAlso _
                Not Fields.Grid_Columns.EditDBUserButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditDBUserButton.ControlPermissions.IsModal) Then
                    Grid_ButtonClick(sender, "GRID_EDITDBUSERBUTTON", row)
                End If
            End With
        End Sub
#End Region '/Grid Button Click Events

#Region "Screen Events"
        Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' Dropping the cache makes the next refresh fetch fresh rows for the current
                ' filters.
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

        Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                ' Resets the spawn parameters along with the controls. Active-only and not-system
                ' are restored to True, and the text and role filters are emptied.
                _cfg.SpawnParameters = New SpawnParameters()
                .DBSearchTextFilterTextBox.Value = Nothing
                .UserRoleIDFilterComboBox.SelectedValue = Nothing
                .IsCompositeActiveFilterCheckBox.IsChecked = True
                .IsNotSystemFilter = True
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        Public Sub CollapseFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' After collapsing, focus moves to the first child of the content panel. The CType
            ' calls throw if that panel is not a TableLayoutPanel, and Item(0) throws if it has no
            ' controls.
            _cfg.SelectNextControl(CType(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), System.Windows.Forms.TableLayoutPanel).Controls.Item(0), System.Windows.Forms.Control), True)
        End Sub

        Public Sub ExpandFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            ' Expanding returns focus to the first filter control, which is the reverse of the
            ' collapse path.
            _cfg.SelectFirstFilter()
        End Sub
#End Region '/Screen Events

#Region "Control Events"
        Public Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' Only the modal permission of the Filter button follows filter validity;
                    ' other permission layers are left as they are.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    ' Clearing the cache here makes RefreshState see no grid data, so export is
                    ' disabled until Filter is pressed again.
                    Grid_DATA.CacheItem = Nothing
                    ' Before initialisation, the flag and content visibility are left alone, so
                    ' filters set during screen setup do not hide the content.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    ' RefreshState has its own error handling, but a failure it reports is still
                    ' caught by this handler's Finally, because the abort flag remains set.
                    RefreshState()
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(Common.DAL.Constants.Enums.ErrorType.ScreenCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        Public Sub UserRoleIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' Same steps as the search-text handler: validate the filters, drop the cache,
                    ' hide results that are now stale, and recompute state.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(Common.DAL.Constants.Enums.ErrorType.ScreenCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        Public Sub IsCompositeActiveFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' Same steps as the search-text handler, triggered by toggling the active
                    ' filter.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(Common.DAL.Constants.Enums.ErrorType.ScreenCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region '/Control Events

#Region "Validations and Actions"
        Protected Function GetState() As State
            With _cfg.Fields
                ' HasNoGridData is True when the cache is Nothing or its data is empty. For
                ' example, a cache holding zero rows still counts as no data.
                Return New State( _
                    Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data) _
                )
            End With
        End Function

        Public Sub RefreshState()

            Try
                With _cfg.Fields
                    _currentState = GetState()
                    ' ResetState runs before any StatePermissionType is set, so a Disabled left
                    ' over from a previous call does not stick once data arrives.
                    ' ApplyPermissionType then has to run for the change to take effect.
                    .GridTab.ControlPermissions.ResetState()

                    'Toolbar
                    .ExportReportButton.ControlPermissions.ResetState()
                    If _currentState.HasNoGridData Then
                        .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If
                    .ExportReportButton.ControlPermissions.ApplyPermissionType()

                    .GridTab.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(Common.DAL.Constants.Enums.ErrorType.ScreenCriticalError, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Friend Sub Grid_ResetPasswordButton_Action(ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                ' Nothing happens unless the user confirms. The prompt shows the row's display
                ' name.
                If MessageBoxHelper.ShowYesNo(String.Format("Are you sure you want to reset the password for User '{0}'?", row(Fields.Grid_Columns.DisplayName))) = DialogResult.Yes Then
                    Dim r As ProcResult = RENNONOR.DataLayer.DBUser_PasswordResetRequest.Execute(row(Fields.Grid_Columns.DBUserID))
                    If Not r.Success Then
                        MessageBoxHelper.ShowOK(r.UserErrorMessage)
                        ' Every failure message is shown, but only failures that are not
                        ' validation failures are logged, and the list is not refreshed.
                        If r.IsNotValidation Then MainForm.LogScreenProcResultError(r)
                        Return
                    End If
                    ' The confirmation text depends on the row's IsWebUser value. In VB, CBool of
                    ' Nothing is False, so an empty cell gets the temporary-password message.
                    If CBool(row(Fields.Grid_Columns.IsWebUser)) Then
                        MessageBoxHelper.ShowOK( _
                            String.Format("The Password Reset Request has been added to the queue.{0}{1}The User will receive an email containing instructions on how to reset their password.", vbCrLf, vbCrLf) _
                        )
                    Else
                        MessageBoxHelper.ShowOK( _
                            String.Format("The Password Reset Request has been added to the queue.{0}{1}The User will receive an email containing their username and a temporary password. They will be required to change their password on first login.", vbCrLf, vbCrLf) _
                        )
                    End If
                    ' The list reloads only after a successful request.
                    _cfg.Refresh()
                End If
            End With
        End Sub
#End Region  '/Validations And Actions

    End Class
End Namespace
