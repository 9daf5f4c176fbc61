Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.PickList.List.Fields

Namespace PickList.List
    ''' <summary>
    ''' Loads the location lists and the grid rows through RENNONOR.DataLayer, keeps the results in
    ''' the FILTER_PANEL_DATA and Grid_DATA module caches, and pushes them into Fields.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Read by Configuration.Refresh: when True, even an initialised screen reloads its
        ''' filters.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' Queries pick lists using the current filter values. A failed result is thrown as a
        ''' ScreenDataException built from the cache item, so the screen's error handling can show
        ''' its message.
        ''' </summary>
        Public Sub Refresh_Grid()

            Dim fld = _cfg.Fields

            Grid_DATA.CacheItem = RENNONOR.DataLayer.PickList_List.Get(
                fld.DateFromFilterDatePicker.Value,
                fld.DateToFilterDatePicker.Value,
                fld.FromLocationIDFilterComboBox.SelectedValue,
                fld.IsUnconfirmedFilterCheckBox.IsChecked.Value,
                fld.PickListRefFilterTextBox.Value,
                fld.ToLocationIDFilterComboBox.SelectedValue
            )

            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

            fld.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

            Dim gridFeedDataTable = Grid_DATA.CacheItem.Data

            ' Adds five bookkeeping columns to the returned table. Their defaults make every
            ' loaded row valid, not deleted, unchanged and error-free, with empty error text.
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' Hides the error button column and clears dirty and error state, so freshly loaded
            ' data starts clean. The rows are bound before permissions are applied.
            Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            fld.Grid.IsDirty = False
            fld.Grid.ErrorData = Nothing

            fld.Grid.RefreshGrid(gridFeedDataTable)
            fld.Grid.ControlPermissions.ApplyPermissionType()

        End Sub

        ''' <summary>
        ''' Events are suppressed so that setting values and lists does not fire the handlers
        ''' Controller wired. The Finally block turns events back on even when a location lookup
        ''' throws.
        ''' </summary>
        Public Sub RefreshMainFilters()

            Dim fld = _cfg.Fields

            WFSV.IsSuppressEvents = True
            Try

            ' Defaults apply only before the first show: reference, locations and dates are
            ' emptied and the unconfirmed box is ticked. Later refreshes keep whatever the user
            ' entered.
            If Not _cfg.IsInitialised Then
                fld.PickListRefFilterTextBox.Value = Nothing
                fld.FromLocationIDFilterComboBox.SelectedValue = Nothing
                fld.ToLocationIDFilterComboBox.SelectedValue = Nothing
                fld.DateFromFilterDatePicker.Value = Nothing
                fld.DateToFilterDatePicker.Value = Nothing
                fld.IsUnconfirmedFilterCheckBox.IsChecked = True
            End If

            ' Both combo boxes load the same list with the same argument, but each keeps its own
            ' cache item so FILTER_PANEL_DATA.IsValid can expire them independently.
            FILTER_PANEL_DATA.FromLocationID_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(True)
            If Not FILTER_PANEL_DATA.FromLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FromLocationID_CACHEITEM)
            fld.FromLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FromLocationID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONID, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONNAME)

            FILTER_PANEL_DATA.ToLocationID_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(True)
            If Not FILTER_PANEL_DATA.ToLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ToLocationID_CACHEITEM)
            fld.ToLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ToLocationID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONID, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONNAME)

            Finally
            WFSV.IsSuppressEvents = False
            End Try

            ' Evaluated after events are back on: the Filter button is enabled only when both
            ' dates are within range, and hidden otherwise.
            If Filters_IsValid() Then
                fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

        End Sub

        ''' <summary>
        ''' Each picker's Value must lie within its own MinValue and MaxValue, inclusive. A value
        ''' equal to either bound passes; one day below MinValue returns False. The From date is
        ''' never compared with the To date.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            Dim fld = _cfg.Fields

            If fld.DateFromFilterDatePicker.Value < fld.DateFromFilterDatePicker.MinValue OrElse
            fld.DateFromFilterDatePicker.Value > fld.DateFromFilterDatePicker.MaxValue Then Return False

            If fld.DateToFilterDatePicker.Value < fld.DateToFilterDatePicker.MinValue OrElse
            fld.DateToFilterDatePicker.Value > fld.DateToFilterDatePicker.MaxValue Then Return False

            Return True
        End Function

    End Class
End Namespace
