' Handles the user events of the supplier invoice balance list screen: keyboard shortcuts, opening
' a supplier from the grid, and the filter panel's buttons and value changes. Every handler works
' through the shared Configuration held in _cfg, which supplies the controls, the DataBinder and
' the screen flags IsInitialised and IsFilterButtonClicked. Editing any filter drops the Grid_DATA
' cache, clears IsFilterButtonClicked and hides the content panel, so results reappear only after
' the Filter button validates the dates and calls Refresh. Handlers that catch errors record them
' with SetAbortAndClose, and their Finally block raises a screen critical error whenever the abort
' flag is set.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Commands
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Structures
Imports Telerik.WinControls.UI

Namespace SupplierInvoice_Balance.List

    Public Class BusinessLogic

        ''' <summary>
        ''' Set once by the constructor and read by every handler; the controls, data binder and
        ''' screen state all come from this one object.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#Region "Form Methods"

        ''' <summary>
        ''' Returns early for F11 and Alt+C so the base form handles them. Alt+F and Alt+L act only
        ''' when the matching button's current permission is Enabled, then call the same click
        ''' handler the button uses.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F11 Then Return 'control will be handled by BaseForm
                    If (e.Alt And e.KeyCode = Keys.C) Then Return 'Control will be handled by BaseForm

                    If e.KeyCode = Keys.F4 Then
                        ' A width of zero means the expanded filter panel is collapsed, so F4
                        ' highlights the expand button; any other width highlights the collapse
                        ' button.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.F Then
                        With _cfg.Fields.FilterPanelFilterButton
                            If .ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                                .Select()
                                ' Nothing is passed for sender and args because FilterButton_Click
                                ' uses neither.
                                _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
                            End If
                        End With
                    ElseIf e.Alt And e.KeyCode = Keys.L Then
                        With _cfg.Fields.FilterPanelClearButton
                            If .ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                                .Select()
                                _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                            End If
                        End With
                    End If
                End With
            Catch ex As ScreenDataException
                ' The exception's own error type and messages are passed on, so the screen can
                ' report the specific data problem.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception is recorded with a fixed error code and the exception itself
                ' instead of a message.
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                ' Runs on success and after either catch, so the screen is taken down whenever the
                ' abort flag is set when the handler ends.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "GRID_Tab"

        ''' <summary>
        ''' Initialises the grid on first use, then reloads only when needed: before the
        ''' configuration is initialised, or while the grid is dirty, or once Grid_DATA is no longer
        ''' valid. For example, an initialised screen with a clean grid and valid data returns
        ''' without touching the data binder.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            If (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) AndAlso Grid_DATA.IsValid Then Exit Sub

            ' After a reload the grid's dependency permission goes back to Enabled, so a
            ' restriction set earlier does not carry over to the new rows.
            _cfg.DataBinder.Refresh_Grid()
            'Must be reset to default value when refreshing the grid
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
        End Sub

#Region "Grid Methods and Events"

        ''' <summary>
        ''' Only the edit button's name is handled; any other button name falls through the Select
        ''' and does nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case .Grid_Columns.EditSupplierInvoice_BalanceButton.Name
                        ' A row without a SupplierID is ignored, so the details screen is never
                        ' opened without a supplier to show.
                        If row.Value(.Grid_Columns.SupplierID) Is Nothing Then Return
                        ' Opens the details screen, passing the row's SupplierID through its
                        ' SpawnParameters.
                        App.MainForm.OpenScreen(GetType(SupplierInvoice_Balance.Details.Configuration), New SupplierInvoice_Balance.Details.SpawnParameters() With {.SupplierID = row.Value(Fields.Grid_Columns.SupplierID)})

                End Select
            End With
        End Sub

        ''' <summary>
        ''' A double-click acts like pressing the edit button, but only when that button is Enabled,
        ''' or is Checked while being neither a data action nor modal; in every other state it is
        ''' ignored.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
            With _cfg.Fields
                If (.Grid_Columns.EditSupplierInvoice_BalanceButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled OrElse (.Grid_Columns.EditSupplierInvoice_BalanceButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Checked AndAlso Not .Grid_Columns.EditSupplierInvoice_BalanceButton.IsDataAction AndAlso Not .Grid_Columns.EditSupplierInvoice_BalanceButton.ControlPermissions.IsModal)) Then Me.Grid_ButtonClick(sender, .Grid_Columns.EditSupplierInvoice_BalanceButton.Name, row)
            End With
        End Sub

#End Region

#End Region

#Region "Filter events"

        ''' <summary>
        ''' Checks the date range before loading. For example, From 10/03 with To 05/03 shows the
        ''' message and returns, leaving the cache and the grid as they were.
        ''' </summary>
        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                'Validate Last Unallocated PO Date
                Dim validationMessages As New List(Of String)
                If (_cfg.Fields.LastUnallocatedPurchaseOrderDateFromFilterDatePicker.Value > _cfg.Fields.LastUnallocatedPurchaseOrderDateToFilterDatePicker.Value) Then
                    validationMessages.Add("'Last Unallocated PO Date From' cannot be after 'Last Unallocated PO Date To'")
                End If
                If validationMessages.Count > 0 Then
                    ' All collected messages are shown together, one per line, in a single dialog.
                    MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationMessages.ToArray))
                    Exit Sub
                End If

                ' The cache is dropped and the flag raised before Refresh is called, so the
                ' refresh runs with both already in place.
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Puts every filter back to its default: a new SpawnParameters, empty search text,
        ''' supplier type and dates, Active checked and IsNotReconcilledFilter on.
        ''' IsFilterButtonClicked is then cleared before Refresh is called.
        ''' </summary>
        Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                _cfg.SpawnParameters = New SpawnParameters

                .DBSearchTextFilterTextBox.Value = Nothing
                .SupplierTypeIDFilterComboBox.SelectedValue = Nothing
                .LastUnallocatedPurchaseOrderDateFromFilterDatePicker.Value = Nothing
                .LastUnallocatedPurchaseOrderDateToFilterDatePicker.Value = Nothing
                .IsActiveFilterCheckBox.IsChecked = True
                .IsNotReconcilledFilter = True

                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' After collapsing the panel, focus moves on from the first control of the content panel,
        ''' which is cast to a TableLayoutPanel to reach its controls.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
        End Sub

        ''' <summary>
        ''' After the panel opens, focus goes to the first filter so the user can type at once.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' The Filter button's modal permission follows DataBinder.Filters_IsValid, so an invalid
        ''' filter set cannot be submitted. Once the screen is initialised, the flag is cleared and
        ''' the content hidden because the shown rows no longer match the filters; during
        ''' initialisation the content panel is left alone.
        ''' </summary>
        Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If
                    ' The cache is dropped so the next load cannot reuse results from the old
                    ' filter values.
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Follows the same pattern as the search text handler, applied to a change of supplier
        ''' type.
        ''' </summary>
        Public Sub SupplierTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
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
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' The same pattern for the From date. The From/To order is not checked here; that happens
        ''' only when Filter is clicked.
        ''' </summary>
        Public Sub LastUnallocatedPurchaseOrderDateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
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
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' The same pattern for the To date; like the From date handler, it leaves the range check
        ''' to FilterButton_Click.
        ''' </summary>
        Public Sub LastUnallocatedPurchaseOrderDateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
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
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' The same pattern for the active check box, so toggling it also hides the results until
        ''' Filter is clicked again.
        ''' </summary>
        Public Sub IsActiveFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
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
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Clears a From date that lies outside the picker's MinValue or MaxValue and says which
        ''' bound it broke, formatted as dd/MM/yyyy. For example, with MinValue 01/01/2000 a value
        ''' of 15/06/1999 shows the "cannot be before 01/01/2000" message and empties the picker.
        ''' The second check tests for Nothing again because the first may have just cleared the
        ''' value.
        ''' </summary>
        Public Sub LastUnallocatedPurchaseOrderDateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                If .LastUnallocatedPurchaseOrderDateFromFilterDatePicker.Value IsNot Nothing AndAlso .LastUnallocatedPurchaseOrderDateFromFilterDatePicker.Value < .LastUnallocatedPurchaseOrderDateFromFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Last Unallocated PO Date From' cannot be before {0:dd/MM/yyyy}", .LastUnallocatedPurchaseOrderDateFromFilterDatePicker.MinValue))
                    .LastUnallocatedPurchaseOrderDateFromFilterDatePicker.Value = Nothing
                End If
                If .LastUnallocatedPurchaseOrderDateFromFilterDatePicker.Value IsNot Nothing AndAlso .LastUnallocatedPurchaseOrderDateFromFilterDatePicker.Value > .LastUnallocatedPurchaseOrderDateFromFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Last Unallocated PO Date From' cannot be after {0:dd/MM/yyyy}", .LastUnallocatedPurchaseOrderDateFromFilterDatePicker.MaxValue))
                    .LastUnallocatedPurchaseOrderDateFromFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Applies the same bound checks to the To date, using that picker's own MinValue and
        ''' MaxValue and naming 'Last Unallocated PO Date To' in the message.
        ''' </summary>
        Public Sub LastUnallocatedPurchaseOrderDateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                If .LastUnallocatedPurchaseOrderDateToFilterDatePicker.Value IsNot Nothing AndAlso .LastUnallocatedPurchaseOrderDateToFilterDatePicker.Value < .LastUnallocatedPurchaseOrderDateToFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Last Unallocated PO Date To' cannot be before {0:dd/MM/yyyy}", .LastUnallocatedPurchaseOrderDateToFilterDatePicker.MinValue))
                    .LastUnallocatedPurchaseOrderDateToFilterDatePicker.Value = Nothing
                End If
                ' This test for Nothing skips the upper-bound check once the lower-bound check
                ' above has cleared the value.
                If .LastUnallocatedPurchaseOrderDateToFilterDatePicker.Value IsNot Nothing AndAlso .LastUnallocatedPurchaseOrderDateToFilterDatePicker.Value > .LastUnallocatedPurchaseOrderDateToFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Last Unallocated PO Date To' cannot be after {0:dd/MM/yyyy}", .LastUnallocatedPurchaseOrderDateToFilterDatePicker.MaxValue))
                    .LastUnallocatedPurchaseOrderDateToFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub
#End Region

    End Class

End Namespace
