' Runs a filterable list screen: handlers validate and reset the filter controls, open selector
' dialogs for client, product and supplier, export the filtered list to an Excel report, and open
' a sales order details screen from a grid row. All shared state lives in the Configuration passed
' to the constructor, reached through _cfg.Fields, _cfg.DataBinder and the abort flags, plus the
' Grid_DATA and FILTER_PANEL_DATA cache holders. Every filter change follows one path: recheck
' Filters_IsValid, drop Grid_DATA.CacheItem, clear IsFilterButtonClicked and hide the content once
' initialised, then call RefreshState. RefreshState rebuilds State from that cache, so a change
' hides the export button until data is loaded again. FilterButton_Click and
' ClearFilterButton_Click finish with _cfg.Refresh, and most handlers send failures to
' SetAbortAndClose, then check IsAbortAndClose in Finally.
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Enums
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace SalesOrderLine_ShortQty.List

    ''' <summary>
    ''' Keeps no data of its own beyond the configuration reference and the last State it computed.
    ''' Handlers affect each other only through controls on _cfg.Fields and the Grid_DATA and
    ''' FILTER_PANEL_DATA holders, so the order in which they run matters.
    ''' </summary>
    Public Class BusinessLogic

#Region "Constructors"

        ''' <summary>
        ''' Every handler dereferences _cfg without a check, so the configuration must be the one
        ''' that owns this screen's fields, data binder and abort state.
        ''' </summary>
        Public Sub New(config As Configuration)
            Me._cfg = config
        End Sub

#End Region

#Region "Buttons"

        ''' <summary>
        ''' Exports the same filter set the grid uses. The Excel report's constructor takes its
        ''' filters by position, so the argument order below must match that constructor exactly.
        ''' </summary>
        Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                Try
                    ' Client, product and supplier go in as the IDs stored on Fields by the
                    ' selector dialogs, not as the selector text. The other filters are read
                    ' straight from the combo box SelectedValue or the date picker Value.
                    Dim eh As New CloudStreet.Reporting.Helpers.ReportHelper(New QUAVIRA.Common.Reports.SalesOrderLine_ShortQty.Excel.Report(
                        .FilterOrderStatusIDFilterComboBox.SelectedValue,
                        .ClientID,
                        .AccountManagerUIDFilterComboBox.SelectedValue,
                        .StockTypeIDFilterComboBox.SelectedValue,
                        .ProductTypeIDFilterComboBox.SelectedValue,
                        .ProductCategoryIDFilterComboBox.SelectedValue,
                        .ProductID,
                        .ProducerIDFilterComboBox.SelectedValue,
                        .SupplierID,
                        .OrderDateFromFilterDatePicker.Value,
                        .OrderDateToFilterDatePicker.Value,
                        .DispatchDateFromFilterDatePicker.Value,
                        .DispatchDateToFilterDatePicker.Value))
                    ' A handled failure is reported through a False return and ErrorMessage rather
                    ' than an exception. The message is shown and the screen stays open.
                    If Not eh.OpenAsExcel() Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(eh.ErrorMessage)

                Catch ex As CacheItemException
                    ' CacheItemException supplies its own user-facing message, which is shown
                    ' instead of the raw text. Neither catch here calls SetAbortAndClose, so a
                    ' failed export never closes the screen.
                    MainForm.LogCustomMethodException(ex)
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                    Exit Sub
                Catch ex As Exception
                    ' Any other exception is logged and its message is shown; the screen stays
                    ' open.
                    MainForm.LogCustomMethodException(ex)
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
                    Exit Sub
                End Try
            End With

        End Sub

        ''' <summary>
        ''' Keyboard shortcuts for the filter panel. Every exception is turned into a screen abort
        ''' instead of reaching the form.
        ''' </summary>
        Public Sub KeyDown(
                e As System.Windows.Forms.KeyEventArgs)

            Try
                With _cfg
                    If e.KeyCode = Keys.F11 Then
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                    ElseIf e.KeyCode = Keys.F4 Then
                        ' A zero-width expanded-filter column means the panel is collapsed, so F4
                        ' highlights the expand button. Otherwise it highlights the collapse
                        ' button, and the highlighted button shows which action applies.
                        If CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.F Then
                        ' The shortcut acts only when the filter button's current permission is
                        ' EnabledAndVisible, so Alt+F follows the same permission as the button
                        ' itself.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledAndVisible Then
                            .Fields.FilterPanelFilterButton.Select()
                            ' The call passes Nothing for sender and e; FilterButton_Click reads
                            ' neither.
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.L Then
                        ' Alt+L behaves like Alt+F: it acts only when the clear button is fully
                        ' enabled, moves focus to the button, then runs the clear handler.
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledAndVisible Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With

            Catch ex As ScreenDataException
                ' ScreenDataException already carries the error type, parameter text and user
                ' message, and these are forwarded unchanged. Any other exception is recorded with
                ' the generic Exception error type.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                ' Finally runs on success as well, so an abort flag that is already set, not only
                ' one set by the catch blocks above, leads to ScreenCriticalError.
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "Grid"

        ''' <summary>
        ''' The grid is initialised on first use, before the refresh decision below reads IsDirty.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(
                sender As Object, e As EventArgs)
            If Not (_cfg.Fields.Grid.IsInitialised) Then _cfg.Fields.Grid.Initialise()
            ' By De Morgan this reloads when the screen is not yet initialised, the grid is dirty,
            ' or Grid_DATA is not valid. For example, an initialised screen with a clean grid and
            ' valid data keeps its cached rows, while the same screen with a dirty grid reloads.
            If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_Grid()
                ' Once Refresh_Grid has run, the grid's dependency permission is set to fully
                ' enabled.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.EnabledAndVisible
            End If
        End Sub

        ''' <summary>
        ''' Dispatches on the button name string. "GRID_EDITSALESORDERBUTTON" must match the name
        ''' Grid_RowDoubleClick passes, or double-click silently does nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(
                sender As Object,
                buttonName As String,
                row As CloudStreet.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                Select Case buttonName
                    Case "GRID_EDITSALESORDERBUTTON"
                        ' A row whose SalesOrderLineID is Nothing opens nothing. Otherwise the
                        ' details screen is spawned with the row's SalesOrderID.
                        If row.Value(Fields.Grid_Columns.SalesOrderLineID) Is Nothing Then
                        Else
                            CloudStreet.WinForms.Base.App.MainForm.OpenScreen(GetType(SalesOrder.Details.Configuration), New SalesOrder.Details.SpawnParameters With {.SalesOrderID = row.Value(Fields.Grid_Columns.SalesOrderID)})
                        End If
                End Select
            End With

        End Sub

        ''' <summary>
        ''' Makes a double-click act as a click on the row's edit button, but only where that button
        ''' could itself be used.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(
                sender As Object,
                row As CloudStreet.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                ' The click is allowed when the edit column is EnabledAndVisible, or when it is
                ' ReadOnly but neither a data action nor modal. A ReadOnly button that is a data
                ' action therefore blocks the double-click.
                If Fields.Grid_Columns.EditSalesOrderButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledAndVisible _
                        OrElse (Fields.Grid_Columns.EditSalesOrderButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly _
                            AndAlso Not Fields.Grid_Columns.EditSalesOrderButton.IsDataAction _
                            AndAlso Not Fields.Grid_Columns.EditSalesOrderButton.ControlPermissions.IsModal) Then
                    Grid_ButtonClick(sender, "GRID_EDITSALESORDERBUTTON", row)
                End If
            End With

        End Sub

#End Region

#Region "Filters"

        ''' <summary>
        ''' Validates the date ranges, then forces a fresh load with the current filter values.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                Dim filterValidationMessage As New List(Of String)
                ' Both range checks run before anything is shown. If both ranges are reversed, one
                ' message box lists two lines joined by CRLF.
                If (.OrderDateFromFilterDatePicker.Value > .OrderDateToFilterDatePicker.Value) Then filterValidationMessage.Add("'Order Date From' cannot be after 'Order Date To'")
                If (.DispatchDateFromFilterDatePicker.Value > .DispatchDateToFilterDatePicker.Value) Then filterValidationMessage.Add("'Dispatch Date From' cannot be after 'Dispatch Date To'")

                If filterValidationMessage.Count > 0 Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, filterValidationMessage))
                    Exit Sub
                End If

                ' Only invalidate the cache if we pass filter validation
                Grid_DATA.CacheItem = Nothing
                ' Marks the list as having been run from the filter button; each filter change
                ' handler sets this back to False.
                _cfg.IsFilterButtonClicked = True
                ' Refresh runs after the cache is cleared and the flag is set, so the reload
                ' cannot reuse rows fetched with earlier filters.
                _cfg.Refresh()
            End With

        End Sub

        ''' <summary>
        ''' Resets every filter to its default and refreshes the screen without marking it as
        ''' filtered.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' Refresh the grid because the filter clear almost always triggers a change to the filter values
                Grid_DATA.CacheItem = Nothing
                ' A new SpawnParameters replaces the parameters the screen was opened with, so
                ' they are no longer held on the configuration.
                _cfg.SpawnParameters = New SpawnParameters
                ' The order status filter is reset to -1, while the other combo boxes are reset to
                ' Nothing.
                .FilterOrderStatusIDFilterComboBox.SelectedValue = -1
                ' Selector-based filters keep the ID and the display text separately, so both are
                ' cleared to keep the export arguments and the visible text in step.
                .ClientID = Nothing
                .ClientIDFilterSelector.Value = Nothing
                .AccountManagerUIDFilterComboBox.SelectedValue = Nothing
                .StockTypeIDFilterComboBox.SelectedValue = Nothing
                .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProducerIDFilterComboBox.SelectedValue = Nothing
                .SupplierID = Nothing
                .SupplierIDFilterSelector.Value = Nothing
                ' The default order window starts seven days before SysDate; a SysDate on a Friday
                ' gives the previous Friday. The null-conditional ?. gives Nothing when SysDate is
                ' Nothing, which leaves the picker empty.
                .OrderDateFromFilterDatePicker.Value = QUAVIRA.Common.Helpers.RENNONOR.SysDate?.AddDays(-7)
                .OrderDateToFilterDatePicker.Value = Nothing
                .DispatchDateFromFilterDatePicker.Value = Nothing
                .DispatchDateToFilterDatePicker.Value = Nothing
                ' Unlike FilterButton_Click, this leaves IsFilterButtonClicked False before
                ' Refresh, so the reset values are not flagged as a run from the filter button.
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Collapses the filter panel, then moves focus into the content area so the keyboard is
        ''' not left on a hidden control.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

            CloudStreet.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' Controls(0) needs the content panel to hold at least one child control. Focus search
            ' starts there and moves forward.
            _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL).Controls(0), True)

        End Sub

        ''' <summary>
        ''' Expands the filter panel, then puts focus on the first filter so the user can type at
        ''' once.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

            CloudStreet.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()

        End Sub

        ''' <summary>
        ''' Opens the client selector with no preselected client and copies the chosen client into
        ''' the filter.
        ''' </summary>
        Public Sub ClientIDFilterSelector_Button_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                Dim results = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(Client.Selector.Configuration), New Client.Selector.SpawnParameters With {.ClientID = Nothing})
                ' Cancel returns early and keeps the client ID and text already chosen.
                If results.Result = DialogResult.Cancel Then Exit Sub
                ' results.Fields is cast to the selector's Fields type. The ID feeds the export
                ' and the data load, and the name only fills the selector's text.
                .ClientID = CType(results.Fields, Client.Selector.Fields).ClientID
                .ClientIDFilterSelector.Value = CType(results.Fields, Client.Selector.Fields).ClientName
            End With

        End Sub

        ''' <summary>
        ''' Opens the product selector, seeded with the current product type and category filters.
        ''' </summary>
        Public Sub ProductIDFilterSelector_Button_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                ' Main_ProductCategoryID and Main_ProductTypeID pass the current combo box values,
                ' which are Nothing when those filters are empty. ProductID is Nothing, so nothing
                ' is preselected.
                Dim results = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(Product.Selector.Configuration), New Product.Selector.SpawnParameters With {
                .Main_ProductCategoryID = _cfg.Fields.ProductCategoryIDFilterComboBox.SelectedValue,
                .Main_ProductTypeID = _cfg.Fields.ProductTypeIDFilterComboBox.SelectedValue,
                .ProductID = Nothing})
                ' Cancel keeps the current product; otherwise ProductFullName becomes the shown
                ' text and ProductID is stored.
                If results.Result = DialogResult.Cancel Then Exit Sub
                .ProductID = CType(results.Fields, Product.Selector.Fields).ProductID
                .ProductIDFilterSelector.Value = CType(results.Fields, Product.Selector.Fields).ProductFullName
            End With

        End Sub

        ''' <summary>
        ''' Opens the supplier selector and copies the chosen supplier into the filter.
        ''' </summary>
        Public Sub SupplierIDFilterSelector_Button_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                Dim results = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(Supplier.Selector.Configuration), New Supplier.Selector.SpawnParameters With {.SupplierID = Nothing})
                ' Cancel leaves the current supplier ID and name unchanged.
                If results.Result = DialogResult.Cancel Then Exit Sub
                .SupplierID = CType(results.Fields, Supplier.Selector.Fields).SupplierID
                .SupplierIDFilterSelector.Value = CType(results.Fields, Supplier.Selector.Fields).SupplierName
            End With

        End Sub

        ''' <summary>
        ''' Order status change: runs the shared filter-change sequence.
        ''' </summary>
        Public Sub FilterOrderStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    ' Filters_IsValid is checked on every change, so the filter button's modal
                    ' permission always reflects the current filter values and is hidden while
                    ' they are invalid.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnabledAndVisible
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If

                    ' Dropping the cached rows makes GetState report no grid data, which hides the
                    ' export button until the data is loaded again.
                    Grid_DATA.CacheItem = Nothing

                    ' Before initialisation finishes, filter changes leave IsFilterButtonClicked
                    ' and the content panel alone. After it, any change hides the results that no
                    ' longer match the filters.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' RefreshState must come after the cache is cleared, because it reads
                    ' Grid_DATA.CacheItem to decide what to show.
                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Client selector text change: the same sequence as the other filters.
        ''' </summary>
        Public Sub ClientIDFilterSelector_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnabledAndVisible
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Account manager change: rechecks the filter button, drops the cached grid rows and hides
        ''' stale results.
        ''' </summary>
        Public Sub AccountManagerUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnabledAndVisible
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Stock type change: the same invalidation and state refresh as the order status handler.
        ''' </summary>
        Public Sub StockTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnabledAndVisible
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Product type change: repopulates the dependent category list and clears the product
        ''' choice before the usual invalidation.
        ''' </summary>
        Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnabledAndVisible
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If

                    ' The category is cleared first because the valid categories depend on the
                    ' product type chosen.
                    .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
                    If .ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        ' Categories are fetched for the new type and kept in FILTER_PANEL_DATA. A
                        ' failed result is thrown as a ScreenDataException, which the catch below
                        ' turns into a screen abort.
                        FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)
                        If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM)

                        ' Events are suppressed while the combo box is filled, so its change
                        ' events do not fire in the middle of this update. The flag is set back to
                        ' False right after Initialize.
                        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
                        .ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
                        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
                        ' With a type chosen, the category combo box is enabled for selection.
                        .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.EnabledAndVisible
                    Else
                        ' With no product type, the category list is emptied and made ReadOnly, so
                        ' a category cannot be picked without a type.
                        .ProductCategoryIDFilterComboBox.Clear()
                        .ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If

                    ' The chosen product is cleared because it may not fit the new type, and the
                    ' product selector button is enabled again.
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.EnabledAndVisible

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Category change: clears the chosen product, then runs the shared invalidation.
        ''' </summary>
        Public Sub ProductCategoryIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnabledAndVisible
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If

                    ' A product chosen under the old category is dropped, keeping the product
                    ' filter consistent with the category.
                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.EnabledAndVisible

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Product selector text change: the shared sequence.
        ''' </summary>
        Public Sub ProductIDFilterSelector_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnabledAndVisible
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Producer change: rechecks the filter button and drops the cached rows.
        ''' </summary>
        Public Sub ProducerIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnabledAndVisible
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Supplier selector text change: the same sequence as the client and product selectors.
        ''' </summary>
        Public Sub SupplierIDFilterSelector_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnabledAndVisible
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Order Date From change: after this, the date range is checked only by
        ''' FilterButton_Click.
        ''' </summary>
        Public Sub OrderDateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnabledAndVisible
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Order Date To change: the same invalidation as the other filters.
        ''' </summary>
        Public Sub OrderDateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnabledAndVisible
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Dispatch Date From change: the same invalidation as the other filters.
        ''' </summary>
        Public Sub DispatchDateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnabledAndVisible
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Dispatch Date To change: the same invalidation as the other filters.
        ''' </summary>
        Public Sub DispatchDateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnabledAndVisible
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' When focus leaves, the picker's value is checked against its own MinValue and MaxValue.
        ''' </summary>
        Public Sub OrderDateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' The lower bound is checked first and then the upper. A failure shows the bound
                ' formatted dd/MM/yyyy and clears the picker rather than clamping it to the bound.
                If CType(.OrderDateFromFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value < .OrderDateFromFilterDatePicker.MinValue Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"'Order Date From' cannot be before {.OrderDateFromFilterDatePicker.MinValue:dd/MM/yyyy}")
                    CType(.OrderDateFromFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
                End If

                If CType(.OrderDateFromFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value > .OrderDateFromFilterDatePicker.MaxValue Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"'Order Date From' cannot be after {.OrderDateFromFilterDatePicker.MaxValue:dd/MM/yyyy}")
                    CType(.OrderDateFromFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
                End If
            End With

        End Sub

        ''' <summary>
        ''' The same bound check for Order Date To, using that picker's own limits.
        ''' </summary>
        Public Sub OrderDateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                If CType(.OrderDateToFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value < .OrderDateToFilterDatePicker.MinValue Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"'Order Date To' cannot be before {.OrderDateToFilterDatePicker.MinValue:dd/MM/yyyy}")
                    CType(.OrderDateToFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
                End If

                If CType(.OrderDateToFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value > .OrderDateToFilterDatePicker.MaxValue Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"'Order Date To' cannot be after {.OrderDateToFilterDatePicker.MaxValue:dd/MM/yyyy}")
                    CType(.OrderDateToFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
                End If
            End With

        End Sub

        ''' <summary>
        ''' The same bound check for Dispatch Date From.
        ''' </summary>
        Public Sub DispatchDateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                If CType(.DispatchDateFromFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value < .DispatchDateFromFilterDatePicker.MinValue Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"'Dispatch Date From' cannot be before {.DispatchDateFromFilterDatePicker.MinValue:dd/MM/yyyy}")
                    CType(.DispatchDateFromFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
                End If

                If CType(.DispatchDateFromFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value > .DispatchDateFromFilterDatePicker.MaxValue Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"'Dispatch Date From' cannot be after {.DispatchDateFromFilterDatePicker.MaxValue:dd/MM/yyyy}")
                    CType(.DispatchDateFromFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
                End If
            End With

        End Sub

        ''' <summary>
        ''' The same bound check for Dispatch Date To.
        ''' </summary>
        Public Sub DispatchDateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                If CType(.DispatchDateToFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value < .DispatchDateToFilterDatePicker.MinValue Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"'Dispatch Date To' cannot be before {.DispatchDateToFilterDatePicker.MinValue:dd/MM/yyyy}")
                    CType(.DispatchDateToFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
                End If

                If CType(.DispatchDateToFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value > .DispatchDateToFilterDatePicker.MaxValue Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"'Dispatch Date To' cannot be after {.DispatchDateToFilterDatePicker.MaxValue:dd/MM/yyyy}")
                    CType(.DispatchDateToFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker).Value = Nothing
                End If
            End With

        End Sub
#End Region

#Region "State Management"

        ''' <summary>
        ''' The snapshot from the last RefreshState; it is Nothing until RefreshState has run once.
        ''' </summary>
        Private _currentState As State
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property

        ''' <summary>
        ''' Derives the screen state from the cached grid data only.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields

                ' A cache item of Nothing, or one whose Data GeneralHelpers.IsEmpty treats as
                ' empty, counts as no grid data.
                Return New State(hasNoGridData:=Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))

            End With
        End Function

        ''' <summary>
        ''' Recomputes the state and pushes it into the permissions of the grid tab and the export
        ''' button.
        ''' </summary>
        Public Sub RefreshState()

            Try
                With _cfg.Fields
                    _currentState = GetState()

                    ' The state permissions are reset first so a Hidden set on an earlier run does
                    ' not remain once data comes back.
                    .GridTab.ControlPermissions.ResetState()
                    .ExportReportButton.ControlPermissions.ResetState()

                    ' For example, after a filter change sets the cache to Nothing, HasNoGridData
                    ' is True and export is hidden. After a load that returns rows, export is left
                    ' at its reset permission.
                    If _currentState.HasNoGridData Then .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Hidden

                    ' The permission takes effect only when applied, so this must follow any
                    ' change to StatePermissionType.
                    .ExportReportButton.ControlPermissions.ApplyPermissionType()

                    .GridTab.ControlPermissions.ApplyPermissionType()
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.Exception, Nothing, ex)

            Finally
                ' The same abort check as the filter handlers; it also runs when RefreshState is
                ' called from within one of them.
                If _cfg.IsAbortAndClose Then Main.MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

#End Region

        ''' <summary>
        ''' Set once in the constructor; all handlers read and write screen state through this
        ''' configuration.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

    End Class

End Namespace
