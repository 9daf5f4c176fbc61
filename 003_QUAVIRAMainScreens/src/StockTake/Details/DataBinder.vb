' Loads one stocktake's header record and the data for its three grids and filter panel into the
' screen's fields, and saves edited rows of the main item grid back. RefreshControls reads the
' header through LoadScreenData and fills LocationID, which the filter panel and the grid combos
' then use to scope their stock-location lists. Each Refresh_ method reloads its grid, adds five
' helper columns and merges back any rows that failed an earlier save. Grid_Save collects those
' failed rows into ErrorData, so the next Refresh_Grid can show them on top of fresh data with
' their error text.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports Security = CloudStreet.WinForms.Security

Namespace StockTake.Details
''' <summary>
''' Binds the stocktake details screen. Every method reads and writes controls through _cfg.Fields
''' and keeps results in the shared SCREENDATA, Grid_DATA, FILTER_PANEL_DATA and per-grid _DATA
''' holders.
''' </summary>
Public Class DataBinder
  ''' <summary>
  ''' Screen configuration supplied by the caller. It gives access to the fields, the spawn
  ''' parameters, the IsInitialised and IsAbortAndClose flags, and the DataBinder itself.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Cleared by RefreshControls once the header values are reloaded.
  ''' </summary>
  Public Property IsDirty As Boolean = False
  Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub
  ''' <summary>
  ''' Fetches the stocktake header row into SCREENDATA.CacheItem when StocktakeID is set, and clears
  ''' the cache item otherwise. RefreshControls reads it right after this call.
  ''' </summary>
  Private Sub LoadScreenData()
    With _cfg.Fields
      If .StocktakeID.HasValue Then
        Dim ci As QUAVIRA.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.StockTake.Get(.StocktakeID)
        ' Three checks, tried in order: the call failed, the result is not exactly one row, or
        ' that row has a null LocationID. Each one throws, so SCREENDATA is left unchanged.
        If Not ci.Success Then
          Throw New ScreenDataException(ci)
        ElseIf Not ci.IsSingleRow Then
          Throw New ScreenDataException(ci, True)
        ElseIf Not ci.Data.Rows(0).Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.StockTake.Fields.LOCATIONID).HasValue Then
          Throw New ScreenDataException(String.Format("An error occurred while filtering results for 'StockLocationIDFilterComboBox': " & _
            "'LocationID' is NULL"), False, True, Nothing, ci.ParameterText)
        End If
        ' Reached only with a single row that has a LocationID, which lets RefreshControls read
        ' single values from it safely.
        SCREENDATA.CacheItem = ci
      Else
        SCREENDATA.CacheItem = Nothing
      End If
    End With
  End Sub
  ''' <summary>
  ''' Reloads the header-derived fields from the stocktake record. Events are suppressed throughout,
  ''' so setting fields does not start change handlers.
  ''' </summary>
  Public Sub RefreshControls()
    With _cfg.Fields
      WFSV.IsSuppressEvents = True
      Try
      ' ----------------------------------------------------------
      If Not _cfg.IsInitialised Then ' Set control defaults and DB table fields not bound to a control
        .AddedDateTime = Nothing
        .HasInvalidCorrection = False
        .IsUnconfirmed = False
        .LocationID = Nothing
        .StocktakeID = Nothing
        .SubtitleText = Nothing
        .StocktakeID = _cfg.SpawnParameters.StocktakeID
      End If
      ' Can throw ScreenDataException; the Finally block still turns event suppression back off.
      LoadScreenData()
      ' Leaves before any value is read from the cache item. Suppression is switched off here and
      ' again by Finally.
      If _cfg.IsAbortAndClose Then
        WFSV.IsSuppressEvents = False
        Exit Sub
      End If
      ' Each header value is read only when a stocktake ID exists, because SCREENDATA.CacheItem is
      ' Nothing otherwise.
      If .StocktakeID.HasValue Then .AddedDateTime = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(QUAVIRA.Common.DAL.Silos.StockTake.Fields.ADDEDDATETIME, True)
      If .StocktakeID.HasValue Then .HasInvalidCorrection = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.StockTake.Fields.HASINVALIDCORRECTION, True)
      If .StocktakeID.HasValue Then .IsUnconfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(QUAVIRA.Common.DAL.Silos.StockTake.Fields.ISUNCONFIRMED, True)
      ' With no stocktake on first load, IsUnconfirmed is held at False; later refreshes keep
      ' whatever value it already has.
      If Not .StocktakeID.HasValue AndAlso Not _cfg.IsInitialised Then .IsUnconfirmed = False
      ' LocationID scopes the stock-location lists built in RefreshGridCombos_Grid and
      ' RefreshMainFilters.
      If .StocktakeID.HasValue Then .LocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(QUAVIRA.Common.DAL.Silos.StockTake.Fields.LOCATIONID, True)
      If .StocktakeID.HasValue Then .SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.StockTake.Fields.SUBTITLETEXT, True)
      Finally
      ' ----------------------------------------------------------
      WFSV.IsSuppressEvents = False
      End Try
      ' Set after Finally, so it runs on the normal path but not on the early Exit Sub or after an
      ' exception.
      Me.IsDirty = False
    End With
  End Sub
  Public Sub SetControlInitialValues()
  End Sub
  ''' <summary>
  ''' Reloads the stocktake item grid using the filter panel values. It also re-applies any rows
  ''' that Grid_Save failed to save, and sets the grid's permissions. With no stocktake, the grid is
  ''' hidden.
  ''' </summary>
  Public Sub Refresh_Grid()
    With _cfg.Fields
      RefreshGridCombos_Grid()
      If .StocktakeID.HasValue Then
        RefreshGridCombos_Grid()
        ' The filters come straight from the controls. IsChecked.Value is read for both
        ' checkboxes, and RefreshMainFilters sets both to False on first load.
        Grid_DATA.CacheItem = RENNONOR.DataLayer.StocktakeItem_List.Get(CStr(.DBSearchTextFilterTextBox.Value), .CountByUIDFilterComboBox.SelectedValue, _
          .IsNotAsPlannedFilterCheckBox.IsChecked.Value, .IsNotEmptyLocationFilterCheckBox.IsChecked.Value, .ProductID, .StockLocationIDFilterComboBox.SelectedValue, _
          .StocktakeID)
        If Not Grid_DATA.CacheItem.Success Then
          Throw New ScreenDataException(Grid_DATA.CacheItem)
        End If
        .Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Update
        Dim gridData As DataTable = Grid_DATA.CacheItem.Data
        ' The five helper columns default to IsValid True, ErrorText "" and False for the rest, so
        ' freshly loaded rows start clean. ItemArray copies below are positional, so the columns
        ' must keep this order to line up with ErrorData, which Grid_Save cloned from grid data
        ' that had them.
        gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
        ' ErrorData is non-null only when a previous save failed for at least one row.
        If .Grid.ErrorData IsNot Nothing Then
          Dim notDisplayedList As New List(Of String)
          For Each errorRow As DataRow In .Grid.ErrorData.Rows
            Dim validRows As IEnumerable(Of DataRow)
            Dim recordId As Integer?
            recordId = errorRow.Field(Of Integer?)(Fields.Grid_Columns.StocktakeItemID.ColumnName)
            ' An error row with no StocktakeItemID was never saved, so no server row can match it.
            ' It is put back at the top of the grid.
            If recordId Is Nothing Then
              Dim newDataRow As DataRow
              newDataRow = gridData.NewRow
              newDataRow.ItemArray = errorRow.ItemArray
              gridData.Rows.InsertAt(newDataRow, 0)
              Continue For
            Else
              ' Matches on StocktakeItemID. A grid row whose ID is null compares as Nothing, which
              ' Where treats as no match.
              validRows = From row As DataRow In gridData.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.StocktakeItemID.ColumnName) = recordId Select row
            End If
            ' The row was not returned by this reload, so its error cannot be shown. It is kept
            ' for the message, using the error text from its first "*" onward, one entry per row.
            If Not validRows.Any() Then
              Dim errorText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
              notDisplayedList.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.StocktakeItemID.ColumnName, recordId, ControlChars.NewLine, errorText.Substring(errorText.IndexOf("*")) & ControlChars.NewLine & ""))
            Else
              ' Overwrites the first reloaded row with the same ID with the failed row's edited
              ' values, error flag and text.
              gridData.Rows(gridData.Rows.IndexOf(validRows(0))).ItemArray = errorRow.ItemArray
            End If
          Next
          If notDisplayedList.Count > 0 Then
            MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. " & _
              "The related grid row may have been updated or deleted by another user." & _
              "{0}Rows affected:{1}{2}", ControlChars.NewLine & ControlChars.NewLine, ControlChars.NewLine & ControlChars.NewLine, String.Join(ControlChars.NewLine, notDisplayedList.ToArray)), False)
          End If
          ' The error button shows only if at least one error row landed on the grid. For example,
          ' 3 errors with 1 not displayed gives 3 > 1, so Read; 2 errors with both missing gives 2
          ' > 2, which is false, so Hide.
          If .Grid.ErrorData.Rows.Count > notDisplayedList.Count Then
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Read
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hide
          End If
          ' While error rows are shown, inserting is switched off and the grid stays dirty, so the
          ' next Grid_Save tries the failed rows again.
          .Grid.IsInsertable = False
          .Grid.IsDirty = True
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hide
          .Grid.IsInsertable = True
          .Grid.IsDirty = False
        End If
        ' Cleared so the same errors are merged only once. Grid_Save rebuilds ErrorData if the
        ' retry fails again.
        .Grid.ErrorData = Nothing
        .Grid.RefreshGrid(gridData)
        ' ----------------------------------------------------------
        .Grid.ControlPermissions.DesignPermissionType = Security.PermissionType.Update
      Else
        .Grid.ControlPermissions.DesignPermissionType = Security.PermissionType.Hide
      End If
      ' Applies the design and runtime permission types set above to the control, in both the
      ' stocktake and no-stocktake cases.
      .Grid.ControlPermissions.ApplyPermissionType()
    End With
  End Sub
  ''' <summary>
  ''' Does the same reload and error merge as Refresh_Grid, for the totals grid. Rows are matched on
  ''' StockTakeID, the country-by-user filter is not passed, and IsInsertable is never changed.
  ''' </summary>
  Public Sub Refresh_StocktakeItem_TotalsGrid()
    With _cfg.Fields
      If .StocktakeID.HasValue Then
        StocktakeItem_TotalsGrid_DATA.CacheItem = RENNONOR.DataLayer.StocktakeItem_Totals.Get(CStr(.DBSearchTextFilterTextBox.Value), .IsNotAsPlannedFilterCheckBox.IsChecked.Value, _
          .IsNotEmptyLocationFilterCheckBox.IsChecked.Value, .ProductID, .StocktakeID)
        If Not StocktakeItem_TotalsGrid_DATA.CacheItem.Success Then
          Throw New ScreenDataException(StocktakeItem_TotalsGrid_DATA.CacheItem)
        End If
        .StocktakeItem_TotalsGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Update
        Dim gridData As DataTable = StocktakeItem_TotalsGrid_DATA.CacheItem.Data
        gridData.Columns.Add(New DataColumn(Fields.StocktakeItem_TotalsGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        gridData.Columns.Add(New DataColumn(Fields.StocktakeItem_TotalsGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        gridData.Columns.Add(New DataColumn(Fields.StocktakeItem_TotalsGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        gridData.Columns.Add(New DataColumn(Fields.StocktakeItem_TotalsGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        gridData.Columns.Add(New DataColumn(Fields.StocktakeItem_TotalsGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
        If .StocktakeItem_TotalsGrid.ErrorData IsNot Nothing Then
          Dim notDisplayedList As New List(Of String)
          For Each errorRow As DataRow In .StocktakeItem_TotalsGrid.ErrorData.Rows
            Dim validRows As IEnumerable(Of DataRow)
            Dim recordId As Integer?
            ' The key here is StockTakeID. A null key puts the error row at the top, as in the
            ' main grid.
            recordId = errorRow.Field(Of Integer?)(Fields.StocktakeItem_TotalsGrid_Columns.StockTakeID.ColumnName)
            If recordId Is Nothing Then
              Dim newDataRow As DataRow
              newDataRow = gridData.NewRow
              newDataRow.ItemArray = errorRow.ItemArray
              gridData.Rows.InsertAt(newDataRow, 0)
              Continue For
            Else
              validRows = From row As DataRow In gridData.Rows Where row.Field(Of Integer?)(Fields.StocktakeItem_TotalsGrid_Columns.StockTakeID.ColumnName) = recordId Select row
            End If
            ' Not-found error rows are listed in the same message format as the main grid, using
            ' the text from the first "*".
            If Not validRows.Any() Then
              Dim errorText As String = errorRow.Field(Of String)(Fields.StocktakeItem_TotalsGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
              notDisplayedList.Add(String.Format("{0}: {1}{2}{3}", Fields.StocktakeItem_TotalsGrid_Columns.StockTakeID.ColumnName, recordId, ControlChars.NewLine, errorText.Substring(errorText.IndexOf("*")) & ControlChars.NewLine & ""))
            Else
              gridData.Rows(gridData.Rows.IndexOf(validRows(0))).ItemArray = errorRow.ItemArray
            End If
          Next
          If notDisplayedList.Count > 0 Then
            MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. " & _
              "The related grid row may have been updated or deleted by another user." & _
              "{0}Rows affected:{1}{2}", ControlChars.NewLine & ControlChars.NewLine, ControlChars.NewLine & ControlChars.NewLine, String.Join(ControlChars.NewLine, notDisplayedList.ToArray)), False)
          End If
          ' Read when at least one error row was merged, Hide when none were.
          If .StocktakeItem_TotalsGrid.ErrorData.Rows.Count > notDisplayedList.Count Then
            Fields.StocktakeItem_TotalsGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Read
          Else
            Fields.StocktakeItem_TotalsGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hide
          End If
          ' The grid stays dirty so its merged error rows are still marked as pending.
          .StocktakeItem_TotalsGrid.IsDirty = True
        Else
          Fields.StocktakeItem_TotalsGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hide
          .StocktakeItem_TotalsGrid.IsDirty = False
        End If
        .StocktakeItem_TotalsGrid.ErrorData = Nothing
        .StocktakeItem_TotalsGrid.RefreshGrid(gridData)
        ' ----------------------------------------------------------
        .StocktakeItem_TotalsGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Update
      Else
        .StocktakeItem_TotalsGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Hide
      End If
      .StocktakeItem_TotalsGrid.ControlPermissions.ApplyPermissionType()
    End With
  End Sub
  ''' <summary>
  ''' Loads the invalid-correction rows for the stocktake, filtered only by ProductID. It merges
  ''' error rows by ProductID and, like the totals grid, leaves IsInsertable unchanged.
  ''' </summary>
  Public Sub Refresh_StocktakeItem_InvalidCorrectionGrid()
    With _cfg.Fields
      If .StocktakeID.HasValue Then
        StocktakeItem_InvalidCorrectionGrid_DATA.CacheItem = RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.Get(
            .ProductID,
            .StocktakeID)
        If Not StocktakeItem_InvalidCorrectionGrid_DATA.CacheItem.Success Then
          Throw New ScreenDataException(StocktakeItem_InvalidCorrectionGrid_DATA.CacheItem)
        End If
        .StocktakeItem_InvalidCorrectionGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Update
        Dim gridData As DataTable = StocktakeItem_InvalidCorrectionGrid_DATA.CacheItem.Data
        gridData.Columns.Add(New DataColumn(Fields.StocktakeItem_InvalidCorrectionGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        gridData.Columns.Add(New DataColumn(Fields.StocktakeItem_InvalidCorrectionGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        gridData.Columns.Add(New DataColumn(Fields.StocktakeItem_InvalidCorrectionGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        gridData.Columns.Add(New DataColumn(Fields.StocktakeItem_InvalidCorrectionGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        gridData.Columns.Add(New DataColumn(Fields.StocktakeItem_InvalidCorrectionGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
        If .StocktakeItem_InvalidCorrectionGrid.ErrorData IsNot Nothing Then
          Dim notDisplayedList As New List(Of String)
          For Each errorRow As DataRow In .StocktakeItem_InvalidCorrectionGrid.ErrorData.Rows
            Dim validRows As IEnumerable(Of DataRow)
            Dim recordId As Integer?
            ' Rows are keyed by ProductID. An error row with a null ProductID is inserted at the
            ' top rather than matched.
            recordId = errorRow.Field(Of Integer?)(Fields.StocktakeItem_InvalidCorrectionGrid_Columns.ProductID.ColumnName)
            If recordId Is Nothing Then
              Dim newDataRow As DataRow
              newDataRow = gridData.NewRow
              newDataRow.ItemArray = errorRow.ItemArray
              gridData.Rows.InsertAt(newDataRow, 0)
              Continue For
            Else
              ' When several rows share a ProductID, only the first match receives the error
              ' values at the ItemArray copy below.
              validRows = From row As DataRow In gridData.Rows Where row.Field(Of Integer?)(Fields.StocktakeItem_InvalidCorrectionGrid_Columns.ProductID.ColumnName) = recordId Select row
            End If
            If Not validRows.Any() Then
              Dim errorText As String = errorRow.Field(Of String)(Fields.StocktakeItem_InvalidCorrectionGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
              notDisplayedList.Add(String.Format("{0}: {1}{2}{3}", Fields.StocktakeItem_InvalidCorrectionGrid_Columns.ProductID.ColumnName, recordId, ControlChars.NewLine, errorText.Substring(errorText.IndexOf("*")) & ControlChars.NewLine & ""))
            Else
              gridData.Rows(gridData.Rows.IndexOf(validRows(0))).ItemArray = errorRow.ItemArray
            End If
          Next
          If notDisplayedList.Count > 0 Then
            MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. " & _
              "The related grid row may have been updated or deleted by another user." & _
              "{0}Rows affected:{1}{2}", ControlChars.NewLine & ControlChars.NewLine, ControlChars.NewLine & ControlChars.NewLine, String.Join(ControlChars.NewLine, notDisplayedList.ToArray)), False)
          End If
          ' Same rule as the other grids: the error button is visible only if more error rows
          ' exist than could not be displayed.
          If .StocktakeItem_InvalidCorrectionGrid.ErrorData.Rows.Count > notDisplayedList.Count Then
            Fields.StocktakeItem_InvalidCorrectionGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Read
          Else
            Fields.StocktakeItem_InvalidCorrectionGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hide
          End If
          .StocktakeItem_InvalidCorrectionGrid.IsDirty = True
        Else
          Fields.StocktakeItem_InvalidCorrectionGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hide
          .StocktakeItem_InvalidCorrectionGrid.IsDirty = False
        End If
        ' Clears the error rows after merging, so a later refresh shows the plain data.
        .StocktakeItem_InvalidCorrectionGrid.ErrorData = Nothing
        .StocktakeItem_InvalidCorrectionGrid.RefreshGrid(gridData)
        ' ----------------------------------------------------------
        .StocktakeItem_InvalidCorrectionGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Update
      Else
        .StocktakeItem_InvalidCorrectionGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Hide
      End If
      .StocktakeItem_InvalidCorrectionGrid.ControlPermissions.ApplyPermissionType()
    End With
  End Sub
  ''' <summary>
  ''' Loads the dropdown sources for the item grid's ProductID and StockLocationID columns. It
  ''' throws ScreenDataException when either lookup fails.
  ''' </summary>
  Private Sub RefreshGridCombos_Grid()
    With _cfg.Fields
      'Get CacheItems
      Grid_DATA.ProductID_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(False, True) 'InventoryItemOnly=FALSE, IgnoreClientCodeMatchRule=TRUE
      If Not Grid_DATA.ProductID_CACHEITEM.Success Then
        Throw New ScreenDataException(Grid_DATA.ProductID_CACHEITEM)
      End If
      ' Stock locations are loaded only once RefreshControls has set LocationID. Otherwise the
      ' cache item keeps whatever it held from an earlier call.
      If .LocationID IsNot Nothing Then
        Grid_DATA.StockLocationID_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(Nothing, .LocationID)
        If Not Grid_DATA.StockLocationID_CACHEITEM.Success Then
          Throw New ScreenDataException(Grid_DATA.StockLocationID_CACHEITEM)
        End If
      End If
      'Set ComboData
      .Grid.SetComboData(Fields.Grid_Columns.ProductID, Grid_DATA.ProductID_CACHEITEM?.Data)
      ' The null-conditional passes Nothing as combo data when the stock-location cache item has
      ' never been assigned.
      .Grid.SetComboData(Fields.Grid_Columns.StockLocationID, Grid_DATA.StockLocationID_CACHEITEM?.Data)
    End With
  End Sub

  ''' <summary>
  ''' Sets up the filter panel: defaults on first load, the stock-location and counted-by-user
  ''' dropdown lists, the spawn-supplied ProductID and the product name display. Change events are
  ''' suppressed while this runs.
  ''' </summary>
  Public Sub RefreshMainFilters()
    With _cfg.Fields
      ' FILTERS ----------------------------------------------------------
      WFSV.IsSuppressEvents = True
      Try
      ' First-load defaults clear every filter. The checkboxes must be False, not Nothing, because
      ' Refresh_Grid reads IsChecked.Value.
      If Not _cfg.IsInitialised Then ' Set filter defaults
        .DBSearchTextFilterTextBox.Value = Nothing
        .StockLocationIDFilterComboBox.SelectedValue = Nothing
        .ProductID = Nothing
        .CountByUIDFilterComboBox.SelectedValue = Nothing
        .IsNotEmptyLocationFilterCheckBox.IsChecked = False
        .IsNotAsPlannedFilterCheckBox.IsChecked = False
      End If
      ' The location list is scoped to LocationID, so RefreshControls needs to run first for it to
      ' reflect the stocktake's location.
      FILTER_PANEL_DATA.StockLocationID_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(Nothing, .LocationID)
      If Not FILTER_PANEL_DATA.StockLocationID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.StockLocationID_CACHEITEM)
      End If
      .StockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockLocationID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, _
              QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)
      If Not _cfg.IsInitialised Then ' Set filter defaults
        ' Applied after the location combo is built. This runs only on first load and only when
        ' the screen was spawned with a value.
        If _cfg.SpawnParameters.HasSpawnCallValue Then .ProductID = _cfg.SpawnParameters.ProductID
      End If
      ' Supplies the counted-by filter combo, keyed by DBUSERID and showing DISPLAYNAME.
      FILTER_PANEL_DATA.CountByUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(False)
      If Not FILTER_PANEL_DATA.CountByUID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.CountByUID_CACHEITEM)
      End If
      .CountByUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CountByUID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, _
              QUAVIRA.Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)
      If Not _cfg.IsInitialised Then ' Set filter defaults
        ' These re-set the checkboxes to False on first load when no spawn value was given. A
        ' spawned call keeps the False set above.
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsNotEmptyLocationFilterCheckBox.IsChecked = False
      End If
      If Not _cfg.IsInitialised Then ' Set filter defaults
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsNotAsPlannedFilterCheckBox.IsChecked = False
      End If
      ' Reads the ProductID set above, so it must run after the spawn assignment.
      ProductIDFilterSelector_SetDisplayValue()
      Finally
      'Set Filter Permissions
      WFSV.IsSuppressEvents = False
      End Try
      ' Permissions are set after Finally, so they run with events active. Filters_IsValid returns
      ' True, so the button is given Allow.
      If _cfg.DataBinder.Filters_IsValid() Then
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Allow
      Else
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hide
      End If
    End With
  End Sub
  ''' <summary>
  ''' Returns True without inspecting any filter value.
  ''' </summary>
  Public Function Filters_IsValid() As Boolean
    With _cfg.Fields
      Return True
    End With
  End Function

  ''' <summary>
  ''' Shows the full product name in the product selector for the chosen ProductID. The selector is
  ''' cleared when there is no ID or the search returns no rows.
  ''' </summary>
  Public Sub ProductIDFilterSelector_SetDisplayValue()
    With _cfg.Fields
      If .ProductID IsNot Nothing Then
        ' Searches by ProductID only. Every other criterion is passed as Nothing or False.
        Dim searchResult = RENNONOR.DataLayer.Product_Search.Get(Nothing, False, _
                                                                                  .ProductID, Nothing, Nothing, False, False, _
                                                                                  False, False, _
                                                                                  Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, _
                                                                                  Nothing, False, False, _
                                                                                  False, False)
        If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
        Dim filteredData As DataTable = searchResult.Data
        If GeneralHelpers.IsNotEmpty(filteredData) Then
          ' Takes the first row's PRODUCTFULLNAME when the search returns more than one row.
          .ProductIDFilterSelector.Value = filteredData.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.PRODUCTFULLNAME).ToString
        Else
          .ProductIDFilterSelector.Value = Nothing
        End If
      Else
        .ProductIDFilterSelector.Value = Nothing
      End If
    End With
  End Sub

  ''' <summary>
  ''' Returns Nothing until RefreshControls has loaded a stocktake that has a subtitle.
  ''' </summary>
  Public Function GetScreenSubTitle() As String
    Return _cfg.Fields.SubtitleText
  End Function

  ''' <summary>
  ''' Saves each changed, non-deleted row of the item grid, one call per row. Failures are collected
  ''' into ErrorData for Refresh_Grid to show again. Returns the grid's IsSuccess after the counts
  ''' are updated.
  ''' </summary>
  Public Function Grid_Save() As Boolean
    With _cfg.Fields
      If .Grid.IsDirty Then
        ' Counts are reset only when there is something to save. A clean grid returns IsSuccess
        ' from its existing counts.
        .Grid.ResetCounts()
        ' A row is saved only when HASCHANGED is True and ISDELETED is False. A null in either
        ' column makes the condition Nothing, which Where skips.
        For Each editedRow In From changedRow As DataRow In .Grid.Data.AsEnumerable()
                                              Where ( _
                                                (changedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName)) _
                                                And _
                                                (Not changedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName)))
                                              Select changedRow

          Dim PR As QUAVIRA.Common.DAL.Framework.ProcResult
          ' A new row added on the grid has a null STOCKTAKEITEMID. Refresh_Grid later puts such a
          ' row back at the top if its save fails.
          PR = RENNONOR.DataLayer.StocktakeItem.Save( _
                                                            editedRow.Field(Of Decimal?)(QUAVIRA.Common.DAL.Silos.StocktakeItem_List.Fields.ACTUALITEMQTY) _
                                                            , editedRow.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.StocktakeItem_List.Fields.PRODUCTID) _
                                                            , editedRow.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.StocktakeItem_List.Fields.STOCKLOCATIONID) _
                                                            , editedRow.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.StocktakeItem_List.Fields.STOCKTAKEID) _
                                                            , editedRow.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.StocktakeItem_List.Fields.STOCKTAKEITEMID)
                                                            )
          If Not PR.Success Then
            ' Only failures that are not validation errors are logged. Validation failures reach
            ' the user through the row's error text alone.
            If PR.IsNotValidation Then MainForm.LogScreenProcResultError(PR, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\StockTake\StockTake.Details\DataBinder.vb", "Grid_Save")
            ' The message and flag are written to the live row first, so the imported copy in
            ' ErrorData carries them.
            editedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, PR.UserErrorMessage())
            editedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
            ' Cloning copies the grid data's schema, including the helper columns, but no rows.
            ' This keeps the copied ItemArray positions in line with the grid data's columns.
            If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone()
            .Grid.ErrorData.ImportRow(editedRow)
            ' Each failed row adds one to ErrorCount and each saved row adds one to SuccessCount;
            ' the loop carries on after a failure.
            .Grid.ErrorCount += 1
          Else
            .Grid.SuccessCount += 1
          End If
        Next
      End If
      ' This comes from the grid's own counters, which the loop above updated.
      Return .Grid.IsSuccess
    End With
  End Function

End Class
End Namespace
