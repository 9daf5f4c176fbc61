' Handles the user actions of a list screen showing sales orders for dispatch, with a filter panel
' above a grid of order rows and child order-line rows. Every handler works through the screen's
' Configuration, using its Fields for controls, its DataBinder for filter validation and grid
' loading, and Refresh for reloading. A filter change never reloads the grid directly: it clears
' Grid_DATA.CacheItem, revalidates the filters and hides the content panel, and the grid is
' reloaded only when Filter is pressed. Typing an Order No makes it a super filter: the other
' filters are saved, cleared and locked until the box is emptied, when the saved values are put
' back. Grid buttons and double-clicks open editors by button name, and a dialog that was not
' cancelled, or that reports row-version validation, triggers a refresh.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.Grids
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Helpers

Namespace SalesOrder_Dispatch.List
    ''' <summary>
    ''' Holds no grid data of its own; apart from the Configuration it keeps only the Order No
    ''' super-filter flag and the filter values saved while that filter is active.
    ''' </summary>
    Public Class BusinessLogic
#Region " Declarations "

        ''' <summary>
        ''' The screen's Configuration, given to the constructor; every handler reaches controls,
        ''' the DataBinder, refresh and abort state through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region
        ''' <summary>
        ''' True from the change that first puts a value in the Order No box until a change leaves
        ''' it empty again, or until ResetSuperFilterValues runs. It ensures the other filters are
        ''' saved only once on entering super-filter mode.
        ''' </summary>
        Private _isSalesOrderNoSuperFilterActive As Boolean
        ''' <summary>
        ''' Filter values saved when the Order No super filter starts, and put back when the box is
        ''' emptied; ResetSuperFilterValues sets them all to Nothing.
        ''' </summary>
        Private _DeliveryLocationIDLockValue As Integer?
        Private _FilterSaleLocationIDLockValue As Integer?
        Private _DeliveryMethodIDLockValue As Integer?
        Private _ClientIDLockValue As Integer?
        Private _ScheduledFromDateLockValue As DateTime?
        Private _ScheduledToDateLockValue As DateTime?
#Region " Constructor "

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region


        ''' <summary>
        ''' Keyboard shortcuts for the filter panel: F4 highlights whichever expand or collapse
        ''' button applies, Alt+F runs Filter and Alt+L runs Clear, each only when the button's
        ''' permission is ActionAllow. F11 and Alt+C are left for other handlers.
        ''' </summary>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

            Try
                With _cfg

                    If e.KeyCode = Keys.F11 Then Exit Sub
                    If e.Alt And e.KeyCode = Keys.C Then Exit Sub

                    If e.KeyCode = Keys.F4 Then
                        ' A width of 0 for the expanded filter panel column means the panel is
                        ' collapsed, so the expand button is highlighted; any other width
                        ' highlights the collapse button.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub
                    End If

                    If e.Alt And e.KeyCode = Keys.F Then
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.ActionAllow Then

                            ' Moving focus to the button first takes it off any filter control, so
                            ' that control's Leave handler, such as the range checks below, runs
                            ' before the filter values are read.
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)

                        End If
                        Exit Sub

                    ElseIf e.Alt And e.KeyCode = Keys.L Then
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.ActionAllow Then

                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)

                        End If
                        Exit Sub
                    End If

                End With

            Catch ex1 As QUAVIRA.Common.Structures.ScreenDataException
                ' A ScreenDataException keeps its own error type, parameter text and user message;
                ' any other exception is reported as a generic exception.
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Checked in Finally, so a critical screen error is raised whenever the abort flag
                ' is set after either catch.
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#Region " Refresh Grids "

        ''' <summary>
        ''' Prepares the grid tab. The grid is initialised on first use and then reloaded through
        ''' the DataBinder only if the screen is not yet initialised, the grid is dirty or the
        ''' cached grid data is no longer valid. Otherwise the data already shown is kept.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As System.EventArgs)

            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_Grid()
                ' Set only after a reload, so the grid's dependency permission becomes ActionAllow
                ' once data has been bound.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.ActionAllow

            End If

        End Sub

#End Region

#Region " Grid Button Click "

        ''' <summary>
        ''' Dispatches grid button clicks by name. The names must match the strings passed by the
        ''' double-click handlers below, which reuse this method. Each case returns at once when the
        ''' row has no ID.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

            With _cfg.Fields
                Select Case buttonName

                    Case "GRID_EDITSALESORDERBUTTON"
                        If row.Value(Fields.Grid_Columns.SalesOrderID) Is Nothing Then Exit Sub

                        ' The full sales order details open as a screen rather than a dialog, so
                        ' this list is not refreshed afterwards.
                        App.MainForm.OpenScreen(GetType(QUAVIRA.Main.Screens.SalesOrder.Details.Configuration), New QUAVIRA.Main.Screens.SalesOrder.Details.SpawnParameters() With {.SalesOrderID = row.Value(Fields.Grid_Columns.SalesOrderID)}, False)

                    Case "GRID_EDITSALESORDER_DISPATCHBUTTON"
                        If row.Value(Fields.Grid_Columns.SalesOrderID) Is Nothing Then Exit Sub

                        Dim result = App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.SalesOrder_Dispatch.Editor.Configuration), New QUAVIRA.Main.Screens.SalesOrder_Dispatch.Editor.SpawnParameters() With {.SalesOrderID = row.Value(Fields.Grid_Columns.SalesOrderID)})
                        ' Refreshes unless the dialog was cancelled. A cancelled dialog still
                        ' triggers a refresh when it reports row-version validation, so the list
                        ' is reloaded even though no edit was saved.
                        If result.Result <> System.Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()

                    Case "GRID_EDITSALESORDERLINE_DISPATCHBUTTON"
                        ' Child rows are order lines, so this case reads the child column
                        ' SalesOrderLineID rather than the parent SalesOrderID.
                        If row.Value(Fields.Grid_Columns.Child.SalesOrderLineID) Is Nothing Then Exit Sub

                        Dim result = App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.SalesOrderLine_Dispatch.Editor.Configuration), New QUAVIRA.Main.Screens.SalesOrderLine_Dispatch.Editor.SpawnParameters() With {.SalesOrderLineID = row.Value(Fields.Grid_Columns.Child.SalesOrderLineID)})
                        If result.Result <> System.Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()

                End Select
            End With

        End Sub
        ''' <summary>
        ''' A double-click on a parent row runs the dispatch editor only when its button would be
        ''' usable: the permission is ActionAllow, or it is ActionConditional on a button that is
        ''' neither a data action nor modal. Any other permission makes the double-click do nothing.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields
                If Fields.Grid_Columns.EditSalesOrder_DispatchButton.ControlPermissions.CurrentPermissionType = PermissionType.ActionAllow OrElse (Fields.Grid_Columns.EditSalesOrder_DispatchButton.ControlPermissions.CurrentPermissionType = PermissionType.ActionConditional AndAlso Not Fields.Grid_Columns.EditSalesOrder_DispatchButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditSalesOrder_DispatchButton.ControlPermissions.IsModal) Then Grid_ButtonClick(sender, "GRID_EDITSALESORDER_DISPATCHBUTTON", row)
            End With

        End Sub
        ''' <summary>
        ''' Same permission rule as for parent rows, applied to the child row's order-line dispatch
        ''' button.
        ''' </summary>
        Friend Sub Grid_ChildRowDoubleClick(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields
                If Fields.Grid_Columns.Child.EditSalesOrderLine_DispatchButton.ControlPermissions.CurrentPermissionType = PermissionType.ActionAllow OrElse (Fields.Grid_Columns.Child.EditSalesOrderLine_DispatchButton.ControlPermissions.CurrentPermissionType = PermissionType.ActionConditional AndAlso Not Fields.Grid_Columns.Child.EditSalesOrderLine_DispatchButton.IsDataAction AndAlso Not Fields.Grid_Columns.Child.EditSalesOrderLine_DispatchButton.ControlPermissions.IsModal) Then Grid_ButtonClick(sender, "GRID_EDITSALESORDERLINE_DISPATCHBUTTON", row)
            End With

        End Sub

#End Region

#Region " Filter Buttons "

        ''' <summary>
        ''' Validates the date range, then drops the grid cache and refreshes. When validation
        ''' fails, nothing is cleared or reloaded.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As System.EventArgs)

            With _cfg.Fields
                Dim errorMessages As New List(Of String)
                ' For example, From set to 10/05 and To set to 05/05 adds this message, and the
                ' method stops before touching the cache.
                If .ScheduledFromDateFilterDatePicker.Value > .ScheduledToDateFilterDatePicker.Value Then errorMessages.Add("'Dispatch Date From' cannot be after 'Dispatch Date To'")

                If errorMessages.Count > 0 Then
                    ' All messages are joined with new lines and shown in a single box, so further
                    ' checks can be added to the list.
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorMessages))
                    Exit Sub
                End If

                Grid_DATA.CacheItem = Nothing
                ' The flag is set before Refresh so the refresh sees that the user asked for
                ' results; the filter change handlers reset it to False.
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()

            End With

        End Sub
        ''' <summary>
        ''' Restores every filter to its starting state and reloads. The new SpawnParameters drop
        ''' any values the screen was opened with, so they cannot be applied again on refresh.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As System.EventArgs)

            With _cfg.Fields

                Grid_DATA.CacheItem = Nothing
                _cfg.SpawnParameters = New SpawnParameters
                ' The super-filter state is reset before the fields are cleared. If emptying the
                ' Order No box raises its change handler, the restore branch then puts back only
                ' the Nothing values set here, not values saved earlier.
                ResetSuperFilterValues()

                ' The dispatch location is set to a fixed value here, while every other filter is
                ' set to Nothing.
                .DispatchLocationIDFilterComboBox.SelectedValue = 3
                .DeliveryLocationIDFilterComboBox.SelectedValue = Nothing
                .FilterSaleLocationIDFilterComboBox.SelectedValue = Nothing
                .DeliveryMethodIDFilterComboBox.SelectedValue = Nothing
                .ClientID = Nothing
                .ClientIDFilterSelector.Value = Nothing
                .SalesOrderNoFilterTextBox.Value = Nothing
                .ScheduledFromDateFilterDatePicker.Value = Nothing
                .ScheduledToDateFilterDatePicker.Value = Nothing
                ' The dispatch check-out flag goes back to True here rather than being cleared
                ' like the other filters.
                .IsDispatchCheckOutFilter = True
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()

            End With

        End Sub
        ''' <summary>
        ''' After the panel collapses, focus moves to the control after the first child of the
        ''' content panel, so it does not stay on a hidden filter.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As System.EventArgs)

            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)

        End Sub
        ''' <summary>
        ''' After the panel expands, focus moves to the first filter so the user can start typing at
        ''' once.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As System.EventArgs)

            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()

        End Sub

#End Region

#Region " Filter Events "

        ''' <summary>
        ''' Opens the client selector with no preselected client. The ID is stored in .ClientID and
        ''' the client name is shown in the selector box. Cancelling leaves both unchanged.
        ''' </summary>
        Public Sub ClientIDFilterSelector_Button_Click(sender As Object, e As System.EventArgs)

            With _cfg.Fields
                Dim selectResult = App.MainForm.OpenDialog(GetType(QUAVIRA.Main.Screens.Client.Selector.Configuration), New QUAVIRA.Main.Screens.Client.Selector.SpawnParameters() With {.ClientID = Nothing})
                If selectResult.Result <> DialogResult.Cancel Then
                    .ClientID = CType(selectResult.Fields, QUAVIRA.Main.Screens.Client.Selector.Fields).ClientID
                    .ClientIDFilterSelector.Value = CType(selectResult.Fields, QUAVIRA.Main.Screens.Client.Selector.Fields).ClientName
                End If
            End With

        End Sub
        ''' <summary>
        ''' Shared pattern of the filter change handlers: revalidate the filters to allow or deny
        ''' the Filter button, drop the cached grid data, and, once the screen is initialised, mark
        ''' the results as not filtered and hide the content panel until Filter is pressed again.
        ''' </summary>
        Public Sub DispatchLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ActionAllow
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ActionDeny
                    End If

                    Grid_DATA.CacheItem = Nothing

                    ' Skipped before initialisation, so values set while the screen is being built
                    ' do not hide the content panel or reset the filter flag.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With

            Catch ex1 As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub
        ''' <summary>
        ''' Same steps as the dispatch location handler, for the delivery location filter.
        ''' </summary>
        Public Sub DeliveryLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ActionAllow
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ActionDeny
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With

            Catch ex1 As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub
        ''' <summary>
        ''' Same steps as the dispatch location handler, for the sale location filter.
        ''' </summary>
        Public Sub FilterSaleLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ActionAllow
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ActionDeny
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With

            Catch ex1 As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub
        ''' <summary>
        ''' Same steps as the dispatch location handler, for the delivery method filter.
        ''' </summary>
        Public Sub DeliveryMethodIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ActionAllow
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ActionDeny
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With

            Catch ex1 As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub
        ''' <summary>
        ''' Same steps as the dispatch location handler, run when the client selector text changes.
        ''' </summary>
        Public Sub ClientIDFilterSelector_TextChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ActionAllow
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ActionDeny
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With

            Catch ex1 As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub
        ''' <summary>
        ''' Runs the Order No super filter as well as the usual filter change steps. The dispatch
        ''' location filter is not saved, cleared or locked.
        ''' </summary>
        Public Sub SalesOrderNoFilterTextBox_TextChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ActionAllow
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ActionDeny
                    End If

                    ' The restore branch runs on every change that leaves the box empty. It writes
                    ' back whatever the saved values hold and sets every locked control back to
                    ' ActionAllow.
                    If .SalesOrderNoFilterTextBox.Value Is Nothing Then
                        _isSalesOrderNoSuperFilterActive = False
                        .DeliveryLocationIDFilterComboBox.SelectedValue = _DeliveryLocationIDLockValue
                        .FilterSaleLocationIDFilterComboBox.SelectedValue = _FilterSaleLocationIDLockValue
                        .DeliveryMethodIDFilterComboBox.SelectedValue = _DeliveryMethodIDLockValue
                        .ClientID = _ClientIDLockValue
                        .ScheduledFromDateFilterDatePicker.Value = _ScheduledFromDateLockValue
                        .ScheduledToDateFilterDatePicker.Value = _ScheduledToDateLockValue
                        .DeliveryLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = CloudStreet.WinForms.Security.PermissionType.ActionAllow
                        .FilterSaleLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = CloudStreet.WinForms.Security.PermissionType.ActionAllow
                        .DeliveryMethodIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = CloudStreet.WinForms.Security.PermissionType.ActionAllow
                        .ClientIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = CloudStreet.WinForms.Security.PermissionType.ActionAllow
                        .ClientIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = CloudStreet.WinForms.Security.PermissionType.ActionAllow
                        .ScheduledFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = CloudStreet.WinForms.Security.PermissionType.ActionAllow
                        .ScheduledToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = CloudStreet.WinForms.Security.PermissionType.ActionAllow
                    Else
                        ' Saving happens only on the change from empty to non-empty. For example,
                        ' typing "1" then "12" saves and clears the filters on "1". On "12" the
                        ' flag is already True, so the cleared values do not overwrite the saved
                        ' ones. Emptying the box then puts back the values from before "1".
                        If Not _isSalesOrderNoSuperFilterActive Then
                            _isSalesOrderNoSuperFilterActive = True
                            _DeliveryLocationIDLockValue = .DeliveryLocationIDFilterComboBox.SelectedValue
                            _FilterSaleLocationIDLockValue = .FilterSaleLocationIDFilterComboBox.SelectedValue
                            _DeliveryMethodIDLockValue = .DeliveryMethodIDFilterComboBox.SelectedValue
                            _ClientIDLockValue = .ClientID
                            _ScheduledFromDateLockValue = .ScheduledFromDateFilterDatePicker.Value
                            _ScheduledToDateLockValue = .ScheduledToDateFilterDatePicker.Value
                            .DeliveryLocationIDFilterComboBox.SelectedValue = Nothing
                            .FilterSaleLocationIDFilterComboBox.SelectedValue = Nothing
                            .DeliveryMethodIDFilterComboBox.SelectedValue = Nothing
                            .ClientID = Nothing
                            .ScheduledFromDateFilterDatePicker.Value = Nothing
                            .ScheduledToDateFilterDatePicker.Value = Nothing
                            .DeliveryLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = CloudStreet.WinForms.Security.PermissionType.ActionConditional
                            .FilterSaleLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = CloudStreet.WinForms.Security.PermissionType.ActionConditional
                            .DeliveryMethodIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = CloudStreet.WinForms.Security.PermissionType.ActionConditional
                            .ClientIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = CloudStreet.WinForms.Security.PermissionType.ActionConditional
                            ' The client picker button is denied outright, while the other locked
                            ' filters get ActionConditional.
                            .ClientIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = CloudStreet.WinForms.Security.PermissionType.ActionDeny
                            .ScheduledFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = CloudStreet.WinForms.Security.PermissionType.ActionConditional
                            .ScheduledToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = CloudStreet.WinForms.Security.PermissionType.ActionConditional
                        End If
                    End If

                    ' Runs after either branch, both of which can replace .ClientID without going
                    ' through the client selector.
                    _cfg.DataBinder.ClientIDFilterSelector_SetDisplayValue()

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With

            Catch ex1 As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub
        Public Sub ScheduledFromDateFilterDatePicker_ValueChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ActionAllow
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ActionDeny
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With

            Catch ex1 As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub
        Public Sub ScheduledToDateFilterDatePicker_ValueChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ActionAllow
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ActionDeny
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With

            Catch ex1 As QUAVIRA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex1.ErrorType, ex1.Message, Nothing, ex1.ParameterText, ex1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub
        ''' <summary>
        ''' On leaving the box, an Order No outside the control's MinValue and MaxValue is reported
        ''' and cleared. The IsNot Nothing test on the second check stops a second message after the
        ''' first check has cleared the value.
        ''' </summary>
        Public Sub SalesOrderNoFilterTextBox_Leave(sender As Object, e As System.EventArgs)

            With _cfg.Fields
                If .SalesOrderNoFilterTextBox.Value IsNot Nothing AndAlso .SalesOrderNoFilterTextBox.Value < .SalesOrderNoFilterTextBox.MinValue Then
                    ' The run of # placeholders prints the limit as whole digits with no group
                    ' separators.
                    MessageBoxHelper.ShowOK(String.Format("'Order No' cannot be less than {0:#################}", .SalesOrderNoFilterTextBox.MinValue))
                    .SalesOrderNoFilterTextBox.Value = Nothing
                End If
                If .SalesOrderNoFilterTextBox.Value IsNot Nothing AndAlso .SalesOrderNoFilterTextBox.Value > .SalesOrderNoFilterTextBox.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Order No' cannot be greater than {0:#################}", .SalesOrderNoFilterTextBox.MaxValue))
                    .SalesOrderNoFilterTextBox.Value = Nothing
                End If
            End With

        End Sub
        ''' <summary>
        ''' Same range check as the Order No box, against the From date picker's own MinValue and
        ''' MaxValue, with dates shown as dd/MM/yyyy.
        ''' </summary>
        Public Sub ScheduledFromDateFilterDatePicker_Leave(sender As Object, e As System.EventArgs)

            With _cfg.Fields
                If .ScheduledFromDateFilterDatePicker.Value IsNot Nothing AndAlso .ScheduledFromDateFilterDatePicker.Value < .ScheduledFromDateFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Dispatch Date From' cannot be before {0:dd/MM/yyyy}", .ScheduledFromDateFilterDatePicker.MinValue))
                    .ScheduledFromDateFilterDatePicker.Value = Nothing
                End If
                If .ScheduledFromDateFilterDatePicker.Value IsNot Nothing AndAlso .ScheduledFromDateFilterDatePicker.Value > .ScheduledFromDateFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Dispatch Date From' cannot be after {0:dd/MM/yyyy}", .ScheduledFromDateFilterDatePicker.MaxValue))
                    .ScheduledFromDateFilterDatePicker.Value = Nothing
                End If
            End With

        End Sub
        ''' <summary>
        ''' Same range check for the To date picker. The From and To dates are compared with each
        ''' other only when Filter is pressed.
        ''' </summary>
        Public Sub ScheduledToDateFilterDatePicker_Leave(sender As Object, e As System.EventArgs)

            With _cfg.Fields
                If .ScheduledToDateFilterDatePicker.Value IsNot Nothing AndAlso .ScheduledToDateFilterDatePicker.Value < .ScheduledToDateFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Dispatch Date To' cannot be before {0:dd/MM/yyyy}", .ScheduledToDateFilterDatePicker.MinValue))
                    .ScheduledToDateFilterDatePicker.Value = Nothing
                End If
                If .ScheduledToDateFilterDatePicker.Value IsNot Nothing AndAlso .ScheduledToDateFilterDatePicker.Value > .ScheduledToDateFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Dispatch Date To' cannot be after {0:dd/MM/yyyy}", .ScheduledToDateFilterDatePicker.MaxValue))
                    .ScheduledToDateFilterDatePicker.Value = Nothing
                End If
            End With

        End Sub
#End Region

#Region " Super Filter Setup "

        ''' <summary>
        ''' Ends super-filter mode without restoring anything. It clears the flag and all saved
        ''' values and sets each of the seven controls back to ActionAllow, but does not change the
        ''' filter values on screen.
        ''' </summary>
        Friend Sub ResetSuperFilterValues()
            With _cfg.Fields
                _isSalesOrderNoSuperFilterActive = False
                _DeliveryLocationIDLockValue = Nothing
                _FilterSaleLocationIDLockValue = Nothing
                _DeliveryMethodIDLockValue = Nothing
                _ClientIDLockValue = Nothing
                _ScheduledFromDateLockValue = Nothing
                _ScheduledToDateLockValue = Nothing
                .DeliveryLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = CloudStreet.WinForms.Security.PermissionType.ActionAllow
                .FilterSaleLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = CloudStreet.WinForms.Security.PermissionType.ActionAllow
                .DeliveryMethodIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = CloudStreet.WinForms.Security.PermissionType.ActionAllow
                .ClientIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = CloudStreet.WinForms.Security.PermissionType.ActionAllow
                .ClientIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = CloudStreet.WinForms.Security.PermissionType.ActionAllow
                .ScheduledFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = CloudStreet.WinForms.Security.PermissionType.ActionAllow
                .ScheduledToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = CloudStreet.WinForms.Security.PermissionType.ActionAllow
            End With
        End Sub
#End Region

    End Class
End Namespace
