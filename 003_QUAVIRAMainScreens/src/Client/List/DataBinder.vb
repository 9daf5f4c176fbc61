' Loads the client list grid and its filter panel, reading and writing the screen controls held in
' the configuration's Fields. RefreshMainFilters sets up the filter controls and reloads the three
' combo box sources, then enables the filter button only when Filters_IsValid passes. Refresh_Grid
' queries clients with the current filter values and adds bookkeeping columns. It then merges any
' rows held in the grid's ErrorData back into the fresh table and hands the result to the grid.
' ErrorData is used up on each grid refresh, and the grid's IsDirty flag reports whether error
' rows were present.
Namespace Client.List
Partial Public Class DataBinder

#Region " Private Members "

    ''' <summary>
    ''' Shared screen configuration: supplies Fields, IsInitialised, SpawnParameters and the
    ''' DataBinder that RefreshMainFilters calls back into.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region " Instantiation "

    Public Sub New(configuration As Configuration)

        _cfg = configuration

    End Sub

#End Region

#Region " Public Properties "

    Public Property IsDirty As Boolean = False

#End Region

#Region " Data "

    Public Sub Refresh_Grid()

        Dim cfg = _cfg.Fields

        ' Filter values are passed by position, with two Nothing arguments between the account
        ' manager and client type values; each checkbox is read through IsChecked.Value.
        Grid_DATA.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_List.Get(CStr(cfg.DBSearchTextFilterTextBox.Value), cfg.AccountManagerUIDFilterComboBox.SelectedValue, Nothing, Nothing, cfg.ClientTypeIDFilterComboBox.SelectedValue, cfg.IsActiveFilterCheckBox.IsChecked.Value, cfg.IsNotAnonymousFilter, cfg.FilterDirectDebitScheduleTypeIDFilterComboBox.SelectedValue, cfg.IsNotWWAgencyFilterCheckBox.IsChecked.Value, cfg.IsWWAgencyFilterCheckBox.IsChecked.Value, cfg.IsWooCommerceFilterCheckBox.IsChecked.Value, cfg.IsNotWooCommerceFilterCheckBox.IsChecked.Value)
        ' A failed query stops the refresh before the grid, its permissions or ErrorData are
        ' touched.
        If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)

        cfg.Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Visible

        Dim baseTable = Grid_DATA.CacheItem.Data

        With baseTable

            ' The tracking columns are added before the merge below, so rows copied from ErrorData
            ' by ItemArray line up with them; fetched rows default to valid, not deleted,
            ' unchanged and error-free.
            .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            If cfg.Grid.ErrorData Is Nothing = False Then

                Dim rowsNoLongerExistOnGrid = New List(Of String)

                For Each dr As DataRow In cfg.Grid.ErrorData.Rows

                    ' A row with no ClientID is treated as new and inserted. A row whose ID is
                    ' still returned replaces the fetched row. A row whose ID is gone is only
                    ' reported.
                    Dim gridRowID = dr.Field(Of Int32?)(Fields.Grid_Columns.ClientID.ColumnName)

                    If gridRowID.HasValue Then

                        ' The match on ClientID runs when Any and issueRow(0) are read; if several
                        ' rows matched, only the first would be replaced.
                        Dim issueRow = (From row As DataRow In .Rows Where row.Field(Of Int32?)(Fields.Grid_Columns.ClientID.ColumnName) = gridRowID).Select(Of DataRow)(Function(row As DataRow) row)

                        If Not issueRow.Any Then

                            Dim errorText = dr.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)

                            ' Keeps the error text from the first "*" onward, so for "Name *
                            ' required" the message shows "* required" under the ClientID line.
                            rowsNoLongerExistOnGrid.Add($"{Fields.Grid_Columns.ClientID.ColumnName}: {gridRowID}{vbNewLine}{errorText.Substring(errorText.IndexOf("*"))}" & vbNewLine)

                        Else

                            ' Overwriting the whole ItemArray puts the retained values and error
                            ' flags in place of the current database version of that row.
                            .Rows(.Rows.IndexOf(issueRow(0))).ItemArray = dr.ItemArray

                        End If

                    Else

                        Dim newRow As DataRow = .NewRow
                        newRow.ItemArray = dr.ItemArray
                        ' Each new row goes to index 0, so new rows end up in reverse order: A
                        ' then B in ErrorData display as B, A.
                        .Rows.InsertAt(newRow, 0)

                    End If

                Next

                ' All orphaned rows are reported together in a single message after the loop, not
                ' one box per row.
                If rowsNoLongerExistOnGrid.Count > 0 Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, rowsNoLongerExistOnGrid.ToArray)}", False)

                ' The error button is enabled when at least one error row landed on the grid: 3
                ' error rows with 1 orphaned gives 3 > 1, enabled; 2 rows both orphaned gives 2 >
                ' 2 false, disabled.
                If cfg.Grid.ErrorData.Rows.Count > rowsNoLongerExistOnGrid.Count Then

                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

                Else

                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled

                End If

                ' Set whenever ErrorData was present, even if every row in it was orphaned.
                cfg.Grid.IsDirty = True

            Else

                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                cfg.Grid.IsDirty = False

            End If

        End With

        ' Cleared so the next refresh does not merge the same rows again.
        cfg.Grid.ErrorData = Nothing

        cfg.Grid.RefreshGrid(baseTable, Nothing)

        ' Applied last so the Visible runtime permission set earlier takes effect on the refreshed
        ' grid.
        cfg.Grid.ControlPermissions.ApplyPermissionType()

    End Sub

    Public Sub RefreshMainFilters()

        Dim cfg = _cfg.Fields

        ' The suppress flag is raised around all control updates and lowered in Finally, so it is
        ' reset even when a data load throws.
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
        Try

        ' On first initialisation every filter is cleared before the combo boxes are loaded.
        If _cfg.IsInitialised = False Then

            cfg.DBSearchTextFilterTextBox.Value = Nothing
            cfg.ClientTypeIDFilterComboBox.SelectedValue = Nothing
            cfg.AccountManagerUIDFilterComboBox.SelectedValue = Nothing
            cfg.FilterDirectDebitScheduleTypeIDFilterComboBox.SelectedValue = Nothing
            cfg.IsWWAgencyFilterCheckBox.IsChecked = False
            cfg.IsNotWWAgencyFilterCheckBox.IsChecked = False
            cfg.IsWooCommerceFilterCheckBox.IsChecked = False
            cfg.IsNotWooCommerceFilterCheckBox.IsChecked = False
            cfg.IsActiveFilterCheckBox.IsChecked = False
            cfg.IsNotAnonymousFilter = False

        End If

        FILTER_PANEL_DATA.ClientTypeID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientType.Get(Nothing)
        If Not FILTER_PANEL_DATA.ClientTypeID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ClientTypeID_CACHEITEM, False, False)
        ' Each combo box is bound to its lookup table, using the ID field as value and the name
        ' field as display text.
        cfg.ClientTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientTypeID_CACHEITEM.Data, Common.DAL.Silos.ClientType.Fields.CLIENTTYPEID, Common.DAL.Silos.ClientType.Fields.CLIENTTYPENAME)

        FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.Get(True, False)
        If Not FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM, False, False)
        cfg.AccountManagerUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM.Data, Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

        FILTER_PANEL_DATA.FilterDirectDebitScheduleTypeID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DirectDebitScheduleType.Get(False, False)
        If Not FILTER_PANEL_DATA.FilterDirectDebitScheduleTypeID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.FilterDirectDebitScheduleTypeID_CACHEITEM, False, False)
        cfg.FilterDirectDebitScheduleTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterDirectDebitScheduleTypeID_CACHEITEM.Data, Common.DAL.Silos.DirectDebitScheduleType.Fields.DIRECTDEBITSCHEDULETYPEID, Common.DAL.Silos.DirectDebitScheduleType.Fields.DIRECTDEBITSCHEDULETYPENAME)

        ' These defaults apply only on first initialisation of a screen not spawned with a call
        ' value. The net default is Not WW Agency, Active and Not Anonymous set, with the others
        ' cleared. A spawned screen keeps the cleared values from above.
        If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue = False Then
            cfg.IsWWAgencyFilterCheckBox.IsChecked = False
        End If

        If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue = False Then
            cfg.IsNotWWAgencyFilterCheckBox.IsChecked = True
        End If

        If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue = False Then
            cfg.IsWooCommerceFilterCheckBox.IsChecked = False
        End If

        If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue = False Then
            cfg.IsNotWooCommerceFilterCheckBox.IsChecked = False
        End If

        If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue = False Then
            cfg.IsActiveFilterCheckBox.IsChecked = True
        End If

        If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue = False Then
            cfg.IsNotAnonymousFilter = True
        End If

        Finally
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
        End Try

        ' Checked after events are restored; this call also sets or clears the validation label as
        ' a side effect.
        If _cfg.DataBinder.Filters_IsValid Then
            cfg.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        Else
            cfg.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
        End If

    End Sub

    ''' <summary>
    ''' The result comes from Filters_IsSelected; the With block adds nothing else.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean

        With _cfg.Fields

            If Not Filters_IsSelected() Then Return False

        End With

        Return True

    End Function

#End Region


  ''' <summary>
  ''' True when at least one filter is set.
  ''' </summary>
  Public Function Filters_IsSelected() As Boolean
    Dim f As Fields = _cfg.Fields
    ' The label is cleared first, so it shows the message only when no filter is found.
    ' IsNotAnonymousFilter is not among the checks, so on its own it does not count as a
    ' selection.
    f.Filter_ValidationLabel.Caption = ""
    If f.DBSearchTextFilterTextBox.Value IsNot Nothing Then Return True
    If f.ClientTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
    If f.AccountManagerUIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
    If f.FilterDirectDebitScheduleTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
    If f.IsWWAgencyFilterCheckBox.IsChecked = True Then Return True
    If f.IsNotWWAgencyFilterCheckBox.IsChecked = True Then Return True
    If f.IsWooCommerceFilterCheckBox.IsChecked = True Then Return True
    If f.IsNotWooCommerceFilterCheckBox.IsChecked = True Then Return True
    If f.IsActiveFilterCheckBox.IsChecked = True Then Return True
    f.Filter_ValidationLabel.Caption = "Please select at least one filter"
    Return False
  End Function

End Class
End Namespace
