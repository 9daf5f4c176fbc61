' Loads the product-selection list into its grid and keeps the filter controls in step with the
' screen configuration. Refresh_Grid fetches rows using the current search text, active flag and
' child product, adds bookkeeping columns, merges any rows held in the grid's error data, then
' binds. RefreshMainFilters resets the filters on first use and applies defaults while events are
' suppressed. It then resolves the child product's display text and sets the filter button through
' Filters_IsValid. All methods read and write the same Fields object taken from the configuration.
Namespace ProductSelection.List

  Public Class DataBinder

#Region "DECLARATIONS & SETUP"

    ''' <summary>
    ''' Supplies Fields, IsInitialised, SpawnParameters and DataBinder. It is fixed at construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration
    End Sub

#End Region

#Region "MAIN PROCEDURES"

    Public Sub Refresh_Grid()
      '-- setup
      Dim f As Fields = _cfg.Fields
      '-- get data & transform to cm table
      Grid_DATA.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductSelection.Get(
                         CStr(f.DBSearchTextFilterTextBox.Value), f.IsActiveFilterCheckBox.IsChecked,
                         Nothing, f.ChildProductID)
      ' A failed fetch throws before any grid state is touched, so the previous binding stays
      ' intact.
      If Not Grid_DATA.CacheItem.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)
      f.Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
      Dim gridData As DataTable = Grid_DATA.CacheItem.Data
      With gridData
        ' These five columns hold row state for the grid. Their defaults mean a row starts valid,
        ' not deleted, unchanged, and with no error.
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {
                       .DefaultValue = True})
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {
                       .DefaultValue = False})
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {
                       .DefaultValue = False})
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {
                       .DefaultValue = False})
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {
                       .DefaultValue = ""})

        '-- message grid errors
        If f.Grid.ErrorData IsNot Nothing Then
          '-- get error grid rows & update their row index in the dt
          Dim record As System.Data.DataRow
          Dim messages As New List(Of String)
          ' Each error row is placed back by ProductID. For example, an error row with ProductID
          ' 42 overwrites the fetched row 42 so its error flag and text appear. If 42 was not
          ' fetched, a message is queued instead. Rows with no ProductID are treated as unsaved
          ' new rows.
          For Each r As Data.DataRow In f.Grid.ErrorData.Rows
            record = r
            Dim productID As Integer? = r.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName)
            If productID IsNot Nothing Then
              Dim matchingRows = (From row As System.Data.DataRow In .Rows Select row).Where(
                  Function(row As System.Data.DataRow) row.Field(Of Integer?)(Fields.Grid_Columns.ProductID.ColumnName) =
                  productID)
              If Not matchingRows.Any Then
                Dim e As String = record.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                ' The message keeps the error text from its first "*" onward.
                messages.Add(
                  $"{Fields.Grid_Columns.ProductID.ColumnName}: {productID}{vbNewLine}{If(e.Substring(e.IndexOf("*")) & vbNewLine, "")}")
              Else
                ' The whole ItemArray is copied, which relies on the error table having the same
                ' column order as the fetched table.
                .Rows(.Rows.IndexOf(matchingRows(0))).ItemArray = record.ItemArray
              End If
            Else
              Dim drNew As DataRow = .NewRow()
              drNew.ItemArray = record.ItemArray
              ' Unsaved new rows go to the top of the grid.
              .Rows.InsertAt(drNew, 0)
            End If
          Next
          '-- inform user of rows that were updated elsewhere
          If messages.Count > 0 Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(
            $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, messages.ToArray)}",
            False)
          '-- reset buttons etc.
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType =
            If(f.Grid.ErrorData.Rows.Count > messages.Count, CloudStreet.WinForms.Security.PermissionType.Viewable,
               CloudStreet.WinForms.Security.PermissionType.Hidden)
          ' Restored error rows carry pending edits, so the grid stays dirty. The error button
          ' above is shown only if some error row was placed. For example, 3 error rows with 1
          ' unmatched gives Viewable, while 3 with 3 unmatched gives Hidden.
          f.Grid.IsDirty = True
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.
                                                                                             PermissionType.Hidden
          f.Grid.IsDirty = False
        End If
        ' Cleared so a later refresh does not merge the same errors again.
        f.Grid.ErrorData = Nothing

        '-- bind
        f.Grid.RefreshGrid(gridData, Nothing)
        ' Applied after binding so the Editable type set earlier takes effect on the new data.
        f.Grid.ControlPermissions.ApplyPermissionType()
      End With
    End Sub
  
    Public Sub RefreshMainFilters()
      '-- setup
      Dim f As Fields = _cfg.Fields
      '-- build filter states
      CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
      ' The Finally block turns event suppression back off even if the child product lookup
      ' throws.
      Try
      ' Before initialisation the filters are cleared. The active filter is then switched on
      ' unless the screen was spawned with a call value.
      If Not _cfg.IsInitialised Then
        f.DBSearchTextFilterTextBox.Value = Nothing
        f.ChildProductID = nothing
        f.IsActiveFilterCheckBox.IsChecked = False
      End If
      '-- default filter value
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          f.IsActiveFilterCheckBox.IsChecked = True
        End If
      End If     
      '-- special selectors
      ChildProductIDFilterSelector_SetDisplayValue()
      '-- display values
      Finally
      CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
      End Try
      '-- display with filters values
      If _cfg.DataBinder.Filters_IsValid Then
        f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Active
      Else
        f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      End If
      f = Nothing
    End Sub
  
    ''' <summary>
    ''' Returns True in every case, so RefreshMainFilters always makes the filter button Active.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
      Dim f As Fields = _cfg.Fields
      '-- standard
      filters_isvalid = True
    End Function

    ''' <summary>
    ''' Turns the stored ChildProductID into display text for its selector, or clears the selector
    ''' when there is no ID.
    ''' </summary>
    Public Sub ChildProductIDFilterSelector_SetDisplayValue()
      Dim f As Fields = _cfg.Fields
      '-- get value if needed
      If f.ChildProductID IsNot Nothing Then
        ' Searches products by ID alone. Only the first returned row's full name is shown, and an
        ' empty result clears the selector.
        Dim searchResult = CType(QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Product_Search.Get(Nothing, False, f.ChildProductID,
                                    Nothing, Nothing, False, False, False, False, Nothing, Nothing, Nothing, Nothing,
                                    Nothing, Nothing, Nothing, False, False, False, False),
                                    QUAVIRA.Common.DAL.Framework.CacheItem)
        If Not searchResult.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(searchResult)
        Dim dt As DataTable = searchResult.Data
        '-- display the value
        If QUAVIRA.Common.Helpers.GeneralHelpers.IsNotEmpty(dt) Then
          f.ChildProductIDFilterSelector.Value = dt.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.PRODUCTFULLNAME).ToString
        Else
          f.ChildProductIDFilterSelector.Value = Nothing
        End If
      Else
        f.ChildProductIDFilterSelector.Value = Nothing
      End If
      f = Nothing
    End Sub

#End Region

  End Class

End Namespace
