Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace VoucherNo.List
    ''' <summary>
    ''' Fills the list's filters and grid: Refresh_Grid fetches rows for the current filters into
    ''' Grid_DATA, RefreshMainFilters sets first-time defaults, and Filters_IsValid gates both the
    ''' Filter button and the content panel.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Read by Configuration.Refresh, where True forces the filters to be rebuilt.
        ''' </summary>
        Public Property IsDirty As Boolean = False


        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub


        Public Sub Refresh_Grid()

            Dim fld = _cfg.Fields

            ' The result goes into the shared Grid_DATA.CacheItem, whose freshness
            ' Grid_DATA.IsValid checks later.
            Grid_DATA.CacheItem = RENNONOR.DataLayer.VoucherNo_List.Get(
                fld.ClientID,
                fld.HasValueRemainingFilterCheckBox.IsChecked.Value,
                fld.IsDispatchedFilterCheckBox.IsChecked.Value,
                fld.VoucherNoFilterTextBox.Value,
                fld.WooCommerceVoucherNoFilterTextBox.Value
            )

            ' A failed fetch raises ScreenDataException; Configuration's Initialise and Refresh
            ' turn that type into SetAbortAndClose when it reaches them.
            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

            fld.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

            Dim gridFeedDataTable = Grid_DATA.CacheItem.Data

            ' Five working columns are added with defaults (valid, not deleted, unchanged, no
            ' error flag, empty error text); DataColumnCollection.Add throws on a name already
            ' present, so the fetched table must arrive without them.
            gridFeedDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridFeedDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            ' The dirty flag and error data are reset before binding, so the freshly loaded rows
            ' start clean.
            fld.Grid.IsDirty = False
            fld.Grid.ErrorData = Nothing

            fld.Grid.RefreshGrid(gridFeedDataTable)
            fld.Grid.ControlPermissions.ApplyPermissionType()

        End Sub


        Public Sub RefreshMainFilters()

            Dim fld = _cfg.Fields

            ' Events are suppressed only while default values are written, and restored before the
            ' Filter button's state is set.
            WFSV.IsSuppressEvents = True

            If Not _cfg.IsInitialised Then
                ' Opens as Clear leaves it: no client or voucher, both check boxes ticked.
                fld.ClientID = Nothing
                fld.ClientIDFilterSelector.Value = Nothing
                fld.VoucherNoFilterTextBox.Value = Nothing
                fld.WooCommerceVoucherNoFilterTextBox.Value = Nothing
                fld.HasValueRemainingFilterCheckBox.IsChecked = True
                fld.IsDispatchedFilterCheckBox.IsChecked = True
            End If

            WFSV.IsSuppressEvents = False

            ' Invalid filters hide the Filter button rather than disabling it.
            If Filters_IsValid() Then
                fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

        End Sub

        ' The voucher number must lie within its box's range (Leave removes a value outside it).
        Public Function Filters_IsValid() As Boolean
            Dim fld = _cfg.Fields

            ' Example: with MinValue 1 and MaxValue 100, 150 fails and 100 passes; an empty box
            ' passes, and no other filter is checked.
            If fld.VoucherNoFilterTextBox.Value IsNot Nothing AndAlso
               (fld.VoucherNoFilterTextBox.Value < fld.VoucherNoFilterTextBox.MinValue OrElse
                fld.VoucherNoFilterTextBox.Value > fld.VoucherNoFilterTextBox.MaxValue) Then Return False

            Return True
        End Function

    End Class
End Namespace
