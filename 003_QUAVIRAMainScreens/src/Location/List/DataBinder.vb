Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.Location.List.Fields

Namespace Location.List
    ''' <summary>
    ''' Loads the location list into the grid and fills the location type filter choices. Both
    ''' methods read the filter controls through the shared Configuration's Fields.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' Queries the data layer with the current search text and selected location type, adds
        ''' five bookkeeping columns to the returned table, resets the grid's edit and error state,
        ''' then rebinds the grid and applies its permissions.
        ''' </summary>
        Public Sub Refresh_Grid()

            Dim fld = _cfg.Fields

            ' The result is stored in Grid_DATA.CacheItem. Its Data table is the same object that
            ' gets extended and handed to the grid below.
            Grid_DATA.CacheItem = RENNONOR.DataLayer.Location_List.Get(
                fld.DBSearchTextFilterTextBox.Value,
                False,
                fld.LocationTypeIDFilterComboBox.SelectedValue
            )

            ' A failed load throws here, before RefreshGrid runs, so the grid keeps showing its
            ' previous rows.
            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

            fld.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

            Dim gridFeedDataTable = Grid_DATA.CacheItem.Data

            ' These columns hold per-row state. A fresh row reads as valid, not deleted, unchanged
            ' and error-free, with empty error text. DataColumnCollection.Add throws when a column
            ' with the same name already exists, so this relies on Get returning a table without
            ' these columns.
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' The error button column is hidden at design level, so it stays out of view after a
            ' fresh load.
            Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            ' Clearing IsDirty and ErrorData drops edit and error state left over from the
            ' previously bound rows.
            fld.Grid.IsDirty = False
            fld.Grid.ErrorData = Nothing

            fld.Grid.RefreshGrid(gridFeedDataTable)
            ' This is applied after the rebind so that the Enabled runtime permission set above
            ' takes effect on the refreshed grid.
            fld.Grid.ControlPermissions.ApplyPermissionType()

        End Sub

        ''' <summary>
        ''' Runs with events suppressed. It blanks both filters before first initialisation, reloads
        ''' the location type combo from the data layer, and then sets the filter button's modal
        ''' permission.
        ''' </summary>
        Public Sub RefreshMainFilters()

            Dim fld = _cfg.Fields

            ' Suppression keeps the value changes below from firing change handlers. The Finally
            ' block lifts it even when the location type load throws.
            WFSV.IsSuppressEvents = True
            Try

            ' Both filters are cleared only before initialisation. On later calls the user's
            ' search text and type stay, and Refresh_Grid reads them.
            If Not _cfg.IsInitialised Then
                fld.DBSearchTextFilterTextBox.Value = Nothing
                fld.LocationTypeIDFilterComboBox.SelectedValue = Nothing
            End If

            FILTER_PANEL_DATA.LocationTypeID_CACHEITEM = RENNONOR.DataLayer.LocationType.Get
            If Not FILTER_PANEL_DATA.LocationTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LocationTypeID_CACHEITEM)
            ' The combo takes LOCATIONTYPEID as each item's value and LOCATIONTYPENAME as its
            ' displayed text.
            fld.LocationTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationTypeID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.LocationType.Fields.LOCATIONTYPEID, QUAVIRA.Common.DAL.Silos.LocationType.Fields.LOCATIONTYPENAME)

            Finally
            WFSV.IsSuppressEvents = False
            End Try

            ' The filter button permission is set only after suppression has been lifted, and it
            ' is not set if the location type load threw above.
            If Filters_IsValid() Then
                fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

        End Sub

        Public Function Filters_IsValid() As Boolean
            Return True
        End Function

    End Class
End Namespace
