Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace Product.Details
  ''' <summary>
  ''' Event handlers of the product screen. Three tabs edit the product (Main, ProductNotes with
  ''' the tag and variety grids, AdditionalDetails), each with its own Save and Cancel; the Stock
  ''' and ACP Calculation tabs are read-only grids that open other screens. While a tab has
  ''' unsaved changes the rest of the application is held modal.
  ''' </summary>
  Public Class BusinessLogic

    ''' <summary>
    ''' Handlers reach the fields, the data binder, the custom methods and the abort state through
    ''' this configuration.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Only RefreshState sets this, from GetState; outside code reads it through CurrentState.
    ''' </summary>
    Private _currentState As State

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

#Region " Tabs and keys "

    Friend Sub TabChanged(sender As Object, e As EventArgs)
      ' A tab switch runs the configuration's full Refresh; nothing specific to the chosen tab is
      ' done here.
      _cfg.Refresh()
    End Sub

    ''' <summary>
    ''' The Save and Cancel buttons of the selected tab, or Nothing on the read-only tabs.
    ''' </summary>
    Private Function TabButtons() As Button()
      ' Index 0 is Save and index 1 is Cancel, and KeyDown relies on that order. Tab names are
      ' compared exactly, so the stock tab, the ACP tab or any other name gives Nothing.
      With _cfg.Fields
        Select Case .Tabs.SelectedTab
          Case "Main" : Return {.MainSaveButton, .MainCancelButton}
          Case "ProductNotes" : Return {.ProductNotesSaveButton, .ProductNotesCancelButton}
          Case "AdditionalDetails" : Return {.AdditionalDetailsSaveButton, .AdditionalDetailsCancelButton}
        End Select
      End With
      Return Nothing
    End Function

    Public Sub KeyDown(e As KeyEventArgs)
      Try
        ' The buttons are looked up first, so F11, F12, Alt+S and Alt+C do nothing on the
        ' read-only tabs, while F7 and F8 still work there because they are tested before the
        ' Nothing check.
        Dim buttons = TabButtons()
        ' F7 and F8 move focus away from the active control; the two keys differ only in the
        ' direction flag passed.
        If e.KeyCode = Keys.F7 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
        ElseIf e.KeyCode = Keys.F8 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
        ElseIf buttons Is Nothing Then
          Exit Sub
        ElseIf e.KeyCode = Keys.F12 Then
          ' F12 and F11 only highlight Save and Cancel; they do not run them.
          buttons(0).Highlight()
        ElseIf e.KeyCode = Keys.F11 Then
          buttons(1).Highlight()
        ElseIf e.Alt AndAlso e.KeyCode = Keys.S Then
          ' Alt+S applies the same permission check the Save button uses, moves focus onto the
          ' button, then calls the selected tab's save handler directly with no sender or event
          ' arguments.
          If buttons(0).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            buttons(0).Select()
            Select Case _cfg.Fields.Tabs.SelectedTab
              Case "Main" : MainSaveButton_Click(Nothing, Nothing)
              Case "ProductNotes" : ProductNotesSaveButton_Click(Nothing, Nothing)
              Case "AdditionalDetails" : AdditionalDetailsSaveButton_Click(Nothing, Nothing)
            End Select
          End If
        ElseIf e.Alt AndAlso e.KeyCode = Keys.C Then
          ' Alt+C uses one shared cancel handler for all three editable tabs.
          If buttons(1).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            buttons(1).Select()
            CancelButton_Click(Nothing, Nothing)
          End If
        End If
      Catch ex As ScreenDataException
        ' A screen-data failure passes on its own error type, parameter text and user message; any
        ' other exception is passed whole. Either way the screen is flagged to abort.
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(, , ex)
      Finally
        ' This runs on every path, Exit Sub included, and hands a screen flagged to abort to
        ' MainForm's critical-error handling.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region

#Region " Field changes "

    ''' <summary>
    ''' Marks the screen dirty and refreshes the Save and Cancel buttons of the tab the field is on.
    ''' </summary>
    Private Sub FieldChanged(tabName As String)
      Try
        ' Suppression is raised while the type and category handlers set combo values themselves,
        ' so those changes neither mark the screen dirty nor refresh permissions.
        If WFSV.IsSuppressEvents Then Exit Sub
        ' The dirty flag covers the whole screen, not one tab; RefreshTabControlPermissions reads
        ' it to decide whether to hold the application modal.
        _cfg.DataBinder.IsDirty = True
        ' A tab name not listed here still marks the screen dirty but refreshes no buttons.
        Select Case tabName
          Case "Main" : Main_RefreshControlPermissions(UserInteractionType.ValueChanged)
          Case "ProductNotes" : ProductNotes_RefreshControlPermissions(UserInteractionType.ValueChanged)
          Case "AdditionalDetails" : AdditionalDetails_RefreshControlPermissions(UserInteractionType.ValueChanged)
        End Select
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(, , ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' From here to the product type handler, each handler only passes FieldChanged the name of the
    ''' tab its control sits on. If a control moves to another tab, its name here must follow, or
    ''' the wrong tab's Save and Cancel are refreshed.
    ''' </summary>
    Public Sub ColourIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      FieldChanged("Main")
    End Sub

    Public Sub IsActiveCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      FieldChanged("Main")
    End Sub

    Public Sub ProducerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      FieldChanged("Main")
    End Sub

    Public Sub ProductCodeTextBox_TextChanged(sender As Object, e As EventArgs)
      FieldChanged("Main")
    End Sub

    Public Sub ProductNameTextBox_TextChanged(sender As Object, e As EventArgs)
      FieldChanged("Main")
    End Sub

    Public Sub ProductStrengthTextBox_TextChanged(sender As Object, e As EventArgs)
      FieldChanged("Main")
    End Sub

    Public Sub ProductVolumeTextBox_TextChanged(sender As Object, e As EventArgs)
      FieldChanged("Main")
    End Sub

    Public Sub ProductWeightTextBox_TextChanged(sender As Object, e As EventArgs)
      FieldChanged("Main")
    End Sub

    Public Sub RegionIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      FieldChanged("Main")
    End Sub

    Public Sub VATTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      FieldChanged("Main")
    End Sub

    Public Sub VintageTextBox_TextChanged(sender As Object, e As EventArgs)
      FieldChanged("Main")
    End Sub

    Public Sub ProductSubCategoryIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      FieldChanged("Main")
    End Sub

    Public Sub IsAgencyCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      ' These ProductNotes controls share one Save with the tag and variety grids, which
      ' ProductNotesSaveButton_Click writes together.
      FieldChanged("ProductNotes")
    End Sub

    Public Sub IsBiodynamicCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      FieldChanged("ProductNotes")
    End Sub

    Public Sub IsFineWineCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      FieldChanged("ProductNotes")
    End Sub

    Public Sub IsOrganicCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      FieldChanged("ProductNotes")
    End Sub

    Public Sub IsPendingCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      FieldChanged("ProductNotes")
    End Sub

    Public Sub IsSparklingCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      FieldChanged("ProductNotes")
    End Sub

    Public Sub IsVeganCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      FieldChanged("ProductNotes")
    End Sub

    Public Sub IsVegetarianCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      FieldChanged("ProductNotes")
    End Sub

    Public Sub IsVindiesCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      FieldChanged("ProductNotes")
    End Sub

    Public Sub IsWebAlwaysCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      FieldChanged("ProductNotes")
    End Sub

    Public Sub IsWebIfStockCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      FieldChanged("ProductNotes")
    End Sub

    Public Sub LongTastingNoteTextBox_TextChanged(sender As Object, e As EventArgs)
      FieldChanged("ProductNotes")
    End Sub

    Public Sub ShortTastingNoteTextBox_TextChanged(sender As Object, e As EventArgs)
      FieldChanged("ProductNotes")
    End Sub

    Public Sub AllowSplitCaseTransferCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      ' These AdditionalDetails controls enable that tab's own Save and Cancel.
      FieldChanged("AdditionalDetails")
    End Sub

    Public Sub BarCodeCaseNoTextBox_TextChanged(sender As Object, e As EventArgs)
      FieldChanged("AdditionalDetails")
    End Sub

    Public Sub BarCodeNoTextBox_TextChanged(sender As Object, e As EventArgs)
      FieldChanged("AdditionalDetails")
    End Sub

    Public Sub CanBeBottledCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
      FieldChanged("AdditionalDetails")
    End Sub

    Public Sub DeliveryLeadTimeDaysTextBox_TextChanged(sender As Object, e As EventArgs)
      FieldChanged("AdditionalDetails")
    End Sub

    Public Sub ProductURLTextBox_TextChanged(sender As Object, e As EventArgs)
      FieldChanged("AdditionalDetails")
    End Sub

    ''' <summary>
    ''' Categories belong to a product type: a new type reloads the category list and clears the
    ''' category and sub-category, and reads whether the type needs a strength.
    ''' </summary>
    Public Sub ProductTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      ' Like FieldChanged, this returns at once while suppression is raised.
      If WFSV.IsSuppressEvents Then Exit Sub
      With _cfg.Fields
        ' Suppression stays up while the dependent combos are cleared and reloaded, so their own
        ' change handlers return at once instead of reloading lists or marking the screen dirty
        ' mid-change. Finally lowers it even when a load throws.
        WFSV.IsSuppressEvents = True
        Try
        .ProductCategoryIDComboBox.SelectedValue = Nothing
        .ProductSubCategoryIDComboBox.SelectedValue = Nothing
        ' The sub-category stays view-only until a category is chosen again.
        .ProductSubCategoryIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ViewOnly
        If .ProductTypeIDComboBox.SelectedValue.HasValue Then
          ' Categories are fetched for the chosen type only, and the result is kept in
          ' SCREENDATA's cache item for the category combo.
          SCREENDATA.ProductCategoryIDComboBox_CACHEITEM = RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDComboBox.SelectedValue())
          ' A failed fetch throws ScreenDataException. This handler has no Catch, so control
          ' leaves after Finally lowers suppression, and FieldChanged and RefreshState below are
          ' not reached.
          If Not SCREENDATA.ProductCategoryIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ProductCategoryIDComboBox_CACHEITEM)
          .ProductCategoryIDComboBox.Initialize(SCREENDATA.ProductCategoryIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
          .ProductCategoryIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Available
          ' The type's strength flag feeds Main_IsValid directly and, through GetState, the
          ' strength box's required marker.
          .IsStrengthReq = RENNONOR.DataLayer.ProductType.Get(.ProductTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.ProductType.Fields.ISSTRENGTHREQ, True)
        Else
          ' With no type chosen, the category is locked and strength is not required.
          .ProductCategoryIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ViewOnly
          .IsStrengthReq = False
        End If
        ' Dependency permissions set above take effect only when they are applied here.
        .ProductCategoryIDComboBox.ControlPermissions.ApplyPermissionType()
        .ProductSubCategoryIDComboBox.ControlPermissions.ApplyPermissionType()
        Finally
        WFSV.IsSuppressEvents = False
        End Try
      End With
      ' This is called after suppression is lowered; otherwise FieldChanged would return without
      ' marking the screen dirty.
      FieldChanged("Main")
      ' RefreshState reads IsStrengthReq again, so the strength box's IsRequired follows the new
      ' type.
      RefreshState()
    End Sub

    ''' <summary>
    ''' Sub-categories belong to a category: a new category reloads the sub-category list.
    ''' </summary>
    Public Sub ProductCategoryIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      If WFSV.IsSuppressEvents Then Exit Sub
      With _cfg.Fields
        ' This follows the same pattern as the type handler, one level down: clearing the
        ' sub-category under suppression keeps its handler from calling FieldChanged partway
        ' through.
        WFSV.IsSuppressEvents = True
        Try
        .ProductSubCategoryIDComboBox.SelectedValue = Nothing
        If .ProductCategoryIDComboBox.SelectedValue.HasValue Then
          ' Sub-categories are fetched by the chosen category ID, and a failed fetch leaves
          ' through Finally just as in the type handler.
          SCREENDATA.ProductSubCategoryIDComboBox_CACHEITEM = RENNONOR.DataLayer.ProductSubCategory.Get(.ProductCategoryIDComboBox.SelectedValue(), Nothing)
          If Not SCREENDATA.ProductSubCategoryIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ProductSubCategoryIDComboBox_CACHEITEM)
          .ProductSubCategoryIDComboBox.Initialize(SCREENDATA.ProductSubCategoryIDComboBox_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, QUAVIRA.Common.DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
          .ProductSubCategoryIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Available
        Else
          .ProductSubCategoryIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ViewOnly
        End If
        .ProductSubCategoryIDComboBox.ControlPermissions.ApplyPermissionType()
        Finally
        WFSV.IsSuppressEvents = False
        End Try
      End With
      ' There is no RefreshState here, because GetState reads no category value.
      FieldChanged("Main")
    End Sub

#End Region

#Region " Grids "

    Public Sub RefreshGrids_ProductNotesTab()
      With _cfg.Fields
        ' Initialise runs only while a grid still reports that it is not initialised.
        If Not .ProductTagItemGrid.IsInitialised Then .ProductTagItemGrid.Initialise()
        If Not .ProductVarietyGrid.IsInitialised Then .ProductVarietyGrid.Initialise()
        ' Each grid is rebound on its own when the screen has not finished its first load, when
        ' the grid holds edits, or when its _DATA module reports the cache not valid. A clean grid
        ' with a valid cache keeps its rows.
        If Not _cfg.IsInitialised OrElse .ProductTagItemGrid.IsDirty OrElse Not ProductTagItemGrid_DATA.IsValid Then _cfg.DataBinder.Refresh_ProductTagItemGrid()
        If Not _cfg.IsInitialised OrElse .ProductVarietyGrid.IsDirty OrElse Not ProductVarietyGrid_DATA.IsValid Then _cfg.DataBinder.Refresh_ProductVarietyGrid()
      End With
    End Sub

    Public Sub RefreshGrids_Movement_LocationStockTab()
      With _cfg.Fields
        If Not .Movement_LocationStockGrid.IsInitialised Then .Movement_LocationStockGrid.Initialise()
        ' These are the same three conditions as for the ProductNotes grids, written as an early
        ' exit: an initialised screen, a clean grid and a valid cache keep the bound rows.
        If _cfg.IsInitialised AndAlso Not .Movement_LocationStockGrid.IsDirty AndAlso Movement_LocationStockGrid_DATA.IsValid Then Exit Sub
        _cfg.DataBinder.Refresh_Movement_LocationStockGrid()
      End With
    End Sub

    Public Sub RefreshGrids_ProductItemCostTab()
      With _cfg.Fields
        If Not .ProductItemCostGrid.IsInitialised Then .ProductItemCostGrid.Initialise()
        If _cfg.IsInitialised AndAlso Not .ProductItemCostGrid.IsDirty AndAlso ProductItemCostGrid_DATA.IsValid Then Exit Sub
        _cfg.DataBinder.Refresh_ProductItemCostGrid()
      End With
    End Sub

    ''' <summary>
    ''' Marks a saved row deleted (or takes back the mark), or drops a row never saved.
    ''' </summary>
    Private Sub Grid_ToggleDelete(grid As Grid, keyColumn As GridColumn, isDeletedColumn As GridColumn)
      ' This acts on the grid's current row, not the row handed to the button handler. With no
      ' current row, nothing changes and IsDirty is left as it was.
      Dim row = grid.CurrentRow
      If row Is Nothing Then Exit Sub
      ' A row with no key, or one added since the last load, has nothing stored to delete, so it
      ' is removed outright. A saved row is only flagged, and the flag toggles, so a second click
      ' restores the row.
      If row.Value(keyColumn) Is Nothing OrElse row.Value(keyColumn) Is DBNull.Value OrElse row.IsAdded Then
        grid.DeleteCurrentRow()
      Else
        ' A flag that is Nothing reads as False, so the first click sets it True.
        row.Value(isDeletedColumn) = Not CBool(If(row.Value(isDeletedColumn), False))
      End If
      grid.RepaintCurrentRow()
      ' This is set even when the row was removed, so the handler's follow-up call to GridChanged
      ' sees a dirty grid and turns the ProductNotes Save on.
      grid.IsDirty = True
    End Sub

    ''' <summary>
    ''' Swaps the sort order of the current row with the row before (up) or after it.
    ''' </summary>
    Private Sub Grid_MoveSortOrder(grid As Grid, sortOrderColumn As GridColumn, hasChangedColumn As GridColumn, isDeletedColumn As GridColumn, isUp As Boolean)
      Dim row = grid.CurrentRow
      ' A row without a sort order cannot move.
      If row Is Nothing OrElse row.Value(sortOrderColumn) Is Nothing OrElse row.Value(sortOrderColumn) Is DBNull.Value Then Exit Sub
      Dim current As Integer = CInt(row.Value(sortOrderColumn))
      ' Candidates leave out rows removed from the DataTable, rows flagged deleted and rows
      ' without a sort order, so a move skips over all of them.
      Dim rows = (From r As DataRow In grid.Data.Rows
                  Where r.RowState <> DataRowState.Deleted AndAlso Not r.Field(Of Boolean?)(isDeletedColumn.ColumnName).GetValueOrDefault AndAlso r.Field(Of Integer?)(sortOrderColumn.ColumnName).HasValue
                  Select r).ToList
      ' Up takes the nearest lower value and down the nearest higher. Example: visible orders 1,
      ' 2, 4 (3 flagged deleted) with the current row at 2 moving down; the neighbour is 4, which
      ' becomes 2, while the current row becomes 4. Rows sharing the current value are never
      ' picked, because both comparisons are strict.
      Dim neighbour = If(isUp,
                         rows.Where(Function(r) r.Field(Of Integer?)(sortOrderColumn.ColumnName) < current).OrderByDescending(Function(r) r.Field(Of Integer?)(sortOrderColumn.ColumnName)).FirstOrDefault,
                         rows.Where(Function(r) r.Field(Of Integer?)(sortOrderColumn.ColumnName) > current).OrderBy(Function(r) r.Field(Of Integer?)(sortOrderColumn.ColumnName)).FirstOrDefault)
      ' At the first or last position there is no neighbour, and nothing changes.
      If neighbour Is Nothing Then Exit Sub
      Dim other As Integer = neighbour.Field(Of Integer?)(sortOrderColumn.ColumnName).Value
      ' The neighbour is written through its DataRow and the current row through the GridRow, and
      ' both are marked in the has-changed column because both sort values moved.
      neighbour.SetField(sortOrderColumn.ColumnName, current)
      neighbour.SetField(hasChangedColumn.ColumnName, True)
      row.Value(sortOrderColumn) = other
      row.Value(hasChangedColumn) = True
      grid.IsDirty = True
    End Sub

    ''' <summary>A new row is stamped with this product, which its save sends, and placed after the last row.</summary>
    Private Sub Grid_StampNewRow(grid As Grid, row As GridRow, productIDColumn As GridColumn, sortOrderColumn As GridColumn)
      ' Only a row whose product ID is still empty is stamped, so opening an editor again on the
      ' same row does not raise its sort order again.
      If row Is Nothing OrElse Not (row.Value(productIDColumn) Is Nothing OrElse row.Value(productIDColumn) Is DBNull.Value) Then Exit Sub
      row.Value(productIDColumn) = _cfg.Fields.ProductID
      ' This takes the highest sort order among rows not removed from the table, plus one. Max
      ' ignores rows without a value, and with none at all it gives Nothing, read as 0. Example:
      ' orders 1, 2 and 5 give 6, and an empty grid gives 1. Rows only flagged deleted still
      ' count.
      row.Value(sortOrderColumn) = (From r As DataRow In grid.Data.Rows Where r.RowState <> DataRowState.Deleted Select r.Field(Of Integer?)(sortOrderColumn.ColumnName)).Max().GetValueOrDefault + 1
    End Sub

    Public Sub ProductTagItemGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
      With _cfg.Fields
        Select Case buttonName
          ' Button names are matched exactly, and the up and down names are the same in both
          ' grids.
          Case "PRODUCTTAGITEMGRID_DELETEBUTTON"
            Grid_ToggleDelete(.ProductTagItemGrid, Fields.ProductTagItemGrid_Columns.ProductTagID, Fields.ProductTagItemGrid_Columns.COLUMN_ISDELETED)
          Case "COLUMN_SORTORDERUPBUTTON", "COLUMN_SORTORDERDOWNBUTTON"
            Grid_MoveSortOrder(.ProductTagItemGrid, Fields.ProductTagItemGrid_Columns.SortOrder, Fields.ProductTagItemGrid_Columns.COLUMN_HASCHANGED, Fields.ProductTagItemGrid_Columns.COLUMN_ISDELETED, buttonName = "COLUMN_SORTORDERUPBUTTON")
          Case Else
            ' Any other button leaves without running GridChanged.
            Exit Sub
        End Select
        ' The change handler runs again on the current row, so its validity is recomputed and a
        ' dirty grid turns the ProductNotes Save on.
        ProductTagItemGrid_GridChanged(.ProductTagItemGrid, .ProductTagItemGrid.CurrentRow)
      End With
    End Sub

    Public Sub ProductTagItemGrid_GridChanged(sender As Object, row As GridRow)
      If WFSV.IsSuppressEvents Then Exit Sub
      ' A row is valid exactly when its tag ID is neither Nothing nor DBNull.
      If row IsNot Nothing Then row.Value(Fields.ProductTagItemGrid_Columns.COLUMN_ISVALID) = row.Value(Fields.ProductTagItemGrid_Columns.ProductTagID) IsNot Nothing AndAlso row.Value(Fields.ProductTagItemGrid_Columns.ProductTagID) IsNot DBNull.Value
      ' Edits that leave the grid clean do not mark the screen dirty.
      If _cfg.Fields.ProductTagItemGrid.IsDirty Then FieldChanged("ProductNotes")
    End Sub

    Friend Sub ProductTagItemGrid_Leave(sender As Object, e As EventArgs)
      Dim row = _cfg.Fields.ProductTagItemGrid.CurrentRow(False)
      ' A new row still without a tag is dropped when focus leaves the grid, so no empty new row
      ' stays behind.
      If row IsNot Nothing AndAlso row.IsNewRow AndAlso (row.Value(Fields.ProductTagItemGrid_Columns.ProductTagID) Is Nothing OrElse row.Value(Fields.ProductTagItemGrid_Columns.ProductTagID) Is DBNull.Value) Then _cfg.Fields.ProductTagItemGrid.DeleteCurrentRow()
    End Sub

    Public Sub ProductTagItemGrid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)
      ' This runs whenever a cell editor opens; Grid_StampNewRow decides whether the row still
      ' needs its product and sort order.
      Grid_StampNewRow(_cfg.Fields.ProductTagItemGrid, row, Fields.ProductTagItemGrid_Columns.ProductID, Fields.ProductTagItemGrid_Columns.SortOrder)
    End Sub

    Friend Sub ProductTagItemGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
    End Sub

    ''' <summary>
    ''' The variety grid is handled exactly like the tag grid, keyed on the variety ID instead of
    ''' the tag ID.
    ''' </summary>
    Public Sub ProductVarietyGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "PRODUCTVARIETYGRID_DELETEBUTTON"
            Grid_ToggleDelete(.ProductVarietyGrid, Fields.ProductVarietyGrid_Columns.VarietyID, Fields.ProductVarietyGrid_Columns.COLUMN_ISDELETED)
          Case "COLUMN_SORTORDERUPBUTTON", "COLUMN_SORTORDERDOWNBUTTON"
            Grid_MoveSortOrder(.ProductVarietyGrid, Fields.ProductVarietyGrid_Columns.SortOrder, Fields.ProductVarietyGrid_Columns.COLUMN_HASCHANGED, Fields.ProductVarietyGrid_Columns.COLUMN_ISDELETED, buttonName = "COLUMN_SORTORDERUPBUTTON")
          Case Else
            Exit Sub
        End Select
        ProductVarietyGrid_GridChanged(.ProductVarietyGrid, .ProductVarietyGrid.CurrentRow)
      End With
    End Sub

    Public Sub ProductVarietyGrid_GridChanged(sender As Object, row As GridRow)
      If WFSV.IsSuppressEvents Then Exit Sub
      ' A variety row is valid exactly when its variety ID is neither Nothing nor DBNull.
      If row IsNot Nothing Then row.Value(Fields.ProductVarietyGrid_Columns.COLUMN_ISVALID) = row.Value(Fields.ProductVarietyGrid_Columns.VarietyID) IsNot Nothing AndAlso row.Value(Fields.ProductVarietyGrid_Columns.VarietyID) IsNot DBNull.Value
      If _cfg.Fields.ProductVarietyGrid.IsDirty Then FieldChanged("ProductNotes")
    End Sub

    Friend Sub ProductVarietyGrid_Leave(sender As Object, e As EventArgs)
      Dim row = _cfg.Fields.ProductVarietyGrid.CurrentRow(False)
      If row IsNot Nothing AndAlso row.IsNewRow AndAlso (row.Value(Fields.ProductVarietyGrid_Columns.VarietyID) Is Nothing OrElse row.Value(Fields.ProductVarietyGrid_Columns.VarietyID) Is DBNull.Value) Then _cfg.Fields.ProductVarietyGrid.DeleteCurrentRow()
    End Sub

    Public Sub ProductVarietyGrid_CellEditorInitialised(sender As Object, column As GridColumn, row As GridRow)
      Grid_StampNewRow(_cfg.Fields.ProductVarietyGrid, row, Fields.ProductVarietyGrid_Columns.ProductID, Fields.ProductVarietyGrid_Columns.SortOrder)
    End Sub

    Friend Sub ProductVarietyGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
    End Sub

    Public Sub Movement_LocationStockGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
      ' A product ID is required; the location and stock type may be Nothing and are passed on as
      ' they are.
      If row Is Nothing OrElse row.Value(Fields.Movement_LocationStockGrid_Columns.ProductID) Is Nothing Then Exit Sub
      Dim productID = CType(row.Value(Fields.Movement_LocationStockGrid_Columns.ProductID), Integer?)
      Dim locationID = CType(row.Value(Fields.Movement_LocationStockGrid_Columns.LocationID), Integer?)
      Select Case buttonName
        Case "MOVEMENT_LOCATIONSTOCKGRID_VIEWSTOCKTARGETBUTTON"
          ' Stock targets are filtered by product and location; this is also the double-click
          ' action.
          App.MainForm.OpenScreen(GetType(StockTarget.List.Configuration), New StockTarget.List.SpawnParameters With {.ProductID = productID, .LocationID = locationID}, False)
        Case "MOVEMENT_LOCATIONSTOCKGRID_VIEWSALESORDERLINE_PENDINGBUTTON"
          ' Pending sales order lines are filtered by product, by the row's location as the
          ' dispatch location, and by the row's stock type.
          App.MainForm.OpenScreen(GetType(SalesOrderLine_Pending.List.Configuration), New SalesOrderLine_Pending.List.SpawnParameters With {.ProductID = productID, .DispatchLocationID = locationID, .StockTypeID = CType(row.Value(Fields.Movement_LocationStockGrid_Columns.StockTypeID), Integer?)}, False)
        Case "MOVEMENT_LOCATIONSTOCKGRID_VIEWBONDEDSTOCKBUTTON"
          App.MainForm.OpenScreen(GetType(BondedStock.List.Configuration), New BondedStock.List.SpawnParameters With {.ProductID = productID, .LocationID = locationID}, False)
      End Select
    End Sub

    Friend Sub Movement_LocationStockGrid_RowDoubleClick(sender As Object, row As GridRow)
      ' A double-click goes through the button handler with the stock-target name, so it gets the
      ' same product ID check.
      Movement_LocationStockGrid_ButtonClick(sender, "MOVEMENT_LOCATIONSTOCKGRID_VIEWSTOCKTARGETBUTTON", row)
    End Sub

    Public Sub ProductItemCostGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
      If row Is Nothing Then Exit Sub
      Select Case buttonName
        Case "PRODUCTITEMCOSTGRID_EDITPURCHASEORDERBUTTON"
          ' Editing needs a purchase order ID; the two list lookups below open even when their
          ' dates are Nothing.
          If row.Value(Fields.ProductItemCostGrid_Columns.PurchaseOrderID) Is Nothing Then Exit Sub
          App.MainForm.OpenScreen(GetType(PurchaseOrder.Details.Configuration), New PurchaseOrder.Details.SpawnParameters With {.PurchaseOrderID = CType(row.Value(Fields.ProductItemCostGrid_Columns.PurchaseOrderID), Integer?)}, False)
        Case "PRODUCTITEMCOSTGRID_VIEWPURCHASEORDER_DELIVERYBUTTON"
          ' Delivery lookups use the row's delivery order date range and duty-only lookups the
          ' duty-only range; both also pass the row's purchase order line.
          App.MainForm.OpenScreen(GetType(PurchaseOrder.List.Configuration), New PurchaseOrder.List.SpawnParameters With {.OrderFromDate = CType(row.Value(Fields.ProductItemCostGrid_Columns.MinDeliveryOrderDate), Date?), .OrderToDate = CType(row.Value(Fields.ProductItemCostGrid_Columns.MaxDeliveryOrderDate), Date?), .RelatedPurchaseOrderLineID = CType(row.Value(Fields.ProductItemCostGrid_Columns.PurchaseOrderLineID), Integer?)}, False)
        Case "PRODUCTITEMCOSTGRID_VIEWPURCHASEORDER_DUTYONLYBUTTON"
          App.MainForm.OpenScreen(GetType(PurchaseOrder.List.Configuration), New PurchaseOrder.List.SpawnParameters With {.OrderFromDate = CType(row.Value(Fields.ProductItemCostGrid_Columns.MinDutyOnlyOrderDate), Date?), .OrderToDate = CType(row.Value(Fields.ProductItemCostGrid_Columns.MaxDutyOnlyOrderDate), Date?), .RelatedPurchaseOrderLineID = CType(row.Value(Fields.ProductItemCostGrid_Columns.PurchaseOrderLineID), Integer?)}, False)
      End Select
    End Sub

    Friend Sub ProductItemCostGrid_RowDoubleClick(sender As Object, row As GridRow)
      ' A double-click opens the row's purchase order for editing, through the same ID check.
      ProductItemCostGrid_ButtonClick(sender, "PRODUCTITEMCOSTGRID_EDITPURCHASEORDERBUTTON", row)
    End Sub

#End Region

#Region " Buttons "

    Public Sub ADDPRODUCTBUTTON_Click(sender As Object, e As EventArgs)
      ' This opens another product screen with default spawn parameters, that is, with no
      ' ProductID.
      App.MainForm.OpenScreen(GetType(Product.Details.Configuration), New Product.Details.SpawnParameters(), False)
    End Sub

    Public Sub ADDCOPYPRODUCTBUTTON_Click(sender As Object, e As EventArgs)
      ' The custom pre-navigation step decides whether the copy goes ahead, and its message is
      ' shown on success and failure alike.
      _cfg.CustomMethodResult = _cfg.CustomMethods.AddCopyProductButton_PreNav(sender, e)
      If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
      If Not _cfg.CustomMethodResult.Success Then Exit Sub
      ' The copy is opened by Fields.NewProductID, which is read only after the custom step has
      ' run.
      App.MainForm.OpenScreen(GetType(Product.Details.Configuration), New Product.Details.SpawnParameters With {.ProductID = _cfg.Fields.NewProductID}, False)
    End Sub

    ''' <summary>
    ''' Recalculates the product's average cost price from its purchases, then reloads the screen.
    ''' </summary>
    Public Sub CalcAvgCostButton_Click(sender As Object, e As EventArgs)
      ' This runs the data layer's average cost price calculation for this product.
      Dim result = RENNONOR.DataLayer.Product_CalcAvgCostPrice.Execute(_cfg.Fields.ProductID)
      If Not result.Success Then
        ' Only non-validation failures are logged, but every failure shows its user message.
        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
        MessageBoxHelper.ShowOK(result.UserErrorMessage())
      End If
      ' The ACP grid cache is cleared whether or not the calculation succeeded, so that data is
      ' fetched again along with the product.
      ProductItemCostGrid_DATA.CacheItem = Nothing
      ReloadScreen()
    End Sub

    Public Sub MAIN_VIEWPRODUCTPRICERETAILBUTTON_Click(sender As Object, e As EventArgs)
      ' The retail and trade views are fixed to duty-paid stock, and the bonded view below passes
      ' no client type.
      App.MainForm.OpenScreen(GetType(ProductPrice.List.Configuration), New ProductPrice.List.SpawnParameters With {.ProductID = _cfg.Fields.ProductID, .ClientTypeID = QUAVIRA.Common.DAL.Constants.Enums.ClientType.Retail, .StockTypeID = QUAVIRA.Common.DAL.Constants.Enums.StockType.DutyPaid}, False)
    End Sub

    Public Sub MAIN_VIEWPRODUCTPRICETRADEBUTTON_Click(sender As Object, e As EventArgs)
      App.MainForm.OpenScreen(GetType(ProductPrice.List.Configuration), New ProductPrice.List.SpawnParameters With {.ProductID = _cfg.Fields.ProductID, .ClientTypeID = QUAVIRA.Common.DAL.Constants.Enums.ClientType.Trade, .StockTypeID = QUAVIRA.Common.DAL.Constants.Enums.StockType.DutyPaid}, False)
    End Sub

    Public Sub MAIN_VIEWPRODUCTPRICEBONDEDBUTTON_Click(sender As Object, e As EventArgs)
      App.MainForm.OpenScreen(GetType(ProductPrice.List.Configuration), New ProductPrice.List.SpawnParameters With {.ProductID = _cfg.Fields.ProductID, .StockTypeID = QUAVIRA.Common.DAL.Constants.Enums.StockType.Bonded}, False)
    End Sub

    Public Sub MAIN_VIEWSUPPLIERPRICEBUTTON_Click(sender As Object, e As EventArgs)
      App.MainForm.OpenScreen(GetType(SupplierPrice.List.Configuration), New SupplierPrice.List.SpawnParameters With {.ProductID = _cfg.Fields.ProductID}, False)
    End Sub

    Private Sub EditProductPrice(productPriceID As Integer?, clientTypeID As Integer?, stockTypeID As Integer?)
      ' The editor receives the price ID held on the screen, which may be Nothing, together with
      ' this product, client type and stock type.
      Dim result = App.MainForm.OpenDialog(GetType(ProductPrice.Editor.Configuration), New ProductPrice.Editor.SpawnParameters With {.ProductPriceID = productPriceID, .ProductID = _cfg.Fields.ProductID, .ClientTypeID = clientTypeID, .StockTypeID = stockTypeID})
      ' The product is read again when the dialog was not cancelled or when it reports a
      ' row-version validation, so the prices shown on Main match what was stored.
      If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then ReloadScreen()
    End Sub

    Public Sub MAIN_EDITPRODUCTPRICE_RETAILBUTTON_Click(sender As Object, e As EventArgs)
      EditProductPrice(_cfg.Fields.RetailProductPriceID, QUAVIRA.Common.DAL.Constants.Enums.ClientType.Retail, QUAVIRA.Common.DAL.Constants.Enums.StockType.DutyPaid)
    End Sub

    Public Sub MAIN_EDITPRODUCTPRICE_TRADEBUTTON_Click(sender As Object, e As EventArgs)
      EditProductPrice(_cfg.Fields.TradeProductPriceID, QUAVIRA.Common.DAL.Constants.Enums.ClientType.Trade, QUAVIRA.Common.DAL.Constants.Enums.StockType.DutyPaid)
    End Sub

    Public Sub MAIN_EDITPRODUCTPRICE_BONDEDBUTTON_Click(sender As Object, e As EventArgs)
      ' The bonded editor is given the Retail client type with bonded stock, while the bonded list
      ' view passes none.
      EditProductPrice(_cfg.Fields.BondedProductPriceID, QUAVIRA.Common.DAL.Constants.Enums.ClientType.Retail, QUAVIRA.Common.DAL.Constants.Enums.StockType.Bonded)
    End Sub

    Public Sub MAIN_EDITSUPPLIERPRICEBUTTON_Click(sender As Object, e As EventArgs)
      ' The reload rule is the same as in EditProductPrice. RefreshState disables this button
      ' while HasMultipleSupplierPrice is set.
      Dim result = App.MainForm.OpenDialog(GetType(SupplierPrice.Editor.Configuration), New SupplierPrice.Editor.SpawnParameters With {.SupplierPriceID = _cfg.Fields.SupplierPriceID, .ProductID = _cfg.Fields.ProductID})
      If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then ReloadScreen()
    End Sub

    Public Sub MAIN_VIEWCLIENTPRICEBUTTON_Click(sender As Object, e As EventArgs)
      App.MainForm.OpenScreen(GetType(ClientPrice.Details.Configuration), New ClientPrice.Details.SpawnParameters With {.ProductID = _cfg.Fields.ProductID}, False)
    End Sub

    Public Sub PRODUCTNOTES_EDITPRODUCERBUTTON_Click(sender As Object, e As EventArgs)
      ' Nothing happens until a producer is chosen on Main.
      If Not _cfg.Fields.ProducerIDComboBox.SelectedValue.HasValue Then Exit Sub
      Dim result = App.MainForm.OpenDialog(GetType(Producer.Editor.Configuration), New Producer.Editor.SpawnParameters With {.ProducerID = _cfg.Fields.ProducerIDComboBox.SelectedValue})
      If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then ReloadScreen()
    End Sub

    Public Sub AdditionalDetails_OpenButton_Click(sender As Object, e As EventArgs)
      Dim url As String = _cfg.Fields.ProductURLTextBox.Value
      ' A blank or whitespace URL does nothing, and RefreshState also disables the button while
      ' the URL is blank.
      If String.IsNullOrWhiteSpace(url) Then Exit Sub
      Try
        ' Any exception from starting the process is shown to the user with the URL, instead of
        ' aborting the screen.
        Process.Start(url)
      Catch ex As Exception
        MessageBoxHelper.ShowOK(String.Format("'{0}' could not be opened: {1}", url, ex.Message))
      End Try
    End Sub

    ''' <summary>
    ''' Drops the cached product so the next Refresh reads it again.
    ''' </summary>
    Private Sub ReloadScreen()
      ' Grid caches are left as they are; callers that need a grid read again clear its cache item
      ' first, as CalcAvgCost and Cancel do.
      SCREENDATA.CacheItem = Nothing
      _cfg.Refresh()
    End Sub

    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        ' KeyDown calls this handler directly with no sender, so the permission is checked here as
        ' well.
        If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub
        ' The steps run in order: custom pre-save, binder pre-save, then save. A step returning
        ' False stops the chain with the edits still on screen, and a failed save skips both the
        ' refresh and the reload.
        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
        If Not _cfg.CustomMethodResult.Success Then Exit Sub
        If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub
        If _cfg.DataBinder.Main_Save() Then
          Main_RefreshControlPermissions(UserInteractionType.Refresh)
          ReloadScreen()
        End If
      End With
    End Sub

    Public Sub ProductNotesSaveButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        If .ProductNotesSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub
        If Not _cfg.DataBinder.ProductNotes_PreSave() Then Exit Sub
        ' The notes save runs first. Each grid save is called before the AndAlso, so it runs even
        ' when an earlier save failed, and isSaved ends True only if all three succeeded. Example:
        ' if the notes fail and the tags succeed, isSaved stays False but the tags are still
        ' written.
        Dim isSaved As Boolean = _cfg.DataBinder.ProductNotes_Save()
        isSaved = _cfg.DataBinder.ProductTagItemGrid_Save() AndAlso isSaved
        isSaved = _cfg.DataBinder.ProductVarietyGrid_Save() AndAlso isSaved
        ' Grid rows that failed keep an error marker, and their combined count is reported in one
        ' message.
        If .ProductTagItemGrid.HasError OrElse .ProductVarietyGrid.HasError Then
          MessageBoxHelper.ShowOK(String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .ProductTagItemGrid.ErrorCount + .ProductVarietyGrid.ErrorCount))
        End If
        ' The screen stays dirty if any of the three saves failed.
        If isSaved Then _cfg.DataBinder.IsDirty = False
        ProductNotes_RefreshControlPermissions(UserInteractionType.Refresh)
        ' The permission refresh and reload happen whether or not the saves succeeded, unlike on
        ' Main and AdditionalDetails.
        ReloadScreen()
      End With
    End Sub

    Public Sub AdditionalDetailsSaveButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        If .AdditionalDetailsSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub
        If Not _cfg.DataBinder.AdditionalDetails_PreSave() Then Exit Sub
        If _cfg.DataBinder.AdditionalDetails_Save() Then
          AdditionalDetails_RefreshControlPermissions(UserInteractionType.Refresh)
          ReloadScreen()
        End If
      End With
    End Sub

    ''' <summary>
    ''' A new product that is cancelled closes the screen; otherwise the changes are dropped and
    ''' the product is read again.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        ' Dirty flags are cleared first, so the permission refresh below, which reads IsDirty,
        ' lifts the modal hold before the screen closes.
        _cfg.DataBinder.IsDirty = False
        .ProductTagItemGrid.IsDirty = False
        .ProductVarietyGrid.IsDirty = False
        ' A ProductID of Nothing means the product has never been saved.
        If .ProductID Is Nothing Then
          ' With IsDirty now False, this turns IsModal off and enables other windows, the menus
          ' and the other tabs again before the screen closes.
          Main_RefreshControlPermissions(UserInteractionType.Cancel)
          App.MainForm.CloseScreen(_cfg)
        Else
          ' The grid caches are dropped so the tag and variety grids are read again with the
          ' product, which discards their unsaved rows.
          ProductTagItemGrid_DATA.CacheItem = Nothing
          ProductVarietyGrid_DATA.CacheItem = Nothing
          ReloadScreen()
        End If
      End With
    End Sub

    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
      ' Nothing is deleted unless the user answers Yes.
      If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this product?", False) <> DialogResult.Yes Then Exit Sub
      ' The screen closes only when the binder reports that the delete succeeded.
      If _cfg.DataBinder.Delete() Then App.MainForm.CloseScreen(_cfg)
    End Sub

#End Region

#Region " Permissions and state "

    ''' <summary>
    ''' While the screen is dirty the application is held modal: other windows, the menus and the
    ''' other tabs are read-only, and only the selected tab's Save (when valid) and Cancel work.
    ''' </summary>
    Private Sub RefreshTabControlPermissions(tabName As String, saveButton As Button, cancelButton As Button, isValid As Boolean)
      With _cfg.Fields
        ' isData is the screen-wide dirty flag set by FieldChanged.
        Dim isData As Boolean = _cfg.DataBinder.IsDirty
        ' When dirty, everything outside this tab becomes read-only; when clean, it is all enabled
        ' again.
        Dim modalPermissionType As PermissionType = If(isData, PermissionType.ReadOnly, PermissionType.Enabled)

        App.MainForm.IsModal = isData
        App.MainForm.SetNonActiveWindows(modalPermissionType)
        App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
        App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType
        ' The current tab is excluded so the user can keep editing it.
        SetScreenTabModalPermissionType(tabName, modalPermissionType)

        ' These buttons all lead away from pending edits, to other screens, dialogs, a delete, a
        ' copy or a reload, so they follow the modal state. Each tab's own Save and Cancel are set
        ' below.
        For Each button In {.DeleteButton, .AddProductButton, .AddCopyProductButton, .CalcAvgCostButton, .Main_ViewProductPriceRetailButton, .Main_ViewProductPriceTradeButton, .Main_ViewProductPriceBondedButton, .Main_ViewSupplierPriceButton, .Main_EditProductPrice_RetailButton, .Main_EditProductPrice_TradeButton, .Main_EditProductPrice_BondedButton, .Main_EditSupplierPriceButton, .Main_ViewClientPriceButton, .ProductNotes_EditProducerButton}
          button.ControlPermissions.ModalPermissionType = modalPermissionType
          button.ControlPermissions.ApplyPermissionType()
        Next

        ' Save needs pending changes and a valid tab.
        saveButton.ControlPermissions.ModalPermissionType = If(isData AndAlso isValid, PermissionType.Enabled, PermissionType.ReadOnly)
        ' Cancel is also enabled on a product never saved, even when clean. Example: a new product
        ' with no name typed has Save read-only and Cancel enabled, while a saved product with no
        ' edits has both read-only.
        cancelButton.ControlPermissions.ModalPermissionType = If(isData OrElse .ProductID Is Nothing, PermissionType.Enabled, PermissionType.ReadOnly)
        saveButton.ControlPermissions.ApplyPermissionType()
        cancelButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Sub Main_RefreshControlPermissions(Optional userInteractionType As UserInteractionType = UserInteractionType.NotSet, Optional gridName As String = Nothing)
      With _cfg.Fields
        ' Main is the only tab whose Save also depends on a validity check.
        RefreshTabControlPermissions("Main", .MainSaveButton, .MainCancelButton, Main_IsValid())
      End With
    End Sub

    Public Sub ProductNotes_RefreshControlPermissions(Optional userInteractionType As UserInteractionType = UserInteractionType.NotSet, Optional gridName As String = Nothing)
      With _cfg.Fields
        ' ProductNotes has no validity check here, so its Save is enabled whenever the screen is
        ' dirty; AdditionalDetails below works the same way.
        RefreshTabControlPermissions("ProductNotes", .ProductNotesSaveButton, .ProductNotesCancelButton, True)
      End With
    End Sub

    Public Sub AdditionalDetails_RefreshControlPermissions(Optional userInteractionType As UserInteractionType = UserInteractionType.NotSet, Optional gridName As String = Nothing)
      With _cfg.Fields
        RefreshTabControlPermissions("AdditionalDetails", .AdditionalDetailsSaveButton, .AdditionalDetailsCancelButton, True)
      End With
    End Sub

    ''' <summary>
    ''' A product needs its required fields (name, type, producer, VAT type); a strength when its
    ''' type needs one.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
      With _cfg.Fields
        ' A name made only of whitespace counts as missing.
        If String.IsNullOrWhiteSpace(.ProductNameTextBox.Value) Then Return False
        If Not .ProductTypeIDComboBox.SelectedValue.HasValue Then Return False
        If Not .ProducerIDComboBox.SelectedValue.HasValue Then Return False
        If Not .VATTypeIDComboBox.SelectedValue.HasValue Then Return False
        ' An IsStrengthReq of Nothing counts as not required, and the strength box is checked only
        ' against Nothing, so any other value passes.
        If .IsStrengthReq.GetValueOrDefault AndAlso .ProductStrengthTextBox.Value Is Nothing Then Return False
        Return True
      End With
    End Function

    Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, permissionType As PermissionType)
      With _cfg.Fields
        ' Of the five screen tabs, the one whose Name equals excludeScreenTab is left unchanged,
        ' and a name that matches none changes all five.
        For Each screenTab As CloudStreet.WinForms.Layout.Tabs.Tab In {.MainTab, .ProductNotesTab, .AdditionalDetailsTab, .Movement_LocationStockTab, .ProductItemCostTab}
          If screenTab.Name <> excludeScreenTab Then
            screenTab.ControlPermissions.ModalPermissionType = permissionType
            screenTab.ControlPermissions.ApplyPermissionType()
          End If
        Next
      End With
    End Sub

    Protected Function GetState() As State
      With _cfg.Fields
        ' The arguments are, in order: new product, existing product, several supplier prices, no
        ' URL, and strength not required. Nothing counts as False for the supplier and strength
        ' flags, so an unknown strength requirement means not required.
        Return New State(Not .ProductID.HasValue, .ProductID.HasValue, .HasMultipleSupplierPrice.GetValueOrDefault, String.IsNullOrWhiteSpace(.ProductURLTextBox.Value), Not .IsStrengthReq.GetValueOrDefault)
      End With
    End Function

    ''' <summary>
    ''' A product not yet saved has only its Main tab and Save/Cancel; several supplier prices
    ''' cannot be edited from here; Open needs a URL; strength is required only where the product
    ''' type needs it.
    ''' </summary>
    Public Sub RefreshState()
      Try
        With _cfg.Fields
          _currentState = GetState()

          ' These controls make sense only for a product already saved, and they are hidden while
          ' the state is Add.
          Dim productOnly As New List(Of Object) From {.ProductNotesTab, .AdditionalDetailsTab, .Movement_LocationStockTab, .ProductItemCostTab, .DeleteButton, .AddCopyProductButton, .CalcAvgCostButton, .Main_ViewProductPriceRetailButton, .Main_ViewProductPriceTradeButton, .Main_ViewProductPriceBondedButton, .Main_ViewSupplierPriceButton, .Main_EditProductPrice_RetailButton, .Main_EditProductPrice_TradeButton, .Main_EditProductPrice_BondedButton, .Main_EditSupplierPriceButton, .Main_ViewClientPriceButton}
          For Each control In productOnly
            ' ResetState clears the previous state permission first, so once a new product is
            ' saved, its hidden tabs and buttons come back on the next RefreshState.
            control.ControlPermissions.ResetState()
            If _currentState.Add Then control.ControlPermissions.StatePermissionType = PermissionType.Hidden
          Next
          ' The edit supplier price button is in productOnly, so the loop's reset runs before this
          ' Disabled and does not wipe it.
          If _currentState.HasMultipleSupplierPrice Then .Main_EditSupplierPriceButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

          ' The Open button is reset on its own because it is not in productOnly.
          .AdditionalDetails_OpenButton.ControlPermissions.ResetState()
          If _currentState.HasNoProductURL Then .AdditionalDetails_OpenButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

          ' Strength is required exactly when the product type needs it.
          .ProductStrengthTextBox.IsRequired = Not _currentState.IsNotStrengthReq

          ' All state permissions are set before any is applied, so each control is applied once
          ' with its final value.
          For Each control In productOnly
            control.ControlPermissions.ApplyPermissionType()
          Next
          .AdditionalDetails_OpenButton.ControlPermissions.ApplyPermissionType()
        End With
      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(, , ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Shows the row counts of the loaded stock and cost grids in their tab captions.
    ''' </summary>
    Public Sub ApplyTabCount()
      With _cfg.Fields
        ' A caption changes only once its grid's cache holds data; until then the tab keeps its
        ' current caption. Example: three stock rows give the caption Stock (3).
        If Movement_LocationStockGrid_DATA.CacheItem IsNot Nothing AndAlso Movement_LocationStockGrid_DATA.CacheItem.Data IsNot Nothing Then
          .Tabs.SetCaption("Movement_LocationStock", String.Format("Stock ({0})", Movement_LocationStockGrid_DATA.CacheItem.Data.Rows.Count))
        End If
        If ProductItemCostGrid_DATA.CacheItem IsNot Nothing AndAlso ProductItemCostGrid_DATA.CacheItem.Data IsNot Nothing Then
          .Tabs.SetCaption("ProductItemCost", String.Format("ACP Calculation ({0})", ProductItemCostGrid_DATA.CacheItem.Data.Rows.Count))
        End If
      End With
    End Sub

#End Region

  End Class
End Namespace
