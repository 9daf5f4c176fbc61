' Runs a stocktake details screen. It handles button clicks, keyboard shortcuts, filter edits and
' grid events, and enables or locks controls according to the stocktake's state and whether the
' user has unsaved edits. Every handler works through the Configuration given to the constructor,
' reading controls from its Fields and calling its DataBinder, Refresh and abort methods, so that
' object carries all shared state. Permissions come in two layers: RefreshState and
' RefreshState_Grid set state permissions from GetState, and Main_RefreshControlPermissions sets
' modal permissions when the screen's dirty status flips. Filter edits drop the three grid caches
' and hide the content until Filter is pressed, and the RefreshGrids_ handlers then reload only
' what is needed.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR.DataLayer
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Helpers


Namespace StockTake.Details

  Public Class BusinessLogic
    ''' <summary>
    ''' The screen's Configuration. It is assigned once in the constructor and every method reaches
    ''' controls, the data binder and screen-level operations through it.
    ''' </summary>
    Private _cfg As Configuration

#Region "State"
    ''' <summary>
    ''' The state last computed by RefreshState. RefreshState_Grid calls GetState directly rather
    ''' than reading this field, so the grid columns always follow the current field values.
    ''' </summary>
    Private _currentState As State
    ''' <summary>
    ''' Exposes the state captured during the most recent RefreshState run. It is Nothing until
    ''' RefreshState has run once.
    ''' </summary>
    Friend ReadOnly Property CurrentState() As State
      Get
        Return _currentState
      End Get
    End Property
#End Region

    Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

#Region "Post Initialisation Methods"

    ''' <summary>
    ''' Any tab switch runs a full configuration refresh. The RefreshGrids_ handlers below then
    ''' reload only the grids whose cache or dirty check fails.
    ''' </summary>
    Friend Sub TabChanged(sender As Object, e As EventArgs)
      _cfg.Refresh()
    End Sub

#End Region

#Region "Other Buttons"

#Region "UI Button Methods"
    Sub ADDSTOCKTAKEITEMBUTTON_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        ' Opens the item editor as a dialog, pre-filled with the screen's location, product, stock
        ' location filter and stocktake, so a new item starts in the context currently filtered.
        Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(StockTakeItem.Editor.Configuration), New StockTakeItem.Editor.SpawnParameters() With {
          .LocationID = _cfg.Fields.LocationID,
          .ProductID = _cfg.Fields.ProductID,
          .StockLocationID = _cfg.Fields.StockLocationIDFilterComboBox.SelectedValue,
          .StocktakeID = _cfg.Fields.StocktakeID})

        ' Skipped while the screen has unsaved edits, so a reload cannot discard them. Confirming
        ' the dialog refreshes. Cancelling refreshes only when the result reports row-version
        ' validation, and a cancel always returns focus to the first filter. Example: a Cancel
        ' carrying row-version validation both refreshes and selects the first filter.
        If Not _cfg.DataBinder.IsDirty Then
          If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then _cfg.Refresh()
          If result.Result = DialogResult.Cancel Then _cfg.SelectFirstFilter()
        End If
      End With
    End Sub
    Sub VIEWSTOCK_MOVEMENTBUTTON_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        ' Opens the movement list from the stocktake's AddedDateTime for the same location,
        ' product and stock location filter, with movement type 9 and both IsCurrent and
        ' IsOurStock False.
        App.MainForm.OpenScreen(GetType(Stock_Movement.List.Configuration), New Stock_Movement.List.SpawnParameters() With {
          .DateFrom = _cfg.Fields.AddedDateTime,
          .IsCurrent = False,
          .IsOurStock = False,
          .LocationID = _cfg.Fields.LocationID,
          .MovementTypeID = 9,
          .ProductID = _cfg.Fields.ProductID,
          .StockLocationID = _cfg.Fields.StockLocationIDFilterComboBox.SelectedValue}, False)
      End With
    End Sub

    Sub ConfirmStockTakeButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        ' The Boolean result is ignored because ConfirmStockTake shows its own messages and
        ' refreshes the screen itself.
        _cfg.BusinessLogic.ConfirmStockTake()
      End With
    End Sub

    Sub DiscardStockTakeButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        ' DiscardStockTake closes the screen itself on success, so nothing follows this call.
        _cfg.BusinessLogic.DiscardStockTake()
      End With
    End Sub


    Sub ExportStocktakeItemReportButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Try
          ' Builds the item report from the same filter values the grid uses: search text, stock
          ' location, product, both checkboxes and the stocktake id.
          Dim reportHelper As New ReportHelper(New QUAVIRA.Common.Reports.StockTakeItem.Excel.Report(.DBSearchTextFilterTextBox.Value,
                                                                                                .StockLocationIDFilterComboBox.SelectedValue,
                                                                                                .ProductID,
                                                                                                .IsNotEmptyLocationFilterCheckBox.IsChecked.Value,
                                                                                                .StocktakeID,
                                                                                                .IsNotAsPlannedFilterCheckBox.IsChecked.Value))
          ' OpenAsExcel reports failure by returning False and exposing ErrorMessage. Thrown
          ' errors are logged first; a CacheItemException shows its own user message, and any
          ' other exception shows a generic prefix followed by ex.Message.
          If Not reportHelper.OpenAsExcel(Nothing, Nothing) Then
            MessageBoxHelper.ShowOK(reportHelper.ErrorMessage, False)
          End If
        Catch ex As CacheItemException
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message, False)
        End Try
      End With
    End Sub

    Sub ExportStocktakeItem_TotalsReportButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Try
          ' Unlike the item report, the totals report takes no stock location argument. The rest
          ' of its filters and its error handling are the same as above.
          Dim reportHelper As New ReportHelper(New QUAVIRA.Common.Reports.StockTakeItem_Totals.Excel.Report(.DBSearchTextFilterTextBox.Value,
                                                                                                .ProductID,
                                                                                                .IsNotEmptyLocationFilterCheckBox.IsChecked.Value,
                                                                                                .StocktakeID,
                                                                                                .IsNotAsPlannedFilterCheckBox.IsChecked.Value))
          If Not reportHelper.OpenAsExcel(Nothing, Nothing) Then
            MessageBoxHelper.ShowOK(reportHelper.ErrorMessage, False)
          End If
        Catch ex As CacheItemException
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          MessageBoxHelper.ShowOK("The report could not be produced: " & ex.Message, False)
        End Try
      End With
    End Sub
#End Region

    ''' <summary>
    ''' Maps shortcuts. F12 and F11 only move focus to Save or Cancel on the Main tab. Alt+S and
    ''' Alt+C also run the click, but only when that button's permission is Allow. F4 highlights
    ''' expand or collapse. Alt+F and Alt+L run Filter and Clear when permitted. In each condition,
    ''' = binds tighter than And, so it reads Alt And (KeyCode = key).
    ''' </summary>
    Sub KeyDown(e As KeyEventArgs)
      Try

        With _cfg

          If e.KeyCode = Keys.F12 Then
            If .Fields.Tabs.SelectedTab = "Main" Then
              _cfg.Fields.MainSaveButton.Select()
            End If

          ElseIf e.Alt And e.KeyCode = Keys.S Then
            If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
              If .Fields.Tabs.SelectedTab = "Main" Then
                .Fields.MainSaveButton.Select()
                .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
              End If
            End If
          ElseIf e.KeyCode = Keys.F11 Then
            If .Fields.Tabs.SelectedTab = "Main" Then
              _cfg.Fields.MainCancelButton.Select()
            End If
          ElseIf e.Alt And e.KeyCode = Keys.C Then
            If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
              If .Fields.Tabs.SelectedTab = "Main" Then
                .Fields.MainCancelButton.Select()
                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
              End If
            End If

          ElseIf e.KeyCode = Keys.F4 Then
            ' A filter column width of 0 means the panel is collapsed, so F4 points the user at
            ' the expand button; any other width points at collapse.
            If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then  'Filter panel is not expanded
              _cfg.Fields.FilterPanelExpandButton.Highlight()
            Else
              _cfg.Fields.FilterPanelCollapseButton.Highlight()
            End If
          ElseIf e.Alt And e.KeyCode = Keys.F Then
            If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
              .Fields.FilterPanelFilterButton.Select()
              .BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If
          ElseIf e.Alt And e.KeyCode = Keys.L Then
            If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
              .Fields.FilterPanelClearButton.Select()
              .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If
          End If
        End With
      Catch ex As ScreenDataException
        ' A ScreenDataException passes its own error type and messages. Any other exception is
        ' recorded as error 19 with the exception object. Finally then escalates whenever the
        ' abort flag is set, including a flag set before this call.
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
      End Try
    End Sub

#End Region

#Region "Data Changed  - dirty screen for data changed except in grids"

#End Region

#Region "Init Event Methods"

#End Region

#Region "Init Lookup Data Event Methods"
    ''' <summary>
    ''' Initialises the grid lazily on first use and reapplies column state on every call. Data is
    ''' reloaded unless three things all hold: the screen is initialised, the grid has no pending
    ''' edits and the cached data is valid. Example: after a filter change clears the cache, the
    ''' same clean grid reloads and its dependency permission is set back to Allow.
    ''' </summary>
    Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
      If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
      _cfg.BusinessLogic.RefreshState_Grid()

      If Not (_cfg.IsInitialised AndAlso
              Not _cfg.Fields.Grid.IsDirty AndAlso
              Grid_DATA.IsValid) Then

        _cfg.DataBinder.Refresh_Grid()
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Allow
      End If
    End Sub
    ''' <summary>
    ''' Same lazy initialise and reload rule as the Main tab, but this grid has no state-driven
    ''' column permissions to reapply first.
    ''' </summary>
    Sub RefreshGrids_StocktakeItem_TotalsTab(sender As Object, e As EventArgs)
      If Not _cfg.Fields.StocktakeItem_TotalsGrid.IsInitialised Then _cfg.Fields.StocktakeItem_TotalsGrid.Initialise()
      If Not (_cfg.IsInitialised AndAlso
              Not _cfg.Fields.StocktakeItem_TotalsGrid.IsDirty AndAlso
              StocktakeItem_TotalsGrid_DATA.IsValid) Then

        _cfg.DataBinder.Refresh_StocktakeItem_TotalsGrid()
        _cfg.Fields.StocktakeItem_TotalsGrid.ControlPermissions.DependencyPermissionType = PermissionType.Allow
      End If
    End Sub
    ''' <summary>
    ''' Same reload rule again, applied to the invalid-correction grid and its own cache.
    ''' </summary>
    Sub RefreshGrids_StocktakeItem_InvalidCorrectionTab(sender As Object, e As EventArgs)
      If Not _cfg.Fields.StocktakeItem_InvalidCorrectionGrid.IsInitialised Then _cfg.Fields.StocktakeItem_InvalidCorrectionGrid.Initialise()
      If Not (_cfg.IsInitialised AndAlso
              Not _cfg.Fields.StocktakeItem_InvalidCorrectionGrid.IsDirty AndAlso
              StocktakeItem_InvalidCorrectionGrid_DATA.IsValid) Then

        _cfg.DataBinder.Refresh_StocktakeItem_InvalidCorrectionGrid()
        _cfg.Fields.StocktakeItem_InvalidCorrectionGrid.ControlPermissions.DependencyPermissionType = PermissionType.Allow
      End If
    End Sub
#End Region

#Region "RefreshState Methods"

    ''' <summary>
    ''' Order matters here: reset clears the state permissions from a previous pass, the state rules
    ''' set new ones, then apply pushes them to the columns. Without the reset, a Deny from an
    ''' earlier state would persist.
    ''' </summary>
    Sub RefreshState_Grid()
      Try
        With _cfg.Fields
          Dim currentState As State = GetState()

          .Grid.ControlPermissions.ResetState()
          Fields.Grid_Columns.ProductID.ControlPermissions.ResetState()
          Fields.Grid_Columns.ProductFullName.ControlPermissions.ResetState()
          Fields.Grid_Columns.StockLocationID.ControlPermissions.ResetState()
          Fields.Grid_Columns.StockLocationName.ControlPermissions.ResetState()
          Fields.Grid_Columns.ActualItemQty.ControlPermissions.ResetState()


          ' When IsNotUnconfirmed holds, the grid goes Modal, the ProductID and StockLocationID
          ' columns are denied and ActualItemQty goes Modal. When IsUnconfirmed holds, the name
          ' columns are denied instead, leaving the ID columns for editing. If neither flag is
          ' set, no rule applies.
          If currentState.IsNotUnconfirmed Then .Grid.ControlPermissions.StatePermissionType = PermissionType.Modal
          If currentState.IsNotUnconfirmed Then Fields.Grid_Columns.ProductID.ControlPermissions.StatePermissionType = PermissionType.Deny
          If currentState.IsNotUnconfirmed Then Fields.Grid_Columns.StockLocationID.ControlPermissions.StatePermissionType = PermissionType.Deny
          If currentState.IsNotUnconfirmed Then Fields.Grid_Columns.ActualItemQty.ControlPermissions.StatePermissionType = PermissionType.Modal
          If currentState.IsUnconfirmed Then Fields.Grid_Columns.ProductFullName.ControlPermissions.StatePermissionType = PermissionType.Deny
          If currentState.IsUnconfirmed Then Fields.Grid_Columns.StockLocationName.ControlPermissions.StatePermissionType = PermissionType.Deny

          ' Only the columns are applied here. The grid-level permission is applied by
          ' Main_RefreshControlPermissions through .Grid.ApplyPermissionType.
          Fields.Grid_Columns.ProductID.ControlPermissions.ApplyPermissionType()
          Fields.Grid_Columns.ProductFullName.ControlPermissions.ApplyPermissionType()
          Fields.Grid_Columns.StockLocationID.ControlPermissions.ApplyPermissionType()
          Fields.Grid_Columns.StockLocationName.ControlPermissions.ApplyPermissionType()
          Fields.Grid_Columns.ActualItemQty.ControlPermissions.ApplyPermissionType()
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
      End Try

    End Sub
#End Region

#Region "Grid Paint Methods"

#End Region

#Region "Grid Event Methods"

    ''' <summary>
    ''' Stores the row's validity in the hidden ISVALID column, which Grid_IsValid later scans, then
    ''' recomputes modal permissions. A Nothing row skips the flag but still triggers the permission
    ''' refresh.
    ''' </summary>
    Sub Grid_GridChanged(ByVal sender As Object, ByVal row As GridRow)
      If row IsNot Nothing Then row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
      Main_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.Grid.Name)
    End Sub

    ''' <summary>
    ''' Marks validity and permissions first, so the custom hook sees current state. Anything the
    ''' hook throws, including the ScreenDataException raised when its result asks for one, is only
    ''' logged and does not abort the screen. The hook's message is shown only when nothing was
    ''' thrown.
    ''' </summary>
    Sub Grid_CellValueChanged(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)
      With _cfg.Fields
        Grid_GridChanged(sender, row)
        Try

          _cfg.CustomMethodResult = _cfg.CustomMethods.Grid_CellValueChanged(sender, column, row)

          If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)

          If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
        End Try

      End With
    End Sub

    ''' <summary>
    ''' A row without StocktakeItemID has not been saved yet. Each blank default on such a row is
    ''' copied from the screen: the stocktake id, the CountBy filter and the two checkbox filters.
    ''' Values already on the row are never overwritten.
    ''' </summary>
    Sub Grid_CellEditorInitialised(ByVal sender As Object, ByVal column As GridColumn, row As GridRow)
      With _cfg.Fields
        If row.Value(Fields.Grid_Columns.StocktakeItemID) Is Nothing Then
          If row.Value(Fields.Grid_Columns.StocktakeID) Is Nothing Then row.Value(Fields.Grid_Columns.StocktakeID) = .StocktakeID
        End If
        If row.Value(Fields.Grid_Columns.StocktakeItemID) Is Nothing Then
          If row.Value(Fields.Grid_Columns.CountByUID) Is Nothing Then row.Value(Fields.Grid_Columns.CountByUID) = .CountByUIDFilterComboBox.SelectedValue
        End If
        If row.Value(Fields.Grid_Columns.StocktakeItemID) Is Nothing Then
          If row.Value(Fields.Grid_Columns.IsNotAsPlanned) Is Nothing Then row.Value(Fields.Grid_Columns.IsNotAsPlanned) = .IsNotAsPlannedFilterCheckBox.IsChecked
        End If
        If row.Value(Fields.Grid_Columns.StocktakeItemID) Is Nothing Then
          If row.Value(Fields.Grid_Columns.IsNotEmptyLocation) Is Nothing Then row.Value(Fields.Grid_Columns.IsNotEmptyLocation) = .IsNotEmptyLocationFilterCheckBox.IsChecked
        End If
        Select Case column.ColumnName
          Case Fields.Grid_Columns.ProductID.ColumnName
            If row.Value(Fields.Grid_Columns.StocktakeItemID) Is Nothing Then
              ' The product list is fetched afresh whenever a new row's product editor opens. A
              ' failed fetch throws a ScreenDataException that this method does not catch.
              Dim result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_SimpleList.Get(True, True, Nothing, Nothing)
              If Not result.Success Then Throw New ScreenDataException(result, False, False)
              .Grid.RebindCombo(result.Data)
            End If
        End Select
      End With
    End Sub


    Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "GRID_VIEWSTOCKTARGETBUTTON"
            ' Rows not yet saved have no StocktakeItemID and are ignored. Otherwise the stock
            ' target list opens for that row's location and product.
            If row.Value(Fields.Grid_Columns.StocktakeItemID) Is Nothing Then Exit Sub
            App.MainForm.OpenScreen(GetType(StockTarget.List.Configuration), New StockTarget.List.SpawnParameters() With {.LocationID = row.Value(Fields.Grid_Columns.LocationID), .ProductID = row.Value(Fields.Grid_Columns.ProductID)}, False)
          Case Else
            ' Do Nothing
        End Select
      End With
    End Sub

    Sub StocktakeItem_TotalsGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "STOCKTAKEITEM_TOTALSGRID_VIEWSTOCKTAKEITEMBUTTON"
            If row.Value(Fields.StocktakeItem_TotalsGrid_Columns.StockTakeID) Is Nothing Then Exit Sub
            ' Opens another instance of this same details screen on its Main tab, narrowed to the
            ' totals row's product and stocktake.
            App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters() With {.IsMainTab = True, .ProductID = row.Value(Fields.StocktakeItem_TotalsGrid_Columns.ProductID), .StocktakeID = row.Value(Fields.StocktakeItem_TotalsGrid_Columns.StockTakeID)}, False)
          Case Else
            ' Do Nothing
        End Select
      End With
    End Sub

    Sub StocktakeItem_InvalidCorrectionGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "STOCKTAKEITEM_INVALIDCORRECTIONGRID_VIEWSTOCK_MANAGEBUTTON"
            If row.Value(Fields.StocktakeItem_InvalidCorrectionGrid_Columns.ProductID) Is Nothing Then Exit Sub
            ' Opens the stock management list for the row's product with StockTypeID 1.
            App.MainForm.OpenScreen(GetType(Stock_Manage.List.Configuration), New Stock_Manage.List.SpawnParameters() With {.ProductID = row.Value(Fields.StocktakeItem_InvalidCorrectionGrid_Columns.ProductID), .StockTypeID = 1}, False)
          Case "STOCKTAKEITEM_INVALIDCORRECTIONGRID_EDITSTOCKTAKEITEMBUTTON"
            If row.Value(Fields.StocktakeItem_InvalidCorrectionGrid_Columns.ProductID) Is Nothing Then Exit Sub
            ' Opens this screen for the row's product within the current screen's stocktake, not
            ' one read from the row.
            App.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters() With {.IsMainTab = True, .ProductID = row.Value(Fields.StocktakeItem_InvalidCorrectionGrid_Columns.ProductID), .StocktakeID = _cfg.Fields.StocktakeID}, False)
          Case Else
            ' Do Nothing
        End Select
      End With
    End Sub

    Friend Sub Grid_RowClick(ByVal sender As Object, ByVal column As GridColumn, row As GridRow)
      With _cfg.Fields
        ' Acts only on the error-button column of a row whose error flag is set. CBool of a
        ' missing flag gives False, so unflagged rows do nothing. An empty error text shows a
        ' fallback message.
        If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
          If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
            MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)), False)
          Else
            MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
          End If
        End If
      End With
    End Sub

    Friend Sub Grid_RowDoubleClick(ByVal sender As Object, row As GridRow)
      With _cfg.Fields
        ' A double-click runs the button's action when the button's permission is Allow. It also
        ' runs when the permission is Modal, the button is not a data action and its permissions
        ' are not currently modal. This mirrors when the button itself is usable.
        If Fields.Grid_Columns.ViewStockTargetButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow OrElse
         (Fields.Grid_Columns.ViewStockTargetButton.ControlPermissions.CurrentPermissionType = PermissionType.Modal AndAlso
          Not Fields.Grid_Columns.ViewStockTargetButton.IsDataAction AndAlso
          Not Fields.Grid_Columns.ViewStockTargetButton.ControlPermissions.IsModal) Then Grid_ButtonClick(sender, "GRID_VIEWSTOCKTARGETBUTTON", row)
      End With
    End Sub

    Friend Sub StocktakeItem_TotalsGrid_RowDoubleClick(sender As Object, row As GridRow)
      With _cfg.Fields
        ' Same permission test as Grid_RowDoubleClick, applied to the totals grid's view button.
        If Fields.StocktakeItem_TotalsGrid_Columns.ViewStocktakeItemButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow OrElse
         (Fields.StocktakeItem_TotalsGrid_Columns.ViewStocktakeItemButton.ControlPermissions.CurrentPermissionType = PermissionType.Modal AndAlso
          Not Fields.StocktakeItem_TotalsGrid_Columns.ViewStocktakeItemButton.IsDataAction AndAlso
          Not Fields.StocktakeItem_TotalsGrid_Columns.ViewStocktakeItemButton.ControlPermissions.IsModal) Then StocktakeItem_TotalsGrid_ButtonClick(sender, "STOCKTAKEITEM_TOTALSGRID_VIEWSTOCKTAKEITEMBUTTON", row)
      End With
    End Sub

    Friend Sub StocktakeItem_InvalidCorrectionGrid_RowDoubleClick(sender As Object, row As GridRow)
      With _cfg.Fields
        ' Same permission test, here routed to the edit button rather than the stock-manage
        ' button.
        If Fields.StocktakeItem_InvalidCorrectionGrid_Columns.EditStocktakeItemButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow OrElse
         (Fields.StocktakeItem_InvalidCorrectionGrid_Columns.EditStocktakeItemButton.ControlPermissions.CurrentPermissionType = PermissionType.Modal AndAlso
          Not Fields.StocktakeItem_InvalidCorrectionGrid_Columns.EditStocktakeItemButton.IsDataAction AndAlso
          Not Fields.StocktakeItem_InvalidCorrectionGrid_Columns.EditStocktakeItemButton.ControlPermissions.IsModal) Then StocktakeItem_InvalidCorrectionGrid_ButtonClick(sender, "STOCKTAKEITEM_INVALIDCORRECTIONGRID_EDITSTOCKTAKEITEMBUTTON", row)
      End With
    End Sub

#End Region

#Region "Filter change events"

#End Region

#Region "Filter selected value changed events"

#End Region

#Region "Filter button methods"
    Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        ' Dropping all three caches makes the RefreshGrids_ handlers reload every grid during the
        ' refresh, including tabs not on screen. The flag records that the user asked for results.
        Grid_DATA.CacheItem = Nothing
        StocktakeItem_TotalsGrid_DATA.CacheItem = Nothing
        StocktakeItem_InvalidCorrectionGrid_DATA.CacheItem = Nothing
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()

      End With
    End Sub
    Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        StocktakeItem_TotalsGrid_DATA.CacheItem = Nothing
        StocktakeItem_InvalidCorrectionGrid_DATA.CacheItem = Nothing
        ' Resetting SpawnParameters stops the values the screen was opened with from being
        ' reapplied on refresh. ProductID and the selector text are held separately, so both are
        ' cleared.
        _cfg.SpawnParameters = New SpawnParameters
        .DBSearchTextFilterTextBox.Value = Nothing
        .StockLocationIDFilterComboBox.SelectedValue = Nothing
        .ProductID = Nothing
        .ProductIDFilterSelector.Value = Nothing
        .CountByUIDFilterComboBox.SelectedValue = Nothing
        .IsNotEmptyLocationFilterCheckBox.IsChecked = False
        .IsNotAsPlannedFilterCheckBox.IsChecked = False
        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()
      End With
    End Sub
#End Region

#Region "Collapse / expand filter methods"
    Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      ' After collapsing, focus moves to the next control after the content panel's first child.
      ' Controls(0) requires that panel to contain at least one control.
      _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing).Controls(0), True)
    End Sub
    Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      ' Expanding always hands focus back to the first filter.
      _cfg.SelectFirstFilter()
    End Sub
#End Region

#Region "Main Selector Methods"

#End Region

#Region "Product Selector Methods"
    Sub ProductIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields

        Dim result As CloudStreet.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(Product.Selector.Configuration), New Product.Selector.SpawnParameters() With {.ProductID = Nothing})
        ' On any result other than Cancel, the product id and the display name are stored
        ' separately. The id is what the filters and reports use; the selector text is for
        ' display.
        If result.Result <> DialogResult.Cancel Then
          .ProductID = DirectCast(result.Fields, Product.Selector.Fields).ProductID
          .ProductIDFilterSelector.Value = DirectCast(result.Fields, Product.Selector.Fields).ProductFullName
        End If
      End With
    End Sub
#End Region

#Region "Data changed filter control events"
    ''' <summary>
    ''' The five filter-change handlers share these steps. The Filter button is enabled only while
    ''' the filters pass validation. The grid caches are dropped. Once the screen is initialised,
    ''' the content is hidden and the flag cleared, so stale results matching the old filters are
    ''' not shown before Filter is pressed again. Changes made during initialisation leave the
    ''' content visible.
    ''' </summary>
    Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
          End If
          Grid_DATA.CacheItem = Nothing
          StocktakeItem_TotalsGrid_DATA.CacheItem = Nothing
          StocktakeItem_InvalidCorrectionGrid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
      End Try
    End Sub

    ''' <summary>
    ''' Same steps as the search text handler, triggered by a change of stock location.
    ''' </summary>
    Sub StockLocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
          End If
          Grid_DATA.CacheItem = Nothing
          StocktakeItem_TotalsGrid_DATA.CacheItem = Nothing
          StocktakeItem_InvalidCorrectionGrid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
      End Try
    End Sub

    ''' <summary>
    ''' Same steps, triggered by edits to the product selector text.
    ''' </summary>
    Sub ProductIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
          End If
          Grid_DATA.CacheItem = Nothing
          StocktakeItem_TotalsGrid_DATA.CacheItem = Nothing
          StocktakeItem_InvalidCorrectionGrid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
      End Try
    End Sub

    ''' <summary>
    ''' Same steps, triggered by the CountBy selection.
    ''' </summary>
    Sub CountByUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
          End If
          Grid_DATA.CacheItem = Nothing
          StocktakeItem_TotalsGrid_DATA.CacheItem = Nothing
          StocktakeItem_InvalidCorrectionGrid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
      End Try
    End Sub

    ''' <summary>
    ''' Same steps, triggered by the non-empty location checkbox.
    ''' </summary>
    Sub IsNotEmptyLocationFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
          End If
          Grid_DATA.CacheItem = Nothing
          StocktakeItem_TotalsGrid_DATA.CacheItem = Nothing
          StocktakeItem_InvalidCorrectionGrid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
      End Try
    End Sub

    ''' <summary>
    ''' Same steps, triggered by the not-as-planned checkbox.
    ''' </summary>
    Sub IsNotAsPlannedFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
          End If
          Grid_DATA.CacheItem = Nothing
          StocktakeItem_TotalsGrid_DATA.CacheItem = Nothing
          StocktakeItem_InvalidCorrectionGrid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
      End Try
    End Sub
#End Region

#Region "Main Setting Control Permission Type"
    ''' <summary>
    ''' The modal state last applied. Main_RefreshControlPermissions compares against it so the
    ''' broad lock or unlock runs only when dirtiness actually changes.
    ''' </summary>
    Private _modal As Boolean

    ''' <summary>
    ''' The screen is modal while the data binder or the grid has unsaved edits. Example: a user
    ''' types -1 into ActualItemQty. The grid becomes dirty, so tempModal is True and the other
    ''' windows, menus, other tabs and filters lock; the row fails Grid_RowIsValid, so Save is
    ''' denied while Cancel is allowed.
    ''' </summary>
    Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
      With _cfg.Fields
        Dim tempModal As Boolean = _cfg.DataBinder.IsDirty

        If _cfg.Fields.Grid.IsDirty Then tempModal = True

        'validate tabs
        Dim isValid = True

        If Not Grid_IsValid() Then isValid = False

        ' Runs only on a flip. Going modal gives the filters and menus Modal and denies the action
        ' buttons. Going clean sets everything back to Allow.
        If tempModal <> _modal Then
          _modal = tempModal
          App.MainForm.IsModal = tempModal

          Dim modalPermissionType, nonModalPermissionType As PermissionType
          If tempModal Then
            modalPermissionType = PermissionType.Modal
            nonModalPermissionType = PermissionType.Deny
          Else
            modalPermissionType = PermissionType.Allow
            nonModalPermissionType = PermissionType.Allow
          End If

          App.MainForm.SetNonActiveWindows(modalPermissionType)
          App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
          App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType
          ' Passing "Main" leaves the Main tab untouched and sets every other tab.
          SetScreenTabModalPermissionType("Main", modalPermissionType)
          .DBSearchTextFilterTextBox.ControlPermissions.ModalPermissionType = modalPermissionType
          .StockLocationIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
          .ProductIDFilterSelector.ControlPermissions.ModalPermissionType = modalPermissionType
          .ProductIDFilterSelector_Button.ControlPermissions.ModalPermissionType = nonModalPermissionType
          .CountByUIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
          .IsNotEmptyLocationFilterCheckBox.ControlPermissions.ModalPermissionType = modalPermissionType
          .IsNotAsPlannedFilterCheckBox.ControlPermissions.ModalPermissionType = modalPermissionType
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
          .FilterPanelClearButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
          .ConfirmStockTakeButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
          .DiscardStockTakeButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
          .AddStockTakeItemButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
          .ViewStock_MovementButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
          .ExportStocktakeItemReportButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
          .ExportStocktakeItem_TotalsReportButton.ControlPermissions.ModalPermissionType = nonModalPermissionType

          ' The grid's own modal permission changes only for filter or field interactions. A grid
          ' interaction leaves it alone, so the grid being edited is not locked by its own edit.
          If userInteractionType = UserInteractionType.Grid Then
            'Do nothing for now
          ElseIf userInteractionType = UserInteractionType.Filter Then
            .Grid.ControlPermissions.ModalPermissionType = modalPermissionType
          ElseIf userInteractionType = UserInteractionType.Fields Then
            .Grid.ControlPermissions.ModalPermissionType = modalPermissionType
          End If
          Fields.Grid_Columns.ViewStockTargetButton.ControlPermissions.ModalPermissionType = modalPermissionType

        End If

        ' Recomputed on every call, not just on a flip, because validity can change while
        ' dirtiness stays the same. Save needs both unsaved edits and valid data.
        If tempModal AndAlso isValid Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
        End If

        ' Cancel is available with unsaved edits, or when there is no stocktake id, so a screen
        ' without a stocktake can always be closed.
        If tempModal OrElse Not .StocktakeID.HasValue Then
          .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
        Else
          .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
        End If
        .Grid.ApplyPermissionType()
      End With
    End Sub
#End Region

#Region "Set Screen Tab Permission Type Methods"
    ''' <summary>
    ''' The strings must match the tab names used with SetCaption and SelectedTab. Every tab except
    ''' the excluded one gets the given permission.
    ''' </summary>
    Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As PermissionType)
      With _cfg.Fields
        If excludeScreenTab <> "Main" Then .MainTab.ControlPermissions.ModalPermissionType = permissionType
        If excludeScreenTab <> "StocktakeItem_Totals" Then .StocktakeItem_TotalsTab.ControlPermissions.ModalPermissionType = permissionType
        If excludeScreenTab <> "StocktakeItem_InvalidCorrection" Then .StocktakeItem_InvalidCorrectionTab.ControlPermissions.ModalPermissionType = permissionType

      End With
    End Sub
#End Region

#Region "Validation Methods"

    Function Grid_IsValid() As Boolean
      With _cfg.Fields
        ' A denied grid or a grid without data counts as valid, so it never blocks Save.
        If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Deny OrElse .Grid.Data Is Nothing Then
          Return True
        End If

        ' hasError is set when any row's ISVALID flag, written by Grid_GridChanged, is False.
        Dim hasError = .Grid.Data.AsEnumerable.Any(Function(row) Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))

        ' With no flagged rows but pending edits, the current row is checked directly, covering
        ' edits not yet recorded in the flag.
        If Not hasError AndAlso .Grid.IsDirty Then
          Return Grid_RowIsValid(.Grid.CurrentRow(True))
        End If
        Return Not hasError
      End With
    End Function

    ''' <summary>
    ''' A row is valid when it has a product, a stock location and a quantity that is not negative.
    ''' Example: quantity 0 passes and quantity -1 fails. A Nothing row is invalid.
    ''' </summary>
    Function Grid_RowIsValid(ByVal row As GridRow) As Boolean
      With _cfg.Fields

        If row Is Nothing Then
          Return False
        ElseIf row.ValidationValue(Fields.Grid_Columns.ProductID) Is Nothing Then
          Return False
        ElseIf row.ValidationValue(Fields.Grid_Columns.StockLocationID) Is Nothing Then
          Return False
        ElseIf row.ValidationValue(Fields.Grid_Columns.ActualItemQty) < 0 Then
          Return False
        End If

        Return True
      End With
    End Function

#End Region

#Region "Refresh State"

    Protected Function GetState() As State
      With _cfg.Fields
        ' Arguments in order: no stocktake id, has a stocktake id, and ExactMatch results for
        ' HasInvalidCorrection against False and for IsUnconfirmed against False and True.
        Return New State(Not .StocktakeID.HasValue,
                         .StocktakeID.HasValue,
                         GeneralHelpers.ExactMatch(.HasInvalidCorrection, False),
                         GeneralHelpers.ExactMatch(.IsUnconfirmed, False),
                         GeneralHelpers.ExactMatch(.IsUnconfirmed, True))
      End With
    End Function

    ''' <summary>
    ''' Same reset, set, apply pattern as RefreshState_Grid, covering the tabs and action buttons.
    ''' The state is stored in _currentState first so CurrentState reflects this pass.
    ''' </summary>
    Sub RefreshState()

      Try
        With _cfg.Fields
          _currentState = GetState()
          .MainTab.ControlPermissions.ResetState()
          .StocktakeItem_TotalsTab.ControlPermissions.ResetState()
          .StocktakeItem_InvalidCorrectionTab.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .MainTab.Name Then .MainTab.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .StocktakeItem_TotalsTab.Name Then .StocktakeItem_TotalsTab.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .StocktakeItem_InvalidCorrectionTab.Name Then .StocktakeItem_InvalidCorrectionTab.ControlPermissions.ResetState()
          .ConfirmStockTakeButton.ControlPermissions.ResetState()
          .DiscardStockTakeButton.ControlPermissions.ResetState()
          .AddStockTakeItemButton.ControlPermissions.ResetState()
          .ViewStock_MovementButton.ControlPermissions.ResetState()
          .ExportStocktakeItemReportButton.ControlPermissions.ResetState()
          .ExportStocktakeItem_TotalsReportButton.ControlPermissions.ResetState()

          ' A screen without a stocktake denies both secondary tabs. If the denied tab is the one
          ' selected, the default tab is selected instead.
          If _currentState.Add Then
            .StocktakeItem_TotalsTab.ControlPermissions.StatePermissionType = PermissionType.Deny
            If .Tabs.SelectedTab = .StocktakeItem_TotalsTab.Name Then .Tabs.SelectDefaultTab(False)
          End If
          If _currentState.Add Then
            .StocktakeItem_InvalidCorrectionTab.ControlPermissions.StatePermissionType = PermissionType.Deny
            If .Tabs.SelectedTab = .StocktakeItem_InvalidCorrectionTab.Name Then .Tabs.SelectDefaultTab(False)
          End If
          ' The invalid-correction tab is also denied when the state reports no invalid
          ' corrections, even for an existing stocktake.
          If _currentState.HasNoInvalidCorrection Then
            .StocktakeItem_InvalidCorrectionTab.ControlPermissions.StatePermissionType = PermissionType.Deny
            If .Tabs.SelectedTab = .StocktakeItem_InvalidCorrectionTab.Name Then .Tabs.SelectDefaultTab(False)
          End If
          ' When IsNotUnconfirmed holds, the Main tab goes Modal and, when it is selected, so does
          ' Save. Confirm, Discard and Add are also denied below.
          If _currentState.IsNotUnconfirmed Then
            .MainTab.ControlPermissions.StatePermissionType = PermissionType.Modal
            If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Modal
          End If
          ' Without a stocktake id every action button is denied. The stock movement view is also
          ' denied while IsUnconfirmed holds; the exports are denied only when there is no id.
          If _currentState.Add Then .ConfirmStockTakeButton.ControlPermissions.StatePermissionType = PermissionType.Deny
          If _currentState.IsNotUnconfirmed Then .ConfirmStockTakeButton.ControlPermissions.StatePermissionType = PermissionType.Deny
          If _currentState.Add Then .DiscardStockTakeButton.ControlPermissions.StatePermissionType = PermissionType.Deny
          If _currentState.IsNotUnconfirmed Then .DiscardStockTakeButton.ControlPermissions.StatePermissionType = PermissionType.Deny
          If _currentState.Add Then .AddStockTakeItemButton.ControlPermissions.StatePermissionType = PermissionType.Deny
          If _currentState.IsNotUnconfirmed Then .AddStockTakeItemButton.ControlPermissions.StatePermissionType = PermissionType.Deny
          If _currentState.Add Then .ViewStock_MovementButton.ControlPermissions.StatePermissionType = PermissionType.Deny
          If _currentState.IsUnconfirmed Then .ViewStock_MovementButton.ControlPermissions.StatePermissionType = PermissionType.Deny
          If _currentState.Add Then .ExportStocktakeItemReportButton.ControlPermissions.StatePermissionType = PermissionType.Deny
          If _currentState.Add Then .ExportStocktakeItem_TotalsReportButton.ControlPermissions.StatePermissionType = PermissionType.Deny

          ' Applied only after every rule has been set, so buttons affected by both the Add and
          ' the confirmation rules resolve in one pass.
          .ConfirmStockTakeButton.ControlPermissions.ApplyPermissionType()
          .DiscardStockTakeButton.ControlPermissions.ApplyPermissionType()
          .AddStockTakeItemButton.ControlPermissions.ApplyPermissionType()
          .ViewStock_MovementButton.ControlPermissions.ApplyPermissionType()
          .ExportStocktakeItemReportButton.ControlPermissions.ApplyPermissionType()
          .ExportStocktakeItem_TotalsReportButton.ControlPermissions.ApplyPermissionType()
          .MainTab.ControlPermissions.ApplyPermissionType()
          .StocktakeItem_TotalsTab.ControlPermissions.ApplyPermissionType()
          .StocktakeItem_InvalidCorrectionTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .MainTab.Name Then .MainTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .MainTab.Name Then .MainSaveButton.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .StocktakeItem_TotalsTab.Name Then .StocktakeItem_TotalsTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .StocktakeItem_InvalidCorrectionTab.Name Then .StocktakeItem_InvalidCorrectionTab.ControlPermissions.ApplyPermissionType()

        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
      End Try
    End Sub

#End Region

#Region "Save Button method"

    Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

      Dim validate As Boolean = True
      Dim saveHasSucceeded As Boolean = True
      Dim hasWarning As Boolean

      With _cfg.Fields

        ' Exits unless Save is currently allowed, which covers the Alt+S path and any other direct
        ' call.
        If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then Exit Sub


        If validate Then
          ' Grid_Save reports overall success. IsPartialSuccess marks a save where only some rows
          ' failed.
          If saveHasSucceeded Then saveHasSucceeded = _cfg.DataBinder.Grid_Save()
          If .Grid.IsPartialSuccess Then hasWarning = True

          If .Grid.HasError Then
            ' Example: 2 failed rows produce "2 record(s) could not be saved..." The message is
            ' cleared when there are no errors, so an old message is not shown again.
            .Grid.SaveErrorMessage = $"{ .Grid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
          Else
            .Grid.SaveErrorMessage = Nothing
          End If
        End If

        ' A successful save refreshes the whole screen. On failure only the grid is reloaded, and
        ' the error message is shown when the grid reports errors.
        If validate And saveHasSucceeded Then
          _cfg.Refresh()
        Else
          If validate Then
            _cfg.DataBinder.Refresh_Grid()
            If .Grid.HasError Then
              MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
            End If
          End If
        End If
      End With

    End Sub


#End Region

#Region "Cancel Button method"
    Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
      With _cfg.Fields
        ' Without a stocktake id the edits are dropped and the screen is closed.
        ' Main_RefreshControlPermissions runs first, so the modal lock on the main form and other
        ' windows is lifted before the screen closes.
        If Not .StocktakeID.HasValue Then
          _cfg.DataBinder.IsDirty = False
          Main_RefreshControlPermissions(UserInteractionType.Fields, Nothing)
          App.MainForm.CloseScreen(_cfg)
        Else
          ' With an existing stocktake, the screen reloads through Refresh instead of closing.
          _cfg.Refresh()
        End If
      End With
    End Sub
#End Region

#Region "Miscellaneous Methods"

    Friend Sub Grid_Leave(sender As Object, e As EventArgs)
      With _cfg.Fields
        ' Leaving the grid while it is invalid deletes the current row only if it is a new row.
        ' Invalid existing rows are kept for the user to correct.
        If Not Grid_IsValid() AndAlso .Grid.CurrentRow(False) IsNot Nothing AndAlso .Grid.CurrentRow(False).IsNewRow Then .Grid.DeleteCurrentRow()
      End With
    End Sub

    ''' <summary>
    ''' With a stocktake id, each tab caption shows a count from the cached screen data. Example: an
    ''' item count of 12 gives "Stocktake Items (12)". A Nothing count concatenates as empty text,
    ''' giving "()".
    ''' </summary>
    Friend Sub ApplyTabCount()
      With _cfg.Fields
        If .StocktakeID IsNot Nothing Then
          .Tabs.SetCaption("Main", "Stocktake Items (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.StockTake.Fields.STOCKTAKEITEMCOUNT, True) & ")")
          .Tabs.SetCaption("StocktakeItem_Totals", "Stocktake Totals (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.StockTake.Fields.STOCKTAKEITEMTOTALCOUNT, True) & ")")
          .Tabs.SetCaption("StocktakeItem_InvalidCorrection", "Unpurchased Corrections (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.StockTake.Fields.STOCKTAKEITEM_INVALIDCORRECTIONCOUNT, True) & ")")


        Else
          .Tabs.SetCaption("Main", "Stocktake Items")
          .Tabs.SetCaption("StocktakeItem_Totals", "Stocktake Totals")
          .Tabs.SetCaption("StocktakeItem_InvalidCorrection", "Unpurchased Corrections")
        End If
      End With
    End Sub

    ''' <summary>
    ''' Asks first, then runs the confirm procedure and two immediate schedule requests in order. A
    ''' failure in either of the first two steps shows the message, refreshes and stops. Failures
    ''' are logged only when they are not validation failures.
    ''' </summary>
    Friend Function ConfirmStockTake() As Boolean
      With _cfg.Fields

        Dim confirmationMessage = "Are you sure you want to confirm this Stocktake?"
        If Not String.IsNullOrEmpty(confirmationMessage) Then If MessageBoxHelper.ShowYesNo(confirmationMessage, False) = DialogResult.No Then Return False

        Dim result As ProcResult
        Dim success = True

        result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.StockTake_Confirm.Execute(.StocktakeID)

        If Not result.Success Then
          success = False
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
          MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
          _cfg.Refresh()
          Return False
        End If

        ' Requests schedule 565 with no parameters immediately after the confirm succeeds.
        result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBSchedule_Immediate.Execute(565, Nothing)
        If Not result.Success Then
          success = False
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
          MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
          _cfg.Refresh()
          Return False
        End If

        ' Requests schedule 585 with JSON {"IsTimeBasedSchedule":true}. A failure here does not
        ' stop the refresh below but makes the method return False without the success message.
        result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBSchedule_Immediate.Execute(585, Newtonsoft.Json.JsonConvert.SerializeObject(New With {.IsTimeBasedSchedule = True}))
        If Not result.Success Then
          success = False
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
          MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
        End If

        _cfg.Refresh()

        If success Then
          MessageBoxHelper.ShowOK($"The Stocktake has been confirmed.{vbNewLine}It may take up to 5 mins for the new stock quantites to be updated", False)
        End If

        Return success

      End With
    End Function

    ''' <summary>
    ''' Asks first, then deletes the stocktake. On failure the message is shown and the screen stays
    ''' open without a refresh. On success the screen closes before the confirmation message
    ''' appears.
    ''' </summary>
    Friend Function DiscardStockTake() As Boolean
      With _cfg.Fields

        Dim confirmationMessage = "This action will permanently remove this Stocktake and all its items. Are you sure you want to discard this Stocktake?"


        If Not String.IsNullOrEmpty(confirmationMessage) Then If MessageBoxHelper.ShowYesNo(confirmationMessage, False) = DialogResult.No Then Return False

        Dim result As ProcResult
        Dim success = True

        result = RENNONOR.DataLayer.StockTake.Delete(.StocktakeID)

        If Not result.Success Then
          success = False
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
          MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
          Return False
        End If

        If success Then MainForm.CloseScreen(_cfg)
        If success Then MessageBoxHelper.ShowOK("The Stocktake has been discarded", False)

        Return success

      End With
    End Function

#End Region


  End Class


End Namespace
