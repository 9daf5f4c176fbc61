' Drives the supplier price list screen: a filter panel whose selections feed a grid of supplier
' prices, envelope buttons that open related dialogs and screens, and grid save, cancel and
' validation. Every filter change follows one path: re-check filter validity to enable the Filter
' button, drop the cached grid data, hide the content panel once the screen is initialised, then
' recompute state through RefreshState. Grid edits pass through Grid_GridChanged, which stores
' each row's validity in a hidden column that Grid_IsValid later scans. They then pass through
' Grid_RefreshControlPermissions, which locks or unlocks the rest of the application as unsaved
' changes appear or disappear. Most handlers catch ScreenDataException and other exceptions into
' _cfg.SetAbortAndClose and let a Finally block report a critical screen error.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Screens
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.Base
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Controls.Grids

Namespace SupplierPrice.List

    ''' <summary>
    ''' Works entirely through the Configuration passed in; _currentState and a static local in
    ''' Grid_RefreshControlPermissions are the only values it keeps between calls.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Shared screen configuration giving access to fields, the data binder, custom methods and
        ''' flags such as IsInitialised and IsFilterButtonClicked; every handler goes through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Replaced wholesale on each RefreshState call and stays Nothing until RefreshState first
        ''' runs.
        ''' </summary>
        Private _currentState As State

        ''' <summary>
        ''' Exposes the last State computed by RefreshState; reading it before that first call
        ''' returns Nothing.
        ''' </summary>
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property

        ''' <summary>
        ''' The configuration must be supplied here, because every handler dereferences _cfg
        ''' immediately.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#Region "Screen Envelope Buttons"

        ''' <summary>
        ''' Opens the supplier quote editor as a dialog, seeded with the current stock type filter
        ''' and the supplier ID held for the filter panel.
        ''' </summary>
        Public Sub ADDSUPPLIERQUOTEBUTTON_Click([sender] As Object, e As EventArgs)
            With _cfg.Fields

                Dim sr = App.MainForm.OpenDialog(
                    GetType(SupplierQuote.Editor.Configuration),
                    New SupplierQuote.Editor.SpawnParameters With {
                        .StockTypeID = _cfg.Fields.StockTypeIDFilterComboBox.SelectedValue,
                        .SupplierID = _cfg.Fields.SupplierID})
                ' None of the follow-up runs while the data binder reports unsaved changes.
                If _cfg.DataBinder.IsDirty = False Then
                    ' Refreshes after any non-cancelled result, and also after a cancel when the
                    ' dialog reports row-version validation; a cancelled dialog with that flag
                    ' both refreshes and then returns focus to the first filter.
                    If sr.Result <> DialogResult.Cancel OrElse sr.HasRowVersionValidation Then
                        _cfg.Refresh()
                    End If
                    If sr.Result = DialogResult.Cancel Then
                        _cfg.SelectFirstFilter()
                    End If
                End If
            End With

        End Sub

        ''' <summary>
        ''' Opens the export-prices editor, passing every current filter value so the dialog starts
        ''' from the same selection as the list.
        ''' </summary>
        Public Sub EDITEXPORTPRICESBUTTON_Click([sender] As Object, e As EventArgs)

            With _cfg.Fields

                Try
                    ' A custom pre-navigation hook can veto the dialog: an unsuccessful result
                    ' stops here, showing its user message only when it has one.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.EditExportPricesButton_PreNav(sender, e)
                    If Not _cfg.CustomMethodResult.Success Then
                        If _cfg.CustomMethodResult.HasMessage Then
                            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                        Return
                    End If
                Catch ex As Exception
                    ' A failure inside the hook is logged and the dialog is not opened.
                    MainForm.LogCustomMethodException(ex)
                    Return
                End Try
                Dim sr = App.MainForm.OpenDialog(
                    GetType(ExcelExport_SupplierPrice.Editor.Configuration),
                    New ExcelExport_SupplierPrice.Editor.SpawnParameters With {
                        .Main_ProducerID = _cfg.Fields.ProducerIDFilterComboBox.SelectedValue,
                        .Main_ProductID = _cfg.Fields.ProductID,
                        .Main_ProductTypeID = _cfg.Fields.ProductTypeIDFilterComboBox.SelectedValue,
                        .Main_StockTypeID = _cfg.Fields.StockTypeIDFilterComboBox.SelectedValue,
                        .Main_SupplierID = _cfg.Fields.SupplierID,
                        .Main_SupplierQuoteID = _cfg.Fields.SupplierQuoteIDFilterComboBox.SelectedValue
                    })
                ' Same rules as the Add Supplier Quote button: skipped while the binder is dirty,
                ' refresh on a non-cancel result or row-version validation, focus the first filter
                ' on cancel.
                If _cfg.DataBinder.IsDirty = False Then
                    If sr.Result <> DialogResult.Cancel OrElse sr.HasRowVersionValidation Then
                        _cfg.Refresh()
                    End If
                    If sr.Result = DialogResult.Cancel Then
                        _cfg.SelectFirstFilter()
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Opens the supplier price import screen as a screen rather than a dialog, with empty
        ''' spawn parameters, so no filter value is passed and nothing here is refreshed afterwards.
        ''' </summary>
        Public Sub VIEWSUPPLIERPRICEIMPORTBUTTON_Click([sender] As Object, e As EventArgs)
            With _cfg.Fields

                App.MainForm.OpenScreen(GetType(SupplierPriceImport.Details.Configuration), New SupplierPriceImport.Details.SpawnParameters)

            End With
        End Sub

#End Region

#Region "Form Event Handlers"

        ''' <summary>
        ''' Maps keyboard shortcuts to grid and filter buttons. F12 and F11 only move focus to the
        ''' Save or Cancel button on the Grid tab, while Alt+S and Alt+C also invoke the click
        ''' handler, and only when that button is enabled and the Grid tab is selected. The
        ''' comparison binds tighter than And, so each Alt test reads as e.Alt And (KeyCode = key).
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F12 Then
                        'Details Save Button
                        If _cfg.Fields.Tabs.SelectedTab = "Grid" Then
                            _cfg.Fields.GridSaveButton.Select()
                        End If
                        Return
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso
                            _cfg.Fields.Tabs.SelectedTab = "Grid" Then
                            .Fields.GridSaveButton.Select()
                            .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                        End If
                        Return
                    ElseIf e.KeyCode = Keys.F11 Then
                        'Details Cancel Button
                        If _cfg.Fields.Tabs.SelectedTab = "Grid" Then
                            _cfg.Fields.GridCancelButton.Select()
                        End If
                        Return
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso
                            _cfg.Fields.Tabs.SelectedTab = "Grid" Then
                            .Fields.GridCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        Return
                    ElseIf e.KeyCode = Keys.F4 Then
                        ' A zero-width expanded filter column means the panel is collapsed, so F4
                        ' highlights the expand button; any other width highlights the collapse
                        ' button.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Return
                    ElseIf e.Alt And e.KeyCode = Keys.F Then
                        ' Alt+F and Alt+L run Filter and Clear only when those buttons are
                        ' enabled; Grid_RefreshControlPermissions sets their modal permission to
                        ' Disabled while the grid has unsaved changes.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Return
                    ElseIf e.Alt And e.KeyCode = Keys.L Then
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Return
                    End If

                End With
            Catch ex As ScreenDataException
                ' Screen data errors keep their own error type and messages, any other exception
                ' is recorded as a generic error, and the Finally block escalates whenever an
                ' abort-and-close has been flagged.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ScreenDataErrorType.ErrorOccurred, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region "Screen Level Event Handlers"

        ''' <summary>
        ''' Runs when the Grid tab needs content: initialises the grid the first time, then decides
        ''' whether to reload it.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

            ' Initialise Grids
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            ' Load/Refresh Grids
            If (Not (_cfg.IsInitialised AndAlso _cfg.Fields.Grid.IsDirty = False)) OrElse Not Grid_DATA.IsValid() Then
                ' Only a reload turns on the grid's dependency permission, so without a reload
                ' that permission stays as it was.
                _cfg.DataBinder.Refresh_Grid()

                ' Set Permissions 
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

            End If

        End Sub

        ''' <summary>
        ''' Writes the row's current validity into the hidden COLUMN_ISVALID cell, which
        ''' Grid_IsValid scans across all rows, then recomputes button and modal permissions. A
        ''' Nothing row skips the validity write but still refreshes permissions.
        ''' </summary>
        Public Sub Grid_GridChanged(sender As Object, row As GridRow)
            If row IsNot Nothing Then
                row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
            End If
            Grid_RefreshControlPermissions(UserInteractionType.Events, _cfg.Fields.Grid.Name)
        End Sub

        ''' <summary>
        ''' Re-validates the row on every cell change, then gives the custom methods a chance to
        ''' react to the same column and row.
        ''' </summary>
        Public Sub Grid_CellValueChanged(sender As Object, column As GridColumn, row As GridRow)

            With _cfg.Fields
                Grid_GridChanged(sender, row)

                Select Case column.ColumnName
                    ' Changing the supplier clears the chosen quote, and this handler is called
                    ' again for the quote column; that inner call does not match this case, so the
                    ' recursion stops after one level and the custom method sees both changes.
                    Case _cfg.Fields.Grid_Columns.SupplierID.ColumnName
                        row.Value(Fields.Grid_Columns.SupplierQuoteID) = Nothing
                        Grid_CellValueChanged(sender, Fields.Grid_Columns.SupplierQuoteID, row)
                        Grid_GridChanged(sender, row)
                End Select

                Try
                    ' A custom result with a user message is shown; one flagged as a screen data
                    ' exception is thrown, and anything thrown inside this Try is passed to
                    ' LogCustomMethodException.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Grid_CellValueChanged(sender, column, row)
                    If _cfg.CustomMethodResult.IsScreenDataException Then
                        Throw New ScreenDataException(_cfg.CustomMethodResult)
                    Else
                        If _cfg.CustomMethodResult.HasMessage Then
                            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                    End If
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Prepares a cell editor. For a new row (no SupplierPriceID yet) it copies the producer,
        ''' product type and stock type filter values into whichever of those cells are still empty,
        ''' so a row added under a filter starts with the same values; rows with a SupplierPriceID
        ''' are left as they are.
        ''' </summary>
        Public Sub Grid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)

            With _cfg.Fields

                If row.Value(Fields.Grid_Columns.SupplierPriceID) Is Nothing Then
                    If row.Value(Fields.Grid_Columns.ProducerID) Is Nothing Then
                        row.Value(Fields.Grid_Columns.ProducerID) = .ProducerIDFilterComboBox.SelectedValue
                    End If
                End If

                If row.Value(Fields.Grid_Columns.SupplierPriceID) Is Nothing Then
                    If row.Value(Fields.Grid_Columns.ProductTypeID) Is Nothing Then
                        row.Value(Fields.Grid_Columns.ProductTypeID) = .ProductTypeIDFilterComboBox.SelectedValue
                    End If
                End If

                If row.Value(Fields.Grid_Columns.SupplierPriceID) Is Nothing Then
                    If row.Value(Fields.Grid_Columns.StockTypeID) Is Nothing Then
                        row.Value(Fields.Grid_Columns.StockTypeID) = .StockTypeIDFilterComboBox.SelectedValue
                    End If
                End If

                ' Rebinds the combo for the column being edited. Supplier and product lists are
                ' rebound only for new rows; the quote list is loaded for the row's supplier, or
                ' bound to Nothing when no supplier is set, which together with the clearing in
                ' Grid_CellValueChanged keeps the quote tied to the supplier.
                Select Case column.ColumnName
                    Case _cfg.Fields.Grid_Columns.SupplierID.ColumnName
                        If row.Value(Fields.Grid_Columns.SupplierPriceID) Is Nothing Then
                            ' Rebind Supplier
                            Dim supplierCacheItem As CacheItem = DataLayer.Supplier_SimpleList.Get(True)
                            ' A failed cache load throws ScreenDataException; this method has no
                            ' handler of its own, so the exception goes back to its caller.
                            If (Not supplierCacheItem.Success) Then
                                Throw New ScreenDataException(supplierCacheItem)
                            End If
                            .Grid.RebindCombo(supplierCacheItem.Data)
                        End If

                    Case _cfg.Fields.Grid_Columns.SupplierQuoteID.ColumnName
                        ' The row's supplier ID goes in as the fourth lookup argument; the same
                        ' lookup in SupplierIDFilterSelector_TextChanged passes False rather than
                        ' True as the second argument.
                        If row.Value(Fields.Grid_Columns.SupplierID) IsNot Nothing Then
                            ' Rebind SupplierQuote
                            Dim quoteCacheItem As CacheItem = DataLayer.SupplierQuote.Get(Nothing, True, Nothing, row.Value(Fields.Grid_Columns.SupplierID), Nothing)
                            If (Not quoteCacheItem.Success) Then
                                Throw New ScreenDataException(quoteCacheItem)
                            End If
                            .Grid.RebindCombo(quoteCacheItem.Data)
                        Else
                            .Grid.RebindCombo(Nothing)
                        End If

                    Case _cfg.Fields.Grid_Columns.ProductID.ColumnName
                        If row.Value(Fields.Grid_Columns.SupplierPriceID) Is Nothing Then
                            ' Rebind Product
                            Dim productCacheItem As CacheItem = DataLayer.Product_SimpleList.Get(True, False, Nothing, Nothing)
                            If (Not productCacheItem.Success) Then
                                Throw New ScreenDataException(productCacheItem)
                            End If
                            .Grid.RebindCombo(productCacheItem.Data)
                        End If
                End Select
            End With

        End Sub

        ''' <summary>
        ''' Acts only on GRID_DELETEBUTTON, and works on the grid's current row rather than the row
        ''' argument.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_DELETEBUTTON"

                        ' A row not added in this session that has no SupplierPriceID is refused
                        ' with a message and nothing changes.
                        If Not .Grid.CurrentRow.IsAdded AndAlso .Grid.CurrentRow.Value(Fields.Grid_Columns.SupplierPriceID) Is Nothing Then
                            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                            Return
                        End If

                        ' Rows with no key, Nothing or DBNull, are removed at once; rows with a
                        ' key are only flagged, so pressing delete twice on a saved row unmarks it
                        ' again.
                        If .Grid.CurrentRow.Value(Fields.Grid_Columns.SupplierPriceID) Is Nothing OrElse
                            .Grid.CurrentRow.Value(Fields.Grid_Columns.SupplierPriceID) Is DBNull.Value Then

                            ' Deletes a record before saving i.e. new record that has not yet been added
                            .Grid.DeleteCurrentRow()

                        Else
                            ' Toggles the colour of the row red if marked for deletion
                            '   Saved to the DB when save button clicked
                            .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.
                                CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)

                        End If

                        ' After either branch the row is repainted, the grid is marked dirty, and
                        ' validation and permissions are recomputed, so Cancel becomes enabled,
                        ' Save follows grid validity and the rest of the screen is locked if it
                        ' was not already.
                        .Grid.RepaintCurrentRow()

                        .Grid.IsDirty = True
                        Grid_GridChanged(.Grid, .Grid.CurrentRow)

                End Select
            End With
        End Sub

        ''' <summary>
        ''' Clicking the error icon column of a row whose error flag is set shows that row's error
        ''' text, or a fallback message when the text is empty.
        ''' </summary>
        Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields
                If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso
                    CType(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG), Boolean) Then

                    If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT))
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved")
                    End If

                End If
            End With
        End Sub

#End Region

#Region "Filter Panel Event Handlers"

        ''' <summary>
        ''' Clears Grid_DATA.CacheItem and marks the filter as applied before refreshing, so the
        ''' refresh starts without the previous result set.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' Refreshes the data tables
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()

            End With
        End Sub

        ''' <summary>
        ''' Resets both the spawn parameters and every filter control, then refreshes with
        ''' IsFilterButtonClicked set to False.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' Refreshes the data tables
                Grid_DATA.CacheItem = Nothing

                ' Removes filter selection form parameters
                _cfg.SpawnParameters = New SpawnParameters

                ' Removes filter selection from form
                .DBSearchTextFilterTextBox.Value = Nothing
                .StockTypeIDFilterComboBox.SelectedValue = Nothing
                ' Supplier and product are each held twice, as an ID in Fields and as display text
                ' in the selector, so both halves are cleared together.
                .SupplierID = Nothing
                .SupplierIDFilterSelector.Value = Nothing
                .SupplierQuoteIDFilterComboBox.SelectedValue = Nothing
                .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProducerIDFilterComboBox.SelectedValue = Nothing

                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()

            End With
        End Sub

        ''' <summary>
        ''' Collapses the filter panel, then moves focus into the content panel starting from its
        ''' first control; the content panel must be a TableLayoutPanel with at least one control or
        ''' the cast or index fails.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

            ' Sets focus on the first field in the screen
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)

        End Sub

        ''' <summary>
        ''' Expands the filter panel and puts focus on the first filter.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

            ' Sets focus on the first filter in the screen
            _cfg.SelectFirstFilter()

        End Sub

        ''' <summary>
        ''' Opens the supplier selector with no preselected supplier; on any non-cancel result the
        ''' chosen ID and name are copied into the filter.
        ''' </summary>
        Public Sub SupplierIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                Dim result = App.MainForm.OpenDialog(
                    GetType(Supplier.Selector.Configuration),
                    New Supplier.Selector.SpawnParameters With {
                        .SupplierID = Nothing
                    }
                )

                If result.Result <> DialogResult.Cancel Then
                    ' The ID is stored before the display text, so if setting the text raises
                    ' SupplierIDFilterSelector_TextChanged, which reads .SupplierID, it sees the
                    ' new supplier.
                    .SupplierID = CType(result.Fields, Supplier.Selector.Fields).SupplierID
                    .SupplierIDFilterSelector.Value = CType(result.Fields, Supplier.Selector.Fields).SupplierName
                End If
            End With

        End Sub

        ''' <summary>
        ''' Opens the product selector with the current producer and product type filters as spawn
        ''' parameters; on a non-cancel result the ID goes into Fields.ProductID and the full name
        ''' into the selector text, in that order.
        ''' </summary>
        Public Sub ProductIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                Dim result = App.MainForm.OpenDialog(
                    GetType(Product.Selector.Configuration),
                    New Product.Selector.SpawnParameters With {
                        .Main_ProducerID = _cfg.Fields.ProducerIDFilterComboBox.SelectedValue,
                        .Main_ProductTypeID = _cfg.Fields.ProductTypeIDFilterComboBox.SelectedValue,
                        .ProductID = Nothing
                    }
                )

                If result.Result <> DialogResult.Cancel Then
                    .ProductID = CType(result.Fields, Product.Selector.Fields).ProductID
                    .ProductIDFilterSelector.Value = CType(result.Fields, Product.Selector.Fields).ProductFullName
                End If
            End With
        End Sub

        ''' <summary>
        ''' The pattern shared by every filter handler below. It enables the Filter button only when
        ''' Filters_IsValid passes and drops the cached grid data. Once the screen is initialised,
        ''' it also clears IsFilterButtonClicked and hides the content panel, so earlier results are
        ''' not shown until Filter is pressed again. RefreshState then sees an empty cache and
        ''' disables Edit Export Prices.
        ''' </summary>
        Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Refreshes the data tables
                    Grid_DATA.CacheItem = Nothing
                    ' Before the screen is initialised, IsFilterButtonClicked and content panel
                    ' visibility are left unchanged.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ScreenDataErrorType.ErrorOccurred, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same pattern for the stock type filter, with no dependent filter to reset.
        ''' </summary>
        Public Sub StockTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Refreshes the data tables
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
                _cfg.SetAbortAndClose(ScreenDataErrorType.ErrorOccurred, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Besides the common steps, the supplier filter drives the quote filter: the quote
        ''' selection is cleared first, then the quote list is reloaded for the chosen supplier.
        ''' </summary>
        Public Sub SupplierIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    .SupplierQuoteIDFilterComboBox.SelectedValue = Nothing
                    If .SupplierID IsNot Nothing Then
                        ' A failed quote load throws ScreenDataException, which the Catch below
                        ' turns into an abort-and-close.
                        FILTER_PANEL_DATA.SupplierQuoteID_CACHEITEM = DataLayer.SupplierQuote.Get(Nothing, False, Nothing, .SupplierID, Nothing)
                        If Not FILTER_PANEL_DATA.SupplierQuoteID_CACHEITEM.Success Then
                            Throw New ScreenDataException(FILTER_PANEL_DATA.SupplierQuoteID_CACHEITEM)
                        End If
                        WFSV.IsSuppressEvents = True
                        .SupplierQuoteIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SupplierQuoteID_CACHEITEM.Data, Global.QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.SUPPLIERQUOTEID, Global.QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.SUPPLIERQUOTENAME)
                        WFSV.IsSuppressEvents = False
                        .SupplierQuoteIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        ' With no supplier the quote combo is emptied and made read-only, so a
                        ' quote cannot be chosen without a supplier.
                        .SupplierQuoteIDFilterComboBox.Clear()
                        .SupplierQuoteIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If

                    'Refreshes the data tables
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
                _cfg.SetAbortAndClose(ScreenDataErrorType.ErrorOccurred, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same pattern for the quote filter; it changes no other filter.
        ''' </summary>
        Public Sub SupplierQuoteIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Refreshes the data tables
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
                _cfg.SetAbortAndClose(ScreenDataErrorType.ErrorOccurred, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Product type and producer both feed the product selector's spawn parameters, so changing
        ''' either clears the chosen product ID and text and re-enables the selector button before
        ''' the common steps.
        ''' </summary>
        Public Sub ProductTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    'Refreshes the data tables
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
                _cfg.SetAbortAndClose(ScreenDataErrorType.ErrorOccurred, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same pattern for the product selector text; unlike the supplier selector it resets no
        ''' dependent filter.
        ''' </summary>
        Public Sub ProductIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Refreshes the data tables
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
                _cfg.SetAbortAndClose(ScreenDataErrorType.ErrorOccurred, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Same as the product type handler: the producer also feeds the product selector, so the
        ''' selected product is cleared.
        ''' </summary>
        Public Sub ProducerIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    .ProductID = Nothing
                    .ProductIDFilterSelector.Value = Nothing
                    .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                    'Refreshes the data tables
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
                _cfg.SetAbortAndClose(ScreenDataErrorType.ErrorOccurred, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region "Grid Functions"

        ''' <summary>
        ''' Recomputes which controls are usable from the grid's dirty and valid state, where dirty
        ''' means either the data binder or the grid reports changes. The application-wide lock is
        ''' changed only when that value differs from the previous call, while Save and Cancel are
        ''' updated on every call.
        ''' </summary>
        Public Sub Grid_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            ' A static local keeps its value between calls on the same instance and starts False,
            ' so a first call on a clean grid leaves the lock untouched; a first edit (False to
            ' True) locks once, and further edits while still dirty skip the block.
            Static _isDirty As Boolean

            With _cfg.Fields
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                If _cfg.Fields.Grid.IsDirty Then isDirty = True

                Dim gridIsValid As Boolean = True
                If Grid_IsValid() = False Then gridIsValid = False

                ' While dirty the application is modal: other windows and both menus are switched,
                ' filter inputs become read-only while the filter, selector and envelope buttons
                ' are disabled; becoming clean again sets all of them back to Enabled.
                If isDirty <> _isDirty Then
                    _isDirty = isDirty
                    App.MainForm.IsModal = isDirty
                    Dim modalPermissionType As PermissionType
                    Dim modalRowPermissionType As PermissionType
                    If isDirty Then
                        modalPermissionType = PermissionType.ReadOnly
                        modalRowPermissionType = PermissionType.Disabled
                    Else
                        modalPermissionType = PermissionType.Enabled
                        modalRowPermissionType = PermissionType.Enabled
                    End If
                    App.MainForm.SetNonActiveWindows(modalPermissionType)
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType

                    .DBSearchTextFilterTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .StockTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .SupplierIDFilterSelector.ControlPermissions.ModalPermissionType = modalPermissionType
                    .SupplierIDFilterSelector_Button.ControlPermissions.ModalPermissionType = modalRowPermissionType
                    .SupplierQuoteIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .ProductTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .ProductIDFilterSelector.ControlPermissions.ModalPermissionType = modalPermissionType
                    .ProductIDFilterSelector_Button.ControlPermissions.ModalPermissionType = modalRowPermissionType
                    .ProducerIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = modalRowPermissionType
                    .FilterPanelClearButton.ControlPermissions.ModalPermissionType = modalRowPermissionType

                    .AddSupplierQuoteButton.ControlPermissions.ModalPermissionType = modalRowPermissionType
                    .EditExportPricesButton.ControlPermissions.ModalPermissionType = modalRowPermissionType
                    .ViewSupplierPriceImportButton.ControlPermissions.ModalPermissionType = modalRowPermissionType


                End If

                ' Save needs changes and a valid grid, Cancel needs only changes; for example a
                ' dirty grid with one row missing its BatchPrice enables Cancel but not Save.
                If isDirty AndAlso gridIsValid Then
                    .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                If isDirty Then
                    .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                .Grid.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Treats a disabled grid or one with no data as valid. Otherwise the grid is invalid when
        ''' any row's COLUMN_ISVALID cell is False, as written by Grid_GridChanged; hasValidation is
        ''' True in that case, so the result is its negation.
        ''' </summary>
        Public Function Grid_IsValid() As Boolean

            Dim hasValidation As Boolean

            With _cfg.Fields

                If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .Grid.Data Is Nothing Then
                    Return True
                End If

                hasValidation = .Grid.Data.AsEnumerable().Any(Function(row) (Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)).Value)

                ' When no stored flag is False but the grid is dirty, the answer comes from
                ' validating the current row directly through CurrentRow(True).
                If Not hasValidation AndAlso .Grid.IsDirty Then Return Grid_RowIsValid(.Grid.CurrentRow(True))
            End With
            Return hasValidation = False

        End Function

        ''' <summary>
        ''' A missing row fails, a row marked for deletion passes without further checks, and
        ''' otherwise quote, product, batch size and batch price must all be present with size and
        ''' price not negative. For example BatchSize 0 with BatchPrice 12.5 passes, while BatchSize
        ''' -1 fails at the size check. The supplier is not checked, and values are read through
        ''' ValidationValue.
        ''' </summary>
        Public Function Grid_RowIsValid(row As GridRow) As Boolean

            With _cfg.Fields
                If row Is Nothing Then
                    Return False

                ElseIf CType(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED), Boolean) Then
                    Return True

                ElseIf row.ValidationValue(Fields.Grid_Columns.SupplierQuoteID) Is Nothing Then
                    Return False

                ElseIf row.ValidationValue(Fields.Grid_Columns.ProductID) Is Nothing Then
                    Return False

                ElseIf row.ValidationValue(Fields.Grid_Columns.BatchSize) Is Nothing Then
                    Return False

                ElseIf row.ValidationValue(Fields.Grid_Columns.BatchPrice) Is Nothing Then
                    Return False

                ElseIf row.ValidationValue(Fields.Grid_Columns.BatchSize) < 0 Then
                    Return False

                ElseIf row.ValidationValue(Fields.Grid_Columns.BatchPrice) < 0 Then
                    Return False

                End If

            End With
            Return True
        End Function

        ''' <summary>
        ''' The flag passed to State is True when there is no cached grid data or its data is empty;
        ''' RefreshState reads HasNoGridData from the result.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
            End With
        End Function

        ''' <summary>
        ''' Recomputes the State, then resets and re-applies state permissions on the Grid tab and
        ''' Edit Export Prices button; Disabled is only ever set below, so the reset is what stops
        ''' an earlier Disabled from carrying over once data is present.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    .GridTab.ControlPermissions.ResetState()
                    .EditExportPricesButton.ControlPermissions.ResetState()

                    If _currentState.HasNoGridData Then
                        .EditExportPricesButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' Apply permissions

                    .EditExportPricesButton.ControlPermissions.ApplyPermissionType()
                    .GridTab.ControlPermissions.ApplyPermissionType()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ScreenDataErrorType.ErrorOccurred, Nothing, ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Saves grid changes through the data binder, returning at once unless the Save button is
        ''' enabled, which also covers the Alt+S path. On success the whole screen is refreshed; on
        ''' failure only the grid is reloaded and, if rows failed, the error message is shown.
        ''' </summary>
        Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)

            Dim isValidclickedOK = True
            Dim saveClickedOK = True
            Dim saveisPartialSuccess As Boolean = False

            With _cfg.Fields
                If Not .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                    Return
                End If

                If isValidclickedOK Then
                    If saveClickedOK Then
                        saveClickedOK = _cfg.DataBinder.Grid_Save()
                    End If
                    If .Grid.IsPartialSuccess Then
                        saveisPartialSuccess = True
                    End If

                    If .Grid.HasError Then
                        ' The message carries the failed-row count, so an ErrorCount of 3 gives "3
                        ' record(s) could not be saved. ..."; it is set to Nothing when there are
                        ' no errors so an earlier message is not shown again.
                        .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                    Else
                        .Grid.SaveErrorMessage = Nothing
                    End If
                End If

                If isValidclickedOK And saveClickedOK Then
                    ' Successfully saved
                    _cfg.Refresh()

                Else
                    If isValidclickedOK Then
                        ' Save failed
                        _cfg.DataBinder.Refresh_Grid()
                        If .Grid.HasError Then
                            MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
                        End If
                    End If

                End If
            End With
        End Sub

        ''' <summary>
        ''' Calls _cfg.Refresh, the same call made after a successful save.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Leaving the grid while it is invalid deletes the current row only if it is the grid's
        ''' new row; other rows, even invalid ones, are kept.
        ''' </summary>
        Friend Sub Grid_Leave(sender As Object, e As EventArgs)

            With _cfg.Fields

                If Not Grid_IsValid() AndAlso .Grid.CurrentRow IsNot Nothing AndAlso .Grid.CurrentRow.IsNewRow Then
                    .Grid.DeleteCurrentRow()
                End If
            End With

        End Sub

#End Region

    End Class

End Namespace
