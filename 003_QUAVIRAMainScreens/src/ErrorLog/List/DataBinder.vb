Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.ErrorLog.List.Fields

Namespace ErrorLog.List
    ''' <summary>
    ''' Turns the filter values into an error log query, fills the grid from the result, and sets up
    ''' the filter defaults and the error type list. Configuration reads IsDirty to decide whether
    ''' Refresh must reload the filters.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' The filter values are passed to the data layer by position, with Nothing as the fourth
        ''' argument. An unset errors-only checkbox is passed as False through GetValueOrDefault.
        ''' </summary>
        Public Sub Refresh_Grid()

            Dim fld = _cfg.Fields

            Grid_DATA.CacheItem = RENNONOR.DataLayer.ErrorLog.Get(
                fld.DateFromFilterDatePicker.Value,
                fld.DateToFilterDatePicker.Value,
                fld.DBSearchTextFilterTextBox.Value,
                Nothing,
                fld.ErrorNoFilterTextBox.Value,
                fld.ErrorTypeIDFilterComboBox.SelectedValue,
                fld.IsErrorFilterCheckBox.IsChecked.GetValueOrDefault,
                fld.MajorVersionFilterTextBox.Value,
                fld.MinorVersionFilterTextBox.Value,
                fld.UserNameFilterTextBox.Value,
                fld.WebUserNameFilterTextBox.Value
            )

            ' Throws before the result is used. Configuration.Refresh catches the
            ' ScreenDataException and turns it into an abort and close.
            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

            fld.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

            Dim gridFeedDataTable = Grid_DATA.CacheItem.Data

            ' Adds five bookkeeping columns whose defaults mark every row as valid, not deleted,
            ' unchanged and free of errors, with empty error text. Their names come from the
            ' matching hidden GridColumns in Fields. The columns are added to the table just
            ' fetched, so each call works on a fresh table.
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' The error button column is hidden, and the grid is marked clean with no error data
            ' before it is rebound.
            Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            fld.Grid.IsDirty = False
            fld.Grid.ErrorData = Nothing

            fld.Grid.RefreshGrid(gridFeedDataTable)
            ' Permissions are applied after the rebind, so they cover the columns the refresh has
            ' just set up.
            fld.Grid.ControlPermissions.ApplyPermissionType()

        End Sub

        ''' <summary>
        ''' Events stay suppressed while defaults are set and the combo is refilled, so no change
        ''' handlers fire. The Finally block restores them even when the error type fetch throws.
        ''' </summary>
        Public Sub RefreshMainFilters()

            Dim fld = _cfg.Fields

            WFSV.IsSuppressEvents = True
            Try

            ' Defaults apply only before the first ShowScreen completes: both dates are set to
            ' RENNONOR.SysDate, errors-only is ticked, and every other filter is cleared. Later
            ' reloads keep whatever values the user has entered.
            If Not _cfg.IsInitialised Then
                fld.ErrorTypeIDFilterComboBox.SelectedValue = Nothing
                fld.ErrorNoFilterTextBox.Value = Nothing
                fld.UserNameFilterTextBox.Value = Nothing
                fld.WebUserNameFilterTextBox.Value = Nothing
                fld.MajorVersionFilterTextBox.Value = Nothing
                fld.MinorVersionFilterTextBox.Value = Nothing
                fld.DateFromFilterDatePicker.Value = RENNONOR.SysDate
                fld.DateToFilterDatePicker.Value = RENNONOR.SysDate
                fld.IsErrorFilterCheckBox.IsChecked = True
                fld.DBSearchTextFilterTextBox.Value = Nothing
            End If

            ' The error type list is fetched on every call. The combo uses ERRORTYPEID as the
            ' value and ERRORTYPENAME as the display text.
            FILTER_PANEL_DATA.ErrorTypeID_CACHEITEM = RENNONOR.DataLayer.ErrorType.Get
            If Not FILTER_PANEL_DATA.ErrorTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ErrorTypeID_CACHEITEM)
            fld.ErrorTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ErrorTypeID_CACHEITEM.Data, "ERRORTYPEID", "ERRORTYPENAME")

            Finally
            WFSV.IsSuppressEvents = False
            End Try

            ' The Filter button is shown only when both dates pass Filters_IsValid.
            If Filters_IsValid() Then
                fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

        End Sub

        ''' <summary>
        ''' Checks only that each date lies within its own picker's MinValue and MaxValue, bounds
        ''' included. A value one day past MaxValue returns False. The other filters are not
        ''' checked.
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
