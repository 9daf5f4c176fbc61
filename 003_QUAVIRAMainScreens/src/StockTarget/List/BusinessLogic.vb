' Drives the stock target list screen: it reacts to the filter panel, the grid and the keyboard,
' and decides which controls are enabled. A filter change discards the cached grid data, hides the
' content panel and calls RefreshState, so the user must press Filter again before results show.
' Grid edits run through Grid_GridChanged and Grid_RefreshControlPermissions. Those put the main
' form into modal mode while the grid is dirty, making filters and menus view-only and enabling
' Save and Cancel. Save, Cancel, filter and dialog actions end in _cfg.Refresh, which reloads the
' screen from the current filter values.
Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Base.ScreenWindowDock
Imports CloudStreet.WinForms.Base.MainForm
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Silos.Product
Imports QUAVIRA.Common.DAL.Silos.StockTarget
Imports QUAVIRA.Common.Extensions
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.SalesOrderItem
Imports QUAVIRA.Main.Screens.SupplierSalesOrderItem

Namespace StockTarget.List
Public Class BusinessLogic


#Region " ################################################ PRIVATE CONFIG ############################################################"

    ''' <summary>
    ''' Screen configuration that owns the fields, the data binder, the spawn parameters and the
    ''' abort/close status; every handler works through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Snapshot built by RefreshState from GetState; it stays Nothing until RefreshState first
    ''' runs.
    ''' </summary>
    Private _currentState As State

#End Region


#Region " ################################################ INSTANCING ###############################################################"


    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub


#End Region


#Region " ################################################# EVENT HANDLERS FOR OTHER SCREENS #############################################################"

    ''' <summary>
    ''' Opens the stock target editor seeded with the current location, default stock location and
    ''' product filters. Afterwards the screen reloads only when nothing is dirty, because a refresh
    ''' is also how CancelButton_Click discards edits, so refreshing here would drop unsaved grid
    ''' changes.
    ''' </summary>
    Public Sub ADDSTOCKTARGETBUTTON_Click(sender As Object, e As EventArgs)

        With _cfg.Fields
            Dim ScreenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters With {
                                                            .DefaultStockLocationID = _cfg.Fields.DefaultStockLocationIDFilterComboBox.SelectedValue,
                                                            .LocationID = _cfg.Fields.LocationIDFilterComboBox.SelectedValue,
                                                            .ProductID = _cfg.Fields.ProductID
                                                        })
            'Refresh current screen only if ThisScreen is not dirty.
            If Not _cfg.DataBinder.IsDirty Then _cfg.Refresh()
        End With

    End Sub

#End Region


#Region "#################################################### EVENT HANDLERS FOR CONTROLS #########################################################################"


    ''' <summary>
    ''' Builds the Excel report from the same filter values the grid uses, including the hidden
    ''' ProductID and SupplierID that the selector dialogs store beside their display text. Both
    ''' error paths log the exception first; a CacheItemException shows its own user message, and
    ''' any other error shows a generic prefix with the exception text.
    ''' </summary>
    Public Sub ExportReportButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields
            Try
                Dim Helper As New ReportHelper(New Common.Reports.StockTarget.Excel.Report(.DBSearchTextFilterTextBox.Value, .LocationIDFilterComboBox.SelectedValue, .DefaultStockLocationIDFilterComboBox.SelectedValue, .ProducerIDFilterComboBox.SelectedValue, .ProductID, .SupplierID))
                ' OpenAsExcel returning False is a handled failure that is reported through the
                ' helper's ErrorMessage rather than thrown.
                If Not Helper.OpenAsExcel Then MessageBoxHelper.ShowOK(Helper.ErrorMessage)
            Catch ex As Common.Structures.CacheItemException
                MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                Return
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message)
                Return
            End Try
        End With

    End Sub


    ''' <summary>
    ''' Keyboard shortcuts for the screen. F12, F11 and F4 only move focus or highlight a button,
    ''' while the Alt combinations also run the button's handler, but only when that button's
    ''' current permission is Normal. The grid shortcuts act only on the "Grid" tab. Each matched
    ''' key returns at once, so only one shortcut fires per key press.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)

        Try

            With _cfg

                'F18 doesn't work as stbf doesn't grab focus.
                If e.KeyCode = Keys.F12 Then
                    If .Fields.Tabs.SelectedTab = "Grid" Then _cfg.Fields.GridSaveButton.Select()
                    Return

                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Normal Then
                        If .Fields.Tabs.SelectedTab = "Grid" Then
                            .Fields.GridSaveButton.Select()
                            .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                        End If
                    End If
                    Return

                ElseIf e.KeyCode = Keys.F11 Then
                    If .Fields.Tabs.SelectedTab = "Grid" Then _cfg.Fields.GridCancelButton.Select()
                    Return

                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Normal Then
                        If .Fields.Tabs.SelectedTab = "Grid" Then
                            .Fields.GridCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                    Return

                ElseIf e.KeyCode = Keys.F4 Then
                    ' A zero-width expanded filter column means the panel is collapsed, so the
                    ' expand button is highlighted; otherwise the collapse button is.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    Return

                ElseIf e.Alt And e.KeyCode = Keys.F Then
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Normal Then
                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Return

                ElseIf e.Alt And e.KeyCode = Keys.L Then
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Normal Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                    Return
                End If

            End With

        Catch ex As ScreenDataException
            ' A ScreenDataException carries its own error type and user message into the abort;
            ' any other exception is recorded as an application error. The Finally block then
            ' closes the screen only if an abort was flagged.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.APPLICATION_ERROR, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub


    ''' <summary>
    ''' Loads the grid when its tab is shown. By De Morgan, the reload happens when the screen is
    ''' not yet initialised, the grid has unsaved edits, or Grid_DATA is no longer valid. Example:
    ''' an initialised screen with a clean grid and valid data skips the reload and keeps the rows
    ''' already shown.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)

        If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

        If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid Then
            _cfg.DataBinder.Refresh_Grid()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Normal
        End If

    End Sub


    ''' <summary>
    ''' Called after any grid edit. It stores the row's validity in the hidden COLUMN_ISVALID
    ''' column, which Grid_IsValid later queries across all rows, then recomputes the Save and
    ''' Cancel and modal permissions.
    ''' </summary>
    Public Sub Grid_GridChanged(ByVal sender As Object, ByVal row As GridRow)

        If row IsNot Nothing Then
            row(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
        End If
        Grid_RefreshControlPermissions(UserInteractionType.GridChange, _cfg.Fields.Grid.Name)

    End Sub


    ''' <summary>
    ''' Edit opens the editor for the row's StockTargetID and then always refreshes. Delete either
    ''' removes a row that has no database ID or toggles COLUMN_ISDELETED on a saved row, so a
    ''' second click undoes the mark. Either way the grid is marked dirty so Save and Cancel become
    ''' available.
    ''' </summary>
    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

        With _cfg.Fields
            Select Case buttonName
                Case "GRID_EDITSTOCKTARGETBUTTON"
                    If row(Fields.Grid_Columns.StockTargetID) Is Nothing Then Return
                    Dim ScreenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters With {
                                                                    .StockTargetID = row(Fields.Grid_Columns.StockTargetID)
                                                                })
                    _cfg.Refresh()
                Case "GRID_DELETEBUTTON"
                    ' A row that was not added in this session but has a Nothing ID cannot be
                    ' mapped to a database record, so it is refused. A DBNull ID falls through to
                    ' the physical removal below.
                    If Not .Grid.CurrentRow(False).IsAdded AndAlso .Grid.CurrentRow(False).Value(Fields.Grid_Columns.StockTargetID) Is Nothing Then
                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                        Exit Select
                    End If

                    If .Grid.CurrentRow(False).Value(Fields.Grid_Columns.StockTargetID) Is Nothing _
                            OrElse .Grid.CurrentRow(False).Value(Fields.Grid_Columns.StockTargetID) Is DBNull.Value Then
                        .Grid.DeleteCurrentRow()
                    Else
                        ' Marking rather than removing keeps the row visible until Save, so the
                        ' data binder can issue the delete.
                        .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                    End If

                    .Grid.RepaintCurrentRow()
                    .Grid.IsDirty = True
                    ' Rerunning the change handler refreshes the row's validity and switches the
                    ' screen into its dirty, modal permission state.
                    Grid_GridChanged(.Grid, .Grid.CurrentRow(False))
            End Select

        End With

    End Sub


    ''' <summary>
    ''' Only a click on the error button column of a row whose error flag is set shows anything. An
    ''' empty error text falls back to a fixed message instead of showing a blank box.
    ''' </summary>
    Friend Sub Grid_RowClick(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)

        With _cfg.Fields
            If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) _
                     AndAlso row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then
                If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)))
                Else
                    MessageBoxHelper.ShowOK("The error message could not be retrieved")
                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' A double-click counts as pressing the row's edit button, under the same permission rules as
    ''' that button. It is allowed when the button is Normal, or in DataMode when the button is not
    ''' a data action and is not modal-restricted.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)

        With _cfg.Fields
            If Fields.Grid_Columns.EditStockTargetButton.ControlPermissions.CurrentPermissionType = PermissionType.Normal _
                OrElse (Fields.Grid_Columns.EditStockTargetButton.ControlPermissions.CurrentPermissionType = PermissionType.DataMode _
                    AndAlso Not Fields.Grid_Columns.EditStockTargetButton.IsDataAction _
                    AndAlso Not Fields.Grid_Columns.EditStockTargetButton.ControlPermissions.IsModal) Then

                Grid_ButtonClick(sender, "GRID_EDITSTOCKTARGETBUTTON", row)
            End If

        End With

    End Sub

    ''' <summary>
    ''' Clearing the cache item makes the refresh fetch fresh data for the current filters, and the
    ''' flag records that the user explicitly asked for results.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()
        End With

    End Sub


    ''' <summary>
    ''' Resets every filter back to empty, including the hidden ProductID and SupplierID values
    ''' behind the selector text boxes, and replaces the spawn parameters so values passed in when
    ''' the screen opened do not come back on refresh.
    ''' </summary>
    Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            _cfg.SpawnParameters = New SpawnParameters
            .DBSearchTextFilterTextBox.Value = Nothing
            .LocationIDFilterComboBox.SelectedValue = Nothing
            .DefaultStockLocationIDFilterComboBox.SelectedValue = Nothing
            .ProducerIDFilterComboBox.SelectedValue = Nothing
            .ProductID = Nothing
            .ProductIDFilterSelector.Value = Nothing
            .SupplierID = Nothing
            .SupplierIDFilterSelector.Value = Nothing
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()
        End With

    End Sub


    ''' <summary>
    ''' After collapsing the filter panel, focus moves to the first control in the content panel so
    ''' keyboard users are not left on a hidden control.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)

    End Sub


    Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()

    End Sub


    ''' <summary>
    ''' The product selector is seeded with the producer filter. On any result other than Cancel,
    ''' the product ID is kept for querying and the full name is shown in the selector box.
    ''' </summary>
    Public Sub ProductIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields
            Dim s = App.MainForm.OpenDialog(GetType(Product.Selector.Configuration), New Product.Selector.SpawnParameters With {
                                                    .Main_ProducerID = _cfg.Fields.ProducerIDFilterComboBox.SelectedValue,
                                                    .ProductID = Nothing
                                                })
            If s.Result <> DialogResult.Cancel Then
                .ProductID = CType(s.Fields, Product.Selector.Fields).ProductID
                .ProductIDFilterSelector.Value = CType(s.Fields, Product.Selector.Fields).ProductFullName
            End If

        End With

    End Sub

    ''' <summary>
    ''' On any result other than Cancel, the supplier ID is kept for querying and the supplier name
    ''' is shown in the selector text box.
    ''' </summary>
    Public Sub SupplierIDFilterSelector_Button_Click(sender As Object, e As EventArgs)

        With _cfg.Fields
            Dim s = App.MainForm.OpenDialog(GetType(Supplier.Selector.Configuration), New Supplier.Selector.SpawnParameters With {
                                                     .SupplierID = Nothing
                                                 })
            If s.Result <> DialogResult.Cancel Then
                .SupplierID = CType(s.Fields, Supplier.Selector.Fields).SupplierID
                .SupplierIDFilterSelector.Value = CType(s.Fields, Supplier.Selector.Fields).SupplierName
            End If

        End With

    End Sub


    ' ReSharper disable once UnusedParameter.Global
    Public Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' Pattern shared by every filter-change handler. The Filter button is enabled only while
        ' Filters_IsValid holds, the cached grid data is discarded, and on an initialised screen
        ' the results are hidden and the filter-clicked flag cleared. That prevents stale rows
        ' from appearing to match the new filter. RefreshState then disables Export because there
        ' is no grid data.
        Try


            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Normal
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

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.APPLICATION_ERROR, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try


    End Sub


    ''' <summary>
    ''' Changing the location invalidates the default stock location, so that combo is emptied. It
    ''' is then either repopulated with the stock locations of the new location or cleared and put
    ''' into DataMode when no location is selected.
    ''' </summary>
    Public Sub LocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try


            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Normal
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                .DefaultStockLocationIDFilterComboBox.SelectedValue = Nothing
                If .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' A failed lookup is turned into a ScreenDataException, which the catch below
                    ' converts into an abort and close of the screen.
                    FILTER_PANEL_DATA.DefaultStockLocationID_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(Nothing, .LocationIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.DefaultStockLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.DefaultStockLocationID_CACHEITEM)
                    ' IsSuppressEvents is held True only while the dependent combo is filled with
                    ' the new list, and reset straight afterwards.
                    WFSV.IsSuppressEvents = True
                    .DefaultStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.DefaultStockLocationID_CACHEITEM.Data, Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)
                    WFSV.IsSuppressEvents = False
                    .DefaultStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Normal
                Else
                    .DefaultStockLocationIDFilterComboBox.Clear()
                    .DefaultStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.DataMode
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
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.APPLICATION_ERROR, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try


    End Sub

    ' ReSharper disable once UnusedParameter.Global
    Public Sub DefaultStockLocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' Same filter-change pattern: it re-checks filter validity, drops the cached grid data and
        ' hides stale results.
        Try

            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Normal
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

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.APPLICATION_ERROR, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try


    End Sub


    ''' <summary>
    ''' The product selector is seeded by producer, so a producer change clears the chosen product
    ''' ID and its text. It then re-enables the selector button before applying the usual
    ''' filter-change steps.
    ''' </summary>
    Public Sub ProducerIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try


            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Normal
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                .ProductID = Nothing
                .ProductIDFilterSelector.Value = Nothing
                .ProductIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Normal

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
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.APPLICATION_ERROR, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try


    End Sub

    ' ReSharper disable once UnusedParameter.Global
    Public Sub ProductIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' Same filter-change pattern for product text edits: it re-validates the filters, discards
        ' cached rows and hides results until Filter is pressed.
        Try


            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Normal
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

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.APPLICATION_ERROR, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try


    End Sub

    ' ReSharper disable once UnusedParameter.Global
    Public Sub SupplierIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' Same filter-change pattern for supplier text edits: it re-validates the filters,
        ' discards cached rows and hides results until Filter is pressed.
        Try

            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Normal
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

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.APPLICATION_ERROR, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub


#End Region


#Region "############################################ STATE #######################################################################"


    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    ''' <summary>
    ''' HasNoGridData is True when there is no cache item or its data is empty, so both "never
    ''' loaded" and "loaded but no matches" count as no data.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
        End With
    End Function

    ''' <summary>
    ''' Recomputes the state and re-derives the state-driven permissions. Each control is reset
    ''' first so that a Disabled state from an earlier call does not persist, then Export is
    ''' disabled when there is no grid data, and both controls apply the result.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields

                _currentState = GetState()
                .GridTab.ControlPermissions.ResetState()
                .ExportReportButton.ControlPermissions.ResetState()

                If _currentState.HasNoGridData Then .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()

            End With


        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(CloudStreet.WinForms.Constants.ErrorTypes.APPLICATION_ERROR, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub


#End Region


#Region " ################################################ CUSTOM EVENT HANDLERS ############################################################"

    ''' <summary>
    ''' Saves grid edits. The permission guard matters because the Alt+S shortcut calls this
    ''' directly with Nothing arguments. On success the whole screen reloads. On failure only the
    ''' grid is reloaded and a message reports the failed count; for example, with three failed rows
    ''' it reads "3 record(s) could not be saved...".
    ''' </summary>
    Public Sub GridSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim bFilterButtonClickedFalse As Boolean = True
        Dim saves As Boolean = True
        Dim bPartialSuccess As Boolean = False

        With _cfg.Fields
            If Not .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Normal Then Exit Sub
            ' bFilterButtonClickedFalse starts True and nothing here changes it, so the save
            ' branch always runs once the permission check passes.
            If bFilterButtonClickedFalse Then
                If saves Then saves = _cfg.DataBinder.Grid_Save()
                If .Grid.IsPartialSuccess Then bPartialSuccess = True
                If .Grid.HasError Then
                    .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                Else
                    .Grid.SaveErrorMessage = Nothing
                End If
            End If

            ' A False result from Grid_Save leads to the grid-only reload below, so the error rows
            ' and their messages stay visible.
            If bFilterButtonClickedFalse And saves Then
                _cfg.Refresh()
            Else
                If bFilterButtonClickedFalse Then
                    _cfg.DataBinder.Refresh_Grid()
                    If .Grid.HasError Then MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
                End If
            End If

        End With

    End Sub


    ''' <summary>
    ''' Cancel discards unsaved grid edits simply by reloading the screen from the data source.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields
            _cfg.Refresh()
        End With

    End Sub


    ''' <summary>
    ''' Runs when focus leaves the grid, so an abandoned new row that fails validation is not left
    ''' behind.
    ''' </summary>
    Friend Sub Grid_Leave(ByVal sender As Object, ByVal e As EventArgs)

        '----------------------------------------------------------------------
        'If control exits whilst in Add new Row Mode, then delete row or disable controls
        '----------------------------------------------------------------------

        With _cfg.Fields
            If Not Grid_IsValid() AndAlso .Grid.CurrentRow(False) IsNot Nothing AndAlso .Grid.CurrentRow(False).IsNewRow Then
                .Grid.DeleteCurrentRow()
            End If
        End With

    End Sub



#End Region


#Region " ################################################ HELPERS && LOGIC #############################################################"


    ''' <summary>
    ''' Derives the screen's modal state from whether the binder or the grid is dirty. The expensive
    ''' block runs only when that dirty flag differs from the value remembered in a Static local,
    ''' which persists per instance and starts False. Example: the first edit turns dirty from False
    ''' to True, so the form goes modal, filters and menus become view-only, and the Filter, Clear,
    ''' Add and Export buttons are disabled. Save and Cancel are recalculated on every call.
    ''' </summary>
    Public Sub Grid_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        With _cfg.Fields
            Dim gridIsDirty As Boolean = _cfg.DataBinder.IsDirty
            If _cfg.Fields.Grid.IsDirty Then gridIsDirty = True
            Static _gridIsDirty As Boolean

            Dim gridIsValid As Boolean = True
            If Not Grid_IsValid() Then gridIsValid = False

            'Only refresh permissions if dirty state has changed...
            If gridIsDirty <> _gridIsDirty Then
                ' The new dirty value is stored before anything else so later calls compare
                ' against it.
                _gridIsDirty = gridIsDirty

                'Set Modal state which will refresh all control states...
                App.MainForm.IsModal = gridIsDirty    'Must set this before other modal calls

                'Modal state isn't refreshed automatically.
                Dim newModelPermissionType As PermissionType
                ' The model type covers controls that may stay visible but read-only while editing
                ' (DataMode), and the data-mode type covers actions that must be fully Disabled.
                ' Both return to Normal once the grid is clean.
                Dim newModalDataModePermissionType As PermissionType
                If gridIsDirty Then
                    newModelPermissionType = PermissionType.DataMode
                    newModalDataModePermissionType = PermissionType.Disabled
                Else
                    newModelPermissionType = PermissionType.Normal
                    newModalDataModePermissionType = PermissionType.Normal
                End If

                'Change the modal state of controls that CAN be view only when modal. USED FOR SAVE/CANCEL BUTTONS...
                App.MainForm.SetNonActiveWindows(newModelPermissionType)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = newModelPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = newModelPermissionType

                'Change the modal state of all other controls that can be view only and CAN NOT edit data directly on the screen...
                .DBSearchTextFilterTextBox.ControlPermissions.ModalPermissionType = newModelPermissionType
                .LocationIDFilterComboBox.ControlPermissions.ModalPermissionType = newModelPermissionType
                .DefaultStockLocationIDFilterComboBox.ControlPermissions.ModalPermissionType = newModelPermissionType
                .ProducerIDFilterComboBox.ControlPermissions.ModalPermissionType = newModelPermissionType
                .ProductIDFilterSelector.ControlPermissions.ModalPermissionType = newModelPermissionType
                .ProductIDFilterSelector_Button.ControlPermissions.ModalPermissionType = newModalDataModePermissionType
                .SupplierIDFilterSelector.ControlPermissions.ModalPermissionType = newModelPermissionType
                .SupplierIDFilterSelector_Button.ControlPermissions.ModalPermissionType = newModalDataModePermissionType
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = newModalDataModePermissionType
                .FilterPanelClearButton.ControlPermissions.ModalPermissionType = newModalDataModePermissionType
                .AddStockTargetButton.ControlPermissions.ModalPermissionType = newModalDataModePermissionType
                .ExportReportButton.ControlPermissions.ModalPermissionType = newModalDataModePermissionType
                Fields.Grid_Columns.EditStockTargetButton.ControlPermissions.ModalPermissionType = newModelPermissionType
            End If

            ' Save needs both unsaved changes and a valid grid, while Cancel needs only unsaved
            ' changes.
            If gridIsDirty AndAlso gridIsValid Then
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Normal
            Else
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            If gridIsDirty Then
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Normal
            Else
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            .Grid.ApplyPermissionType()
        End With

    End Sub


    ''' <summary>
    ''' A disabled grid or a grid with no data counts as valid. Otherwise any row whose
    ''' COLUMN_ISVALID is False makes the grid invalid. A row with a null flag is not counted,
    ''' because Not on a null Boolean? stays null and the Where clause treats it as False. When no
    ''' rows fail and the grid is dirty, the current row is checked as well.
    ''' </summary>
    Public Function Grid_IsValid() As Boolean

        With _cfg.Fields


            Dim isValid As Boolean = False

            If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .Grid.Data Is Nothing Then
                Return True
            End If
            Dim query = From row As DataRow In .Grid.Data
                       Where Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)

            If Not query.Any Then
                isValid = True
            End If

            If isValid AndAlso .Grid.IsDirty Then
                Return Grid_RowIsValid(.Grid.CurrentRow(True))
            End If

            Return isValid

        End With

    End Function


    ''' <summary>
    ''' Returns False only for a missing row. A row marked deleted returns True before any other
    ''' check, and every other row also returns True.
    ''' </summary>
    Public Function Grid_RowIsValid(ByVal row As GridRow) As Boolean

        With _cfg.Fields

            If row Is Nothing Then
                Return False
            End If

            If CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) Then
                Return True
            End If


            Return True

        End With


    End Function

#End Region


End Class
End Namespace
