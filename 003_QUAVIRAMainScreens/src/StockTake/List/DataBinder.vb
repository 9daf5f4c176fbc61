Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security

Namespace StockTake.List
''' <summary>
''' Loads the stock take list and the filter panel's location list and pushes them into the screen's
''' controls. Refresh_Grid fetches the list into the shared Grid_DATA cache, filters a copy against
''' the filter panel's current values and hands that copy to the grid. RefreshMainFilters sets the
''' filter defaults before the first initialisation, loads the location combo through
''' FILTER_PANEL_DATA, and uses Filters_IsValid to decide whether the Filter button is allowed. A
''' failed data call in either load throws ScreenDataException to the caller.
''' </summary>
Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
    End Sub

    Public Sub Refresh_Grid()
        With _cfg.Fields
            Grid_DATA.CacheItem = RENNONOR.DataLayer.StockTake_List.Get()
            If Not Grid_DATA.CacheItem.Success Then
                Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
            End If

            ' The list procedure takes no filters: the filter panel's values are applied here.
            Dim gridData As DataTable = Grid_DATA.CacheItem.Data.Copy()
            ' Looping over the array from Select() rather than the Rows collection lets rows be
            ' deleted inside the loop; only the copy changes, so the cached table keeps every row.
            For Each row As DataRow In gridData.Select()
                ' Only the date part is kept, so the time of day never affects the range tests; a
                ' null AddedDateTime becomes Nothing.
                Dim addedDate As Date? = If(IsDBNull(row(Fields.Grid_Columns.AddedDateTime.ColumnName)), CType(Nothing, Date?), CDate(row(Fields.Grid_Columns.AddedDateTime.ColumnName)).Date)
                ' A row is deleted when any active filter rejects it. Example: with From and To
                ' both set to 3 March, a row added on 3 March at 17:45 is kept, while a row with
                ' no AddedDateTime is dropped as soon as either date is set; with the check box
                ' ticked, rows whose IsUnconfirmed is anything but True, including null, are
                ' dropped.
                If (.LocationIDFilterComboBox.SelectedValue IsNot Nothing AndAlso Not Equals(row(Fields.Grid_Columns.LocationID.ColumnName), CInt(.LocationIDFilterComboBox.SelectedValue))) _
                    OrElse (.DateFromFilterDatePicker.Value.HasValue AndAlso (Not addedDate.HasValue OrElse addedDate < .DateFromFilterDatePicker.Value.Value.Date)) _
                    OrElse (.DateToFilterDatePicker.Value.HasValue AndAlso (Not addedDate.HasValue OrElse addedDate > .DateToFilterDatePicker.Value.Value.Date)) _
                    OrElse (.IsUnconfirmedFilterCheckBox.IsChecked.GetValueOrDefault() AndAlso Not Equals(row(Fields.Grid_Columns.IsUnconfirmed.ColumnName), True)) Then
                    row.Delete()
                End If
            Next
            ' Commits the deletions so the removed rows are gone from the table before it reaches
            ' the grid.
            gridData.AcceptChanges()

            ' The five bookkeeping columns are added after filtering, and their default values
            ' fill them in for every remaining row.
            gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            .Grid.ControlPermissions.RuntimePermissionType = PermissionType.AllowEdit
            .Grid.ErrorData = Nothing
            .Grid.IsDirty = False
            .Grid.RefreshGrid(gridData, Nothing)
            .Grid.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Sub RefreshMainFilters()
        With _cfg.Fields
            WFSV.IsSuppressEvents = True
            Try

            ' Defaults apply only before the first initialisation: no location, no dates,
            ' unconfirmed only; later refreshes leave the user's choices in place.
            If Not _cfg.IsInitialised Then
                .LocationIDFilterComboBox.SelectedValue = Nothing
                .DateFromFilterDatePicker.Value = Nothing
                .DateToFilterDatePicker.Value = Nothing
                .IsUnconfirmedFilterCheckBox.IsChecked = True
            End If

            FILTER_PANEL_DATA.LocationID_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(False, False, False, True, False, True, False, False)
            If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM, False, False)
            End If
            .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Location_SimpleList.Fields.LOCATIONID, Location_SimpleList.Fields.LOCATIONNAME)

            Finally
            WFSV.IsSuppressEvents = False
            End Try

            ' Runs after the Finally, so the Filter button's permission is set with events no
            ' longer suppressed; an inverted date range disables the button.
            If Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ALLOW Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.AllowNoAccess
        End With
    End Sub

    ''' <summary>
    ''' Returns False only when both dates are set and From is later than To, so an empty date on
    ''' either side always counts as valid. This compares the full values, not just their date parts
    ''' as Refresh_Grid does.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
        With _cfg.Fields
            If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value > .DateToFilterDatePicker.Value Then Return False
        End With
        Return True
    End Function

End Class
End Namespace
