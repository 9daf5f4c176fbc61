Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Settings

Namespace BrokingBondedStock.List
  ''' <summary>
  ''' Loads the location filter and the broking bonded stock grid for the list screen.
  ''' </summary>
  Public Class DataBinder

    ''' <summary>
    ''' Screen configuration that supplies the Fields whose controls this class reads and fills.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
    End Sub

    ''' <summary>
    ''' Queries the data layer with the client, the selected location and the product from the
    ''' filter panel; the first argument is always Nothing. The result is kept in
    ''' Grid_DATA.CacheItem and its table is bound to the grid. An unsuccessful result is thrown as
    ''' a ScreenDataException before the grid is touched.
    ''' </summary>
    Public Sub Refresh_Grid()
      Dim fields = _cfg.Fields

      Grid_DATA.CacheItem = RENNONOR.DataLayer.BrokingBondedStock.Get(Nothing, fields.ClientID, fields.LocationIDFilterComboBox.SelectedValue, fields.ProductID)
      If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)
      fields.Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite

      Dim gridDataTable = Grid_DATA.CacheItem.Data
      ' Adds five row-state columns to the fetched table. Their defaults give each row, including
      ' rows already loaded, the state: valid, not deleted, unchanged, no error flag and empty
      ' error text.
      gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
      gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

      Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      ' The dirty flag and error data are cleared before rebinding, and permissions are applied
      ' only after the new table is bound.
      fields.Grid.IsDirty = False
      fields.Grid.ErrorData = Nothing
      fields.Grid.RefreshGrid(gridDataTable)
      fields.Grid.ControlPermissions.ApplyPermissionType()
    End Sub

    Public Sub RefreshMainFilters()
      Dim fields As Fields = _cfg.Fields
      ' Events stay suppressed while the filters are reset and reloaded; the Finally turns
      ' suppression off again even when a load throws.
      WFSV.IsSuppressEvents = True
      Try
      ' Filters are cleared only before the screen is initialised, so later refreshes keep the
      ' user's selections.
      If Not _cfg.IsInitialised Then
        fields.LocationIDFilterComboBox.SelectedValue = Nothing
        fields.ClientID = Nothing
        fields.ClientIDFilterSelector.Value = Nothing
        fields.ProductID = Nothing
        fields.ProductIDFilterSelector.Value = Nothing
      End If

      FILTER_PANEL_DATA.LocationID_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(False, True, False, False, False, False, False, False)
      If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)
      ' The combo box takes LOCATIONID as its value and LOCATIONNAME as its display text.
      fields.LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Location_SimpleList.Fields.LOCATIONID, Location_SimpleList.Fields.LOCATIONNAME)

      Finally
      WFSV.IsSuppressEvents = False
      End Try
    End Sub

    ''' <summary>
    ''' Every filter may be empty: with none set the grid lists all broking bonded stock.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
      Return True
    End Function

  End Class
End Namespace
