Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace Supplier.List
    ''' <summary>
    ''' Loads the supplier grid rows and the two filter combo lists from RENNONOR.DataLayer. Each
    ''' result is kept in the Grid_DATA or FILTER_PANEL_DATA cache items, and any failed load is
    ''' turned into a ScreenDataException.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False


        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub


        ''' <summary>
        ''' Queries suppliers with the current search text, active flag, supplier type and currency.
        ''' It then adds five bookkeeping columns to the returned table and hands the table to the
        ''' grid. A failed query throws before the grid is touched, so the grid keeps its old rows.
        ''' </summary>
        Public Sub Refresh_Grid()

            Dim fld = _cfg.Fields

            Grid_DATA.CacheItem = RENNONOR.DataLayer.Supplier_List.Get(
                fld.DBSearchTextFilterTextBox.Value,
                fld.IsActiveFilterCheckBox.IsChecked.Value,
                fld.SupplierTypeIDFilterComboBox.SelectedValue,
                fld.CurrencyIDFilterComboBox.SelectedValue
            )

            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

            fld.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

            Dim gridFeedDataTable = Grid_DATA.CacheItem.Data

            ' When a column is added to a table that already has rows, ADO.NET fills the new
            ' column in those rows with its DefaultValue. Every loaded supplier therefore starts
            ' out valid, not deleted, unchanged, with no error flag and an empty error text.
            gridFeedDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridFeedDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' Freshly loaded rows carry no errors, so the error button column is hidden at design
            ' level.
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            ' The dirty flag and error data are cleared before rebinding, so nothing from an
            ' earlier edit carries over to the new rows.
            fld.Grid.IsDirty = False
            fld.Grid.ErrorData = Nothing

            fld.Grid.RefreshGrid(gridFeedDataTable)
            ' Permissions are applied after RefreshGrid so the Enabled runtime permission set
            ' above takes effect on the newly bound grid.
            fld.Grid.ControlPermissions.ApplyPermissionType()

        End Sub


        Public Sub RefreshMainFilters()

            Dim fld = _cfg.Fields

            ' Events are suppressed so that setting filter values and loading the combos do not
            ' fire the SelectedValueChanged and ToggleStateChanged handlers wired by the
            ' Controller. The Finally block turns suppression off again even when a lookup load
            ' throws.
            WFSV.IsSuppressEvents = True
            Try

            ' The filter values are reset only before the screen is initialised. On later calls
            ' the user's current filter choices are kept and only the combo lists are reloaded.
            If Not _cfg.IsInitialised Then
                fld.DBSearchTextFilterTextBox.Value = Nothing
                fld.SupplierTypeIDFilterComboBox.SelectedValue = Nothing
                fld.CurrencyIDFilterComboBox.SelectedValue = Nothing
                ' Opens showing active suppliers only, as Clear leaves it.
                fld.IsActiveFilterCheckBox.IsChecked = True
            End If

            FILTER_PANEL_DATA.SupplierTypeID_CACHEITEM = RENNONOR.DataLayer.SupplierType.Get
            If Not FILTER_PANEL_DATA.SupplierTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.SupplierTypeID_CACHEITEM)
            ' The combo stores the supplier type id as its value and shows the type name as its
            ' text.
            fld.SupplierTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SupplierTypeID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.SupplierType.Fields.SUPPLIERTYPEID, QUAVIRA.Common.DAL.Silos.SupplierType.Fields.SUPPLIERTYPENAME)

            FILTER_PANEL_DATA.CurrencyID_CACHEITEM = RENNONOR.DataLayer.Currency.Get
            If Not FILTER_PANEL_DATA.CurrencyID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.CurrencyID_CACHEITEM)
            ' Currency is stored by id and displayed by its code.
            fld.CurrencyIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CurrencyID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Currency.Fields.CURRENCYID, QUAVIRA.Common.DAL.Silos.Currency.Fields.CURRENCYCODE)

            Finally
            WFSV.IsSuppressEvents = False
            End Try

            ' Filters_IsValid returns True, so the Filter button ends up Enabled here.
            If Filters_IsValid() Then
                fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

        End Sub

        ' Text, combo and check box filters cannot hold an invalid value.
        Public Function Filters_IsValid() As Boolean
            Return True
        End Function

    End Class
End Namespace
