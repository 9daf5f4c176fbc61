' Drives the filter panel, keyboard shortcuts and grid actions of a list screen for purchase order
' stock returns, with every handler reading and writing the screen through one shared
' Configuration. Filter changes follow a fixed path: each change re-checks the filters to allow or
' deny the Filter button, drops the cached grid rows in Grid_DATA and, once the screen is
' initialised, hides the content panel, while a reload only happens through Refresh. Entering a PO
' No acts as a super filter that parks the supplier and order date values in private fields, locks
' those controls, and puts the values back when the PO No is emptied. Grid edit buttons and
' child-row double clicks open the stock return line editor and refresh the list after a change.
' Handlers that catch errors route them to SetAbortAndClose and then raise a critical screen error
' from their Finally block.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security

Namespace PurchaseOrder_StockReturn.List

    ''' <summary>
    ''' Holds no state of its own besides the configuration and the PO No super-filter lock values;
    ''' controls, data binder and flags are all reached through _cfg, so every handler acts on the
    ''' same screen instance.
    ''' </summary>
    Public Class BusinessLogic

#Region "   Member Variables"

        ''' <summary>
        ''' Set once in the constructor and shared by all handlers; it supplies Fields, DataBinder,
        ''' the IsInitialised and IsFilterButtonClicked flags and the abort-and-close state checked
        ''' in the Finally blocks.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region "   Constructor (s)"

        Public Sub New(ByVal config As Configuration)
            Me._cfg = config
        End Sub

#End Region

#Region "   Event Handlers: Form"

        ''' <summary>
        ''' Maps shortcuts onto the same actions as the filter panel buttons, with Alt+F and Alt+L
        ''' acting only when the button's current permission is not Deny. Exceptions do not
        ''' propagate to the form; they put the screen into the abort state instead.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            Try

                'Quick Find = Ctrl+Q (Handled on the ScreenWindow)
                'F4                         {Toggle Filters}
                'F11                        {Clear Messages}
                'ALT+F                      {Filter}
                'ALT+L                      {Clear Filters} (L represents last)

                'Shift+F to Shift+L are used for the grid's multi-select functions. However, Alt+L is reserved for clear filter button. 22/05/2015 Removal of hard coded short cut key for Shift + L
                With _cfg
                    ' F11 and Alt+C leave at once, so neither falls through to the filter
                    ' shortcuts tested below.
                    If e.KeyCode = Keys.F11 Then Exit Sub
                    If e.Alt And e.KeyCode = Keys.C Then Exit Sub

                    If e.KeyCode = Keys.F4 Then
                        ' A zero-width expanded filter column means the panel is collapsed, so F4
                        ' highlights the expand button; any other width highlights the collapse
                        ' button.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then _cfg.Fields.FilterPanelExpandButton.Highlight() Else _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        Exit Sub
                    End If

                    If e.Alt And e.KeyCode = Keys.F Then
                        ' Selecting the button first moves focus off the filter control being
                        ' edited, so that control's Leave handler, such as the PO No range check,
                        ' runs before filtering; the click handler is then called directly with
                        ' Nothing for sender and e, which it never reads.
                        If Not _cfg.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Deny Then
                            _cfg.Fields.FilterPanelFilterButton.Select()
                            _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                    ' Same pattern as Alt+F: permission check, focus moved to the button, then the
                    ' clear handler called with Nothing arguments.
                    If e.Alt And e.KeyCode = Keys.L Then
                        If Not _cfg.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Deny Then
                            _cfg.Fields.FilterPanelClearButton.Select()
                            _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)

            Finally
                ' Checked in Finally so it runs after either catch, and also when the abort flag
                ' was already set before the key press.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        '*****************************************************************************************
        '* NOTE:-
        '*		-	Form_Load -> RefreshGrids_GridTab
        '*		- Add the first grid tab and build the grid
        '*****************************************************************************************
        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
            ' Grid initialisation happens once; later calls skip it and only decide whether the
            ' data must be reloaded.
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            ' Reloading is skipped only when all three hold: the screen is initialised, the grid
            ' has no pending changes and the cached grid data is valid. On first load
            ' IsInitialised is false, so the grid is always filled then.
            If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then
                'Nothing to do
            Else
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Allow
            End If
        End Sub

        ''' <summary>
        ''' Dispatches grid buttons by name; only the stock return edit button is handled, and any
        ''' other name does nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
            With _cfg.Fields

                Select Case buttonName
                    Case "GRID_EDITPURCHASEORDERLINE_STOCKRETURNBUTTON"
                        ' Rows without a PurchaseOrderLineID open nothing, since the editor is
                        ' spawned with that ID as its only parameter.
                        If row.Value(Fields.Grid_Columns.Child.PurchaseOrderLineID) IsNot Nothing Then
                            Dim result As CloudStreet.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(PurchaseOrderLine_StockReturn.Editor.Configuration), New PurchaseOrderLine_StockReturn.Editor.SpawnParameters() With {.PurchaseOrderLineID = row.Value(Fields.Grid_Columns.Child.PurchaseOrderLineID)})

                            'NB. Always refresh the Dialog_PO_EditorHeader & Dialog_PO_EditorHeader configurations. This is because
                            'the PO List currently does not on the client, does not cache the PODeliveries, PODeliveryLines, POLines.
                            'Therefore, notification based refresh is not enough. Either:
                            '1) 	Store PODeliveries, PODeliveryLines, POLines in the client (Only the required fields from the db)
                            '	We would then be in a better place for performance and low bandwidth when Opening / Refreshing the
                            '	dialogs
                            'OR
                            '2)		Always refresh the Dialog_PO_EditorHeader & Dialog_PO_EditorLine configurations (Under nearly all cases, the dialogResult.hasRowVersionValidation should equal true unless the user had been using the system but missed the notifications)
                            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                                ' Runs when the dialog was not cancelled, or when it was cancelled
                                ' but reported row-version validation; a plain cancel with no
                                ' validation leaves the list as it is.
                                _cfg.Refresh()
                            End If
                        End If
                End Select

            End With
        End Sub

        ''' <summary>
        ''' Double clicking a child row does the same as pressing its edit button, but only when
        ''' that button would be usable.
        ''' </summary>
        Friend Sub Grid_ChildRowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                ' AndAlso binds tighter than OrElse, so this reads: permission Allow, or
                ' permission Modal while the button is neither a data action nor currently modal.
                ' For example, a Modal permission with IsModal true skips the editor.
                If Fields.Grid_Columns.Child.EditPurchaseOrderLine_StockReturnButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow OrElse
                    Fields.Grid_Columns.Child.EditPurchaseOrderLine_StockReturnButton.ControlPermissions.CurrentPermissionType = PermissionType.Modal AndAlso
                    Not Fields.Grid_Columns.Child.EditPurchaseOrderLine_StockReturnButton.IsDataAction AndAlso
                    Not Fields.Grid_Columns.Child.EditPurchaseOrderLine_StockReturnButton.ControlPermissions.IsModal Then
                    ' Reuses the button path so the editor opening and the refresh rule are the
                    ' same for both gestures.
                    Grid_ButtonClick(sender, "GRID_EDITPURCHASEORDERLINE_STOCKRETURNBUTTON", row)
                End If

            End With
        End Sub


#End Region

#Region "   Filter Panel"

        '*****************************************************************************************
        '* Only apply the filter values to the grid if the filters are valid
        '*****************************************************************************************
        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' Validates first, then drops cached grid rows, marks the filter as applied and
            ' refreshes; a failing check shows the messages and returns with the grid and the flag
            ' untouched.
            With _cfg.Fields

                ' Messages are collected and joined with line breaks, so several failed rules are
                ' shown together in one box; the date order is the only rule checked here.
                Dim errorMessages As New List(Of String)
                If .OrderFromDateFilterDatePicker.Value > .OrderToDateFilterDatePicker.Value Then errorMessages.Add("'Order Date From' cannot be after 'Order Date To'")

                If errorMessages.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorMessages), False)
                    Exit Sub
                End If

                'Invalidate all rows in the Grid
                Grid_DATA.CacheItem = Nothing

                ' Set before Refresh so the refresh sees the filter as applied; every
                ' filter-change handler below sets it back to False.
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()

            End With
        End Sub

        '*****************************************************************************************
        '* Clear all filters and their values
        '*****************************************************************************************
        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' Clears every filter, including the PO No super-filter lock, then refreshes with the
            ' filter marked as not applied.
            With _cfg.Fields

                'Invalidate all rows in the Tabs (i.e. screens) Grid
                Grid_DATA.CacheItem = Nothing

                ' The refresh that follows works from a new SpawnParameters instance rather than
                ' the one the screen was opened with.
                _cfg.SpawnParameters = New SpawnParameters

                ' Runs before the controls are cleared so the parked values are already Nothing;
                ' if emptying the PO No box below raises its TextChanged handler, that handler
                ' restores Nothing instead of the old supplier and dates.
                ResetSuperFilterValues()

                'Main Filters
                .DeliveryLocationIDFilterComboBox.SelectedValue = Nothing
                ' SupplierID holds the selected id while the selector only shows the supplier
                ' name, so both must be cleared.
                .SupplierID = Nothing
                .SupplierIDFilterSelector.Value = Nothing
                .PurchaseOrderNoFilterTextBox.Value = Nothing
                .OrderFromDateFilterDatePicker.Value = Nothing
                .OrderToDateFilterDatePicker.Value = Nothing

                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            ' Collapses the panel, then asks the configuration to select the control after the
            ' first control of the content panel.
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

            _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
        End Sub

        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            ' Expanding the panel puts focus back on the first filter.
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

            _cfg.SelectFirstFilter()
        End Sub

        Public Sub SupplierIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' The selector opens with no supplier preselected; on Cancel the current supplier
                ' filter is kept as it was.
                Dim result As CloudStreet.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Supplier.Selector.Configuration), New Screens.Supplier.Selector.SpawnParameters() With {.SupplierID = Nothing})
                If result.Result <> DialogResult.Cancel Then
                    ' The id goes to SupplierID for filtering and the name to the selector for
                    ' display, the same pair ClearFilterButton_Click resets.
                    .SupplierID = DirectCast(result.Fields, Screens.Supplier.Selector.Fields).SupplierID
                    .SupplierIDFilterSelector.Value = DirectCast(result.Fields, Screens.Supplier.Selector.Fields).SupplierName
                End If
            End With
        End Sub

#Region "               Validator"

        '*****************************************************************************************
        '* Dirty check and validation (most performant controls first Left -> Right, Top -> Bottom)
        '* Dirty check methods should not call business logic methods
        '*****************************************************************************************		
        Public Sub DeliveryLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            ' Marks current results out of date without reloading: the Filter button is allowed
            ' only while DataBinder.Filters_IsValid passes, cached rows are dropped, and after
            ' initialisation the content panel is hidden. The supplier, PO No and date handlers
            ' below repeat these steps.
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
                    Grid_DATA.CacheItem = Nothing
                    ' While the screen is still initialising, filter values can change without
                    ' hiding the content panel or clearing the applied flag, so the first load is
                    ' not blanked.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        '*****************************************************************************************
        '* (we are here because a filter value is being specified - Not Grid Child Refresh (Refresh calls DataBinder.Refresh_Grid))
        '*****************************************************************************************	
        Public Sub SupplierIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
            ' Same steps as the delivery location handler, run whenever the supplier text changes.
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny

                    'Invalidate all rows in the Grid
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        '*****************************************************************************************
        '* (we are here because a filter value is being specified - Not Grid Child Refresh (Refresh calls DataBinder.Refresh_Grid))
        '*****************************************************************************************	
        Private _isPurchaseOrderNoSuperFilterActive As Boolean
        ''' <summary>
        ''' Lock state for the PO No super filter: the Boolean flag records that the supplier and
        ''' order dates have been parked, and these three fields hold the values they had at that
        ''' moment.
        ''' </summary>
        Private _SupplierIDLockValue As Nullable(Of Integer)
        Private _OrderFromDateLockValue As Nullable(Of Date)
        Private _OrderToDateLockValue As Nullable(Of Date)
        ''' <summary>
        ''' The first non-empty PO No parks and clears the supplier and dates and locks their
        ''' controls; later edits while the box stays non-empty leave them alone, and emptying the
        ''' box restores the parked values and unlocks.
        ''' </summary>
        Public Sub PurchaseOrderNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny

                    If .PurchaseOrderNoFilterTextBox.Value Is Nothing Then
                        _isPurchaseOrderNoSuperFilterActive = False
                        ' Parked values come back even when they were Nothing, so a PO No entered
                        ' with no supplier or dates leaves those empty afterwards.
                        .SupplierID = _SupplierIDLockValue
                        .OrderFromDateFilterDatePicker.Value = _OrderFromDateLockValue
                        .OrderToDateFilterDatePicker.Value = _OrderToDateLockValue

                        .SupplierIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Allow
                        .SupplierIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Allow
                        .OrderFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Allow
                        .OrderToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Allow
                    ElseIf Not _isPurchaseOrderNoSuperFilterActive Then
                        _isPurchaseOrderNoSuperFilterActive = True
                        _SupplierIDLockValue = .SupplierID
                        _OrderFromDateLockValue = .OrderFromDateFilterDatePicker.Value
                        _OrderToDateLockValue = .OrderToDateFilterDatePicker.Value
                        .SupplierID = Nothing
                        .OrderFromDateFilterDatePicker.Value = Nothing
                        .OrderToDateFilterDatePicker.Value = Nothing

                        .SupplierIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Deny
                        .SupplierIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Modal
                        .OrderFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Deny
                        .OrderToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Deny
                    End If
                    ' SupplierID was changed directly above without touching the selector text, so
                    ' the displayed value is resynchronised from it here, whichever branch ran.
                    _cfg.DataBinder.SupplierIDFilterSelector_SetDisplayValue()

                    'Invalidate all rows in the Grid
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        '*****************************************************************************************
        '* (we are here because a filter value is being specified - Not Grid Child Refresh (Refresh calls DataBinder.Refresh_Grid))
        '*****************************************************************************************   	
        Public Sub OrderFromDateFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' The date order is not checked on change; only FilterButton_Click rejects a From date
            ' after the To date.
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny

                    'Invalidate all rows in the Grid
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If


                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        '*****************************************************************************************
        '* (we are here because a filter value is being specified - Not Grid Child Refresh (Refresh calls DataBinder.Refresh_Grid))
        '*****************************************************************************************   							
        Public Sub OrderToDateFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Same invalidation steps as the From date handler.
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny

                    'Invalidate all rows in the Grid
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If


                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ErrorTypes.Exception, Nothing, ex)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "               Filter Value Overflow Protection"

        '*****************************************************************************************
        '* Inform the user if there filter value is outside the range allowed by the control
        '*****************************************************************************************	
        Public Sub PurchaseOrderNoFilterTextBox_Leave(ByVal sender As Object, ByVal e As EventArgs)
            ' Out-of-range values are reported with the bound and then cleared rather than clamped
            ' to it.
            With _cfg.Fields
                If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value < .PurchaseOrderNoFilterTextBox.MinValue Then
                    ' The custom format prints the bound as a whole number with no group
                    ' separators or decimals.
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'PO No' cannot be less than {0:#################}", .PurchaseOrderNoFilterTextBox.MinValue), False)
                    .PurchaseOrderNoFilterTextBox.Value = Nothing
                End If
                ' The IsNot Nothing test also covers a value cleared by the first check, so at
                ' most one message appears per Leave.
                If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value > .PurchaseOrderNoFilterTextBox.MaxValue Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'PO No' cannot be greater than {0:#################}", .PurchaseOrderNoFilterTextBox.MaxValue), False)
                    .PurchaseOrderNoFilterTextBox.Value = Nothing
                End If
            End With
        End Sub

        Public Sub OrderFromDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields

                If .OrderFromDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderFromDateFilterDatePicker.Value < .OrderFromDateFilterDatePicker.MinValue Then
                    ' The '/' in the dd/MM/yyyy format is the culture's date separator, so that
                    ' character follows the user's regional settings.
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Order Date From' cannot be before {0:dd/MM/yyyy}", .OrderFromDateFilterDatePicker.MinValue), False)
                    .OrderFromDateFilterDatePicker.Value = Nothing
                End If
                If .OrderFromDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderFromDateFilterDatePicker.Value > .OrderFromDateFilterDatePicker.MaxValue Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Order Date From' cannot be after {0:dd/MM/yyyy}", .OrderFromDateFilterDatePicker.MaxValue), False)
                    .OrderFromDateFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub
        ''' <summary>
        ''' Same two checks for the To date; once the first check clears the value, the second is
        ''' skipped.
        ''' </summary>
        Public Sub OrderToDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields

                If .OrderToDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderToDateFilterDatePicker.Value < .OrderToDateFilterDatePicker.MinValue Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Order Date To' cannot be before {0:dd/MM/yyyy}", .OrderToDateFilterDatePicker.MinValue), False)
                    .OrderToDateFilterDatePicker.Value = Nothing
                End If
                If .OrderToDateFilterDatePicker.Value IsNot Nothing AndAlso .OrderToDateFilterDatePicker.Value > .OrderToDateFilterDatePicker.MaxValue Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Order Date To' cannot be after {0:dd/MM/yyyy}", .OrderToDateFilterDatePicker.MaxValue), False)
                    .OrderToDateFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub

#End Region

        ''' <summary>
        ''' Drops the parked values, clears the flag and unlocks the four supplier and date controls
        ''' without changing their values, so nothing is restored; ClearFilterButton_Click calls it
        ''' before emptying the filters itself.
        ''' </summary>
        Friend Sub ResetSuperFilterValues()
            With _cfg.Fields
                _isPurchaseOrderNoSuperFilterActive = False
                _SupplierIDLockValue = Nothing
                _OrderFromDateLockValue = Nothing
                _OrderToDateLockValue = Nothing
                .SupplierIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Allow
                .SupplierIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Allow
                .OrderFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Allow
                .OrderToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Allow
            End With
        End Sub

#End Region

    End Class

End Namespace
