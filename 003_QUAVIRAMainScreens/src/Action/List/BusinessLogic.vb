' Event handlers and state logic for a list screen of action and contact-log records, which can be
' filtered by client, supplier, action filter, action-by user, account manager and search text.
' Everything runs through the Configuration passed to the constructor, which holds the field
' controls, the data binder, the spawn parameters and the abort flags. Filter controls mark the
' results stale and switch the filter button on or off. The filter and clear buttons rebuild the
' grid through Refresh. Add and edit buttons open editor dialogs or detail screens, and
' RefreshState enables the two add buttons according to which of the client and supplier filters
' is set.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Layout.Screens

Namespace Action.List
Public Class BusinessLogic

    ''' <summary>
    ''' Screen configuration shared by every handler; all control access, refreshes and error
    ''' reporting go through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Snapshot from the last RefreshState call; it stays Nothing until RefreshState first runs.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' Read-only view of the snapshot that RefreshState took most recently.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    ''' <summary>
    ''' Keeps the configuration; no controls are touched until an event arrives.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Opens the client contact-log editor as a dialog, pre-filled with the client ID held by the
    ''' filter.
    ''' </summary>
    Public Sub ADDCONTACTLOG_CLIENTBUTTON_Click(sender As Object,
                                                e As EventArgs)

        With _cfg.Fields
            Dim ScreenResult As ScreenResult

            ScreenResult = App.MainForm.OpenDialog(
                GetType(ContactLog_Client.Editor.Configuration),
                New ContactLog_Client.Editor.SpawnParameters() With {
                    .ClientID = _cfg.Fields.ClientID
                 })

            ' The list reloads when the dialog was not cancelled, and also after a cancel if the
            ' dialog reports row-version validation. For example, Cancel with
            ' HasRowVersionValidation True still refreshes; Cancel with it False does not.
            If ScreenResult.Result <> DialogResult.Cancel OrElse
               ScreenResult.HasRowVersionValidation Then
                _cfg.Refresh()
            End If

            ' After any cancel, focus goes back to the first filter, including a cancel that also
            ' refreshed.
            If ScreenResult.Result = DialogResult.Cancel Then
                _cfg.SelectFirstFilter()
            End If

        End With

    End Sub

    ''' <summary>
    ''' Supplier twin of the client handler above: same refresh and focus rules, but it opens the
    ''' supplier editor with the SupplierID filter.
    ''' </summary>
    Public Sub ADDCONTACTLOG_SUPPLIERBUTTON_Click(sender As Object,
                                              e As EventArgs)

        With _cfg.Fields
            Dim ScreenResult As ScreenResult

            ScreenResult = App.MainForm.OpenDialog(
                GetType(ContactLog_Supplier.Editor.Configuration),
                New ContactLog_Supplier.Editor.SpawnParameters() With {
                    .SupplierID = _cfg.Fields.SupplierID
                 })

            If ScreenResult.Result <> DialogResult.Cancel OrElse
                ScreenResult.HasRowVersionValidation Then
                _cfg.Refresh()
            End If

            If ScreenResult.Result = DialogResult.Cancel Then
                _cfg.SelectFirstFilter()
            End If

        End With

    End Sub

    ''' <summary>
    ''' Screen keyboard shortcuts. Keys with no matching branch fall through and do nothing here.
    ''' Exit Sub inside the Try still runs the Finally block, so an abort flag already raised is
    ''' reported on every path.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg
                ' F11 and Alt+C are taken here and nothing more happens. Comparison binds tighter
                ' than And, so this reads as Alt And (KeyCode = C).
                If e.KeyCode = Keys.F11 Then
                    Exit Sub

                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    Exit Sub

                ElseIf e.KeyCode = Keys.F4 Then
                    ' A zero-width expanded-filter column means the panel is collapsed, so F4
                    ' highlights the expand button; at any other width it highlights the collapse
                    ' button.
                    If App.MainForm.ScreenDock.
                        GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).
                        Width = 0 Then

                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    Exit Sub

                ElseIf e.Alt And e.KeyCode = Keys.F Then
                    ' Alt+F presses the filter button only while its current permission is
                    ' Enabled. It is selected first so focus sits on it, then its click handler
                    ' runs with no sender or arguments.
                    If _cfg.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                        _cfg.Fields.FilterPanelFilterButton.Select()
                        _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub

                ElseIf e.Alt And e.KeyCode = Keys.L Then
                    ' Alt+L does the same for the clear button, calling ClearFilterButton_Click
                    ' under the same permission check.
                    If _cfg.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                        _cfg.Fields.FilterPanelClearButton.Select()
                        _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub


                End If
            End With
        Catch ex As Common.Structures.ScreenDataException
            ' A screen data exception passes its own error type, message, parameter text and user
            ' message on to the abort.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            ' Any other exception becomes an Unexpected abort that carries the exception itself.
            _cfg.SetAbortAndClose(ErrorType.Unexpected, Nothing, ex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Loads the grid tab. The grid is initialised once, on the first call that finds it not yet
    ''' initialised.
    ''' </summary>
    Public Sub RefreshGrids_GridTab _
        (sender As Object,
         e As EventArgs)

        If Not _cfg.Fields.Grid.IsInitialised Then
            _cfg.Fields.Grid.Initialise()
        End If

        ' Data is rebuilt only when the screen has not finished initialising, the grid is dirty,
        ' or the Grid_DATA cache is invalid. If none of these holds, the grid keeps its current
        ' rows and permissions.
        If Not _cfg.IsInitialised OrElse _
            _cfg.Fields.Grid.IsDirty OrElse _
            Not Grid_DATA.IsValid Then

            _cfg.DataBinder.Refresh_Grid()
            With _cfg.Fields.Grid
                ' After a rebuild the grid's dependency permission is set to Enabled.
                .ControlPermissions.DependencyPermissionType =
                    Security.PermissionType.Enabled
            End With
        End If

    End Sub

    ''' <summary>
    ''' Dispatches the grid's row buttons by name. A name matching no case is ignored. Each case
    ''' needs a ContactLogID on the row, so a row without one does nothing.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object,
                                buttonName As String,
                                row As Controls.Grids.GridRow)

        With _cfg.Fields

            Select Case buttonName
                Case "GRID_EDITCONTACTLOG_CLIENTBUTTON"
                    If row.Value(Fields.Grid_Columns.ContactLogID) IsNot Nothing Then
                        Dim ScreenResult As ScreenResult

                        ScreenResult = App.MainForm.OpenDialog _
                               (GetType(ContactLog_Client.Editor.Configuration),
                                New ContactLog_Client.Editor.SpawnParameters() With {
                                    .ContactLogID = row.Value(Fields.Grid_Columns.ContactLogID)
                                })

                        ' Same refresh rule as the add buttons, but a cancel here does not move
                        ' focus to the filters.
                        If ScreenResult.Result <> DialogResult.Cancel OrElse
                           ScreenResult.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If
                    End If

                Case "GRID_EDITCONTACTLOG_SUPPLIERBUTTON"
                    If row.Value(Fields.Grid_Columns.ContactLogID) IsNot Nothing Then
                        Dim ScreenResult As ScreenResult

                        ScreenResult = App.MainForm.OpenDialog _
                               (GetType(ContactLog_Supplier.Editor.Configuration),
                                New ContactLog_Supplier.Editor.SpawnParameters() With {
                                    .ContactLogID = row.Value(Fields.Grid_Columns.ContactLogID)
                                })

                        If ScreenResult.Result <> DialogResult.Cancel OrElse
                           ScreenResult.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If
                    End If

                ' The client and supplier detail screens open through OpenScreen with False as the
                ' last argument rather than as dialogs, so no result is read and the list is not
                ' refreshed.
                Case "GRID_EDITCLIENTBUTTON"
                    If row.Value(Fields.Grid_Columns.ContactLogID) IsNot Nothing Then
                        App.MainForm.OpenScreen _
                               (GetType(Client.Details.Configuration),
                                New Client.Details.SpawnParameters() With {
                                    .ClientID = row.Value(Fields.Grid_Columns.ClientID)
                                }, False)
                    End If

                Case "GRID_EDITSUPPLIERBUTTON"
                    If row.Value(Fields.Grid_Columns.ContactLogID) IsNot Nothing Then
                        App.MainForm.OpenScreen _
                               (GetType(Supplier.Details.Configuration),
                                New Supplier.Details.SpawnParameters() With {
                                    .SupplierID = row.Value(Fields.Grid_Columns.SupplierID)
                                }, False)
                    End If

            End Select

        End With

    End Sub

    ''' <summary>
    ''' Double-clicking a row runs the edit action that fits the row's client or supplier flag,
    ''' under the permissions of the first two drop-down menu items.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object,
                               row As Controls.Grids.GridRow)

        With _cfg.Fields
            ' AndAlso binds tighter than OrElse, so menu item 0 qualifies when it is Enabled, or
            ' when it is Configured and is neither a data action nor modal. The row's IsClient
            ' value must also be true. For example, a Configured non-modal, non-data item on a
            ' client row opens the client contact-log editor.
            If (Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled _
                        OrElse Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = Security.PermissionType.Configured _
                            AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction _
                            AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal) _
                    AndAlso row.Value(Fields.Grid_Columns.IsClient) Then
                Grid_ButtonClick(sender, "GRID_EDITCONTACTLOG_CLIENTBUTTON", row)
            End If

            ' Menu item 1 gets the same test against IsSupplier and leads to the supplier editor.
            ' Both checks run independently, so a row flagged as both client and supplier opens
            ' both editors in turn.
            If (Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled _
                        OrElse Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.CurrentPermissionType = Security.PermissionType.Configured _
                            AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).IsDataAction _
                            AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.IsModal) _
                    AndAlso row.Value(Fields.Grid_Columns.IsSupplier) Then
                Grid_ButtonClick(sender, "GRID_EDITCONTACTLOG_SUPPLIERBUTTON", row)
            End If

        End With

    End Sub

    ''' <summary>
    ''' Applies the filters. The Grid_DATA cache is cleared so the refresh cannot reuse old rows.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object,
                                  e As EventArgs)

        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            ' The flag is raised before Refresh runs; any later filter edit on an initialised
            ' screen lowers it again.
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()

        End With

    End Sub

    ''' <summary>
    ''' Resets every filter to its starting value and reloads.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object,
                                       e As EventArgs)

        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing

            ' Fresh spawn parameters replace the ones the screen was opened with, so preset values
            ' passed in at launch are dropped as well.
            _cfg.SpawnParameters = New SpawnParameters()

            ' The action filter goes back to 2, not to empty as the other filters do.
            .ActionFilterIDFilterComboBox.SelectedValue = 2
            .DBSearchTextFilterTextBox.Value = Nothing
            .ActionByUIDFilterComboBox.SelectedValue = Nothing
            .AccountManagerUIDFilterComboBox.SelectedValue = Nothing
            ' Each ID and its selector text are cleared together, so the stored ID never outlives
            ' its displayed name.
            .ClientID = Nothing
            .ClientIDFilterSelector.Value = Nothing
            .SupplierID = Nothing
            .SupplierIDFilterSelector.Value = Nothing
            ' The flag is lowered before Refresh, unlike FilterButton_Click, which raises it.
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()

        End With

    End Sub

    ''' <summary>
    ''' Collapses the filter panel, then moves focus forward from the first control in the content
    ''' panel so keyboard input does not stay in the hidden filters.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object,
                      e As EventArgs)

        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)

    End Sub

    ''' <summary>
    ''' Expands the filter panel and puts focus on the first filter.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object,
                         e As EventArgs)

        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()

    End Sub

    ''' <summary>
    ''' Opens the client selector with no preselected client. On any result other than Cancel, the
    ''' chosen ID is stored in the fields and its name is shown in the selector box; a cancel leaves
    ''' the old filter as it was.
    ''' </summary>
    Public Sub ClientIDFilterSelector_Button_Click(sender As Object,
                                       e As EventArgs)

        With _cfg.Fields
            Dim ScreenResult As ScreenResult

            ScreenResult = App.MainForm.OpenDialog _
                    (GetType(Client.Selector.Configuration),
                     New Client.Selector.SpawnParameters() With {
                        .ClientID = Nothing
                     })

            If ScreenResult.Result <> DialogResult.Cancel Then
                .ClientID = DirectCast(ScreenResult.Fields, Client.Selector.Fields).ClientID
                .ClientIDFilterSelector.Value = DirectCast(ScreenResult.Fields, Client.Selector.Fields).ClientName
            End If

        End With

    End Sub

    ''' <summary>
    ''' Supplier version of the selector handler, storing SupplierID and SupplierName.
    ''' </summary>
    Public Sub SupplierIDFilterSelector_Button_Click(sender As Object,
                                       e As EventArgs)

        With _cfg.Fields
            Dim ScreenResult As ScreenResult

            ScreenResult = App.MainForm.OpenDialog _
                    (GetType(Supplier.Selector.Configuration),
                     New Supplier.Selector.SpawnParameters() With {
                        .SupplierID = Nothing
                     })

            If ScreenResult.Result <> DialogResult.Cancel Then
                .SupplierID = DirectCast(ScreenResult.Fields, Supplier.Selector.Fields).SupplierID
                .SupplierIDFilterSelector.Value = DirectCast(ScreenResult.Fields, Supplier.Selector.Fields).SupplierName
            End If

        End With

    End Sub

    ''' <summary>
    ''' Runs when the action filter changes. The filter button's modal permission follows
    ''' Filters_IsValid, so it is disabled while the filter combination is invalid.
    ''' </summary>
    Public Sub ActionFilterIDFilterComboBox_SelectedValueChanged( _
      sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If

                ' Clearing the cache makes the next refresh query again using the new filter
                ' value.
                Grid_DATA.CacheItem = Nothing

                ' Once the screen is initialised, a change hides the results and lowers the flag,
                ' so rows from old filters are not shown as current. Changes made before
                ' initialisation leave both untouched.
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorType.Unexpected, Nothing, ex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same validate, drop-cache and hide sequence as the action filter, run on every text change.
    ''' </summary>
    Public Sub DBSearchTextFilterTextBox_TextChanged( _
      sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorType.Unexpected, Nothing, ex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same sequence for the action-by user filter.
    ''' </summary>
    Public Sub ActionByUIDFilterComboBox_SelectedValueChanged( _
      sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorType.Unexpected, Nothing, ex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same sequence for the account manager filter.
    ''' </summary>
    Public Sub AccountManagerUIDFilterComboBox_SelectedValueChanged( _
      sender As Object, e As EventArgs)

        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorType.Unexpected, Nothing, ex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same sequence for the client selector, with two extra steps: the client and supplier filters
    ''' are kept mutually exclusive, and the add buttons are re-evaluated.
    ''' </summary>
    Public Sub ClientIDFilterSelector_TextChanged( _
        sender As Object,
        e As EventArgs)

        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If

                ' clear other filter value
                If .ClientID IsNot Nothing Then
                    ' When a client is set, the supplier filter is wiped. If that clears a
                    ' selector that raises its own change handler, that handler finds SupplierID
                    ' already Nothing and does not clear the client in return.
                    .SupplierID = Nothing
                    .SupplierIDFilterSelector.Value = Nothing
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' Runs after the clearing, so the add buttons reflect the IDs left behind. For
                ' example, choosing a client while a supplier was selected leaves only ClientID
                ' set: the supplier add button is disabled and the client add button is not.
                RefreshState()

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorType.Unexpected, Nothing, ex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Mirror of the client handler: a set SupplierID clears the client filter, and then the add
    ''' buttons are re-evaluated.
    ''' </summary>
    Public Sub SupplierIDFilterSelector_TextChanged( _
        sender As Object,
        e As EventArgs)

        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If

                ' clear other filter value
                If .SupplierID IsNot Nothing Then
                    .ClientID = Nothing
                    .ClientIDFilterSelector.Value = Nothing
                End If

                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ErrorType.Unexpected, Nothing, ex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Builds a snapshot from whether each of the ClientID and SupplierID fields is still Nothing;
    ''' each flag is True when that ID is unset.
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields
            Return New State(.ClientID Is Nothing, .SupplierID Is Nothing)
        End With

    End Function

    ''' <summary>
    ''' Recomputes the state permissions of the grid tab and both add buttons from the current
    ''' filter IDs.
    ''' </summary>
    Public Sub RefreshState()

        Try

            With _cfg.Fields
                ' obtain current form state
                _currentState = GetState()

                ' All three are reset before any decision and applied only after both checks. A
                ' Disabled set by an earlier call therefore counts only if this call sets it
                ' again.
                .GridTab.ControlPermissions.ResetState()
                .AddContactLog_ClientButton.ControlPermissions.ResetState()
                .AddContactLog_SupplierButton.ControlPermissions.ResetState()

                ' An add button is disabled while its matching ID filter is empty, because the add
                ' handlers pass that ID to the editor. With both IDs Nothing, as after a clear,
                ' both buttons are disabled.
                If Me.CurrentState.HasNoClientIDFilter Then
                    .AddContactLog_ClientButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If

                If Me.CurrentState.HasNoSupplierIDFilter Then
                    .AddContactLog_SupplierButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
                End If

                .AddContactLog_ClientButton.ControlPermissions.ApplyPermissionType()
                .AddContactLog_SupplierButton.ControlPermissions.ApplyPermissionType()
                ' The grid tab is reset and applied with no state change of its own.
                .GridTab.ControlPermissions.ApplyPermissionType()
            End With
        Catch Ex As Common.Structures.ScreenDataException
            ' Same error reporting as the other handlers: details from a screen data exception,
            ' Unexpected for anything else.
            _cfg.SetAbortAndClose(Ex.ErrorType, Ex.Message, Nothing, Ex.ParameterText, Ex.UserErrorMessage)

        Catch Ex As Exception
            _cfg.SetAbortAndClose(ErrorType.Unexpected, Nothing, Ex)

        Finally
            ' Shown after any failure in this method, or when the abort flag was already set
            ' before it ran.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub


End Class
End Namespace
