' Loads the client statement list grid and its filter panel from the data layer, working through
' the fields held by the shared configuration. RefreshMainFilters clears the filters on first
' load, fills each lookup combo box and applies the default check box states. It then shows the
' selected client's name and enables or hides the filter button according to Filters_IsValid.
' Refresh_Grid queries statements with the current filter values, adds bookkeeping columns and
' merges the grid's pending error rows into the fetched table before handing it to the grid. A
' failed data-layer result stops either method with a ScreenDataException.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.ClientStatement.List.Fields

Namespace ClientStatement.List
    Public Class DataBinder

        ''' <summary>
        ''' The shared configuration supplies the fields, the initialisation flag, the spawn
        ''' parameters and this screen's DataBinder, which RefreshMainFilters reaches back through.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False


        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub


        ''' <summary>
        ''' Rebuilds the grid from a fresh query and keeps any error rows from the previous grid
        ''' data, by ClientStatementID where they have one.
        ''' </summary>
        Public Sub Refresh_Grid()

            Dim fld = _cfg.Fields

            ' Filter values are passed by position, so their order must match the Get parameter
            ' list. Each check box is read through IsChecked.Value, so it must hold True or False
            ' at this point.
            Grid_DATA.CacheItem = RENNONOR.DataLayer.ClientStatement_List.Get(
                fld.DBSearchTextFilterTextBox.Value,
                fld.FromDateFilterDatePicker.Value,
                fld.ToDateFilterDatePicker.Value,
                fld.ClientID,
                fld.ClientTypeIDFilterComboBox.SelectedValue,
                fld.IsNotSentFilterCheckBox.IsChecked.Value,
                fld.FilterDirectDebitScheduleTypeIDFilterComboBox.SelectedValue,
                fld.IsNotWWAgencyFilterCheckBox.IsChecked.Value,
                fld.IsWWAgencyFilterCheckBox.IsChecked.Value,
                fld.AccountManagerUIDFilterComboBox.SelectedValue,
                fld.LastSaleLocationIDFilterComboBox.SelectedValue,
                fld.HasPositiveStatementBalanceFilterCheckBox.IsChecked.Value
            )

            ' Checked before the grid or its permissions change, so a failed fetch leaves the grid
            ' as it was.
            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

            fld.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

            Dim gridFeedDataTable = Grid_DATA.CacheItem.Data

            'add validation columns
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            ' These defaults make every fetched row start valid, not deleted, unchanged and
            ' unflagged, with empty error text. An error row merged below overwrites all of these
            ' with its own values.
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridFeedDataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' When the grid carries error rows, each is placed in the fresh table. A row with an
            ' ID replaces the fetched row with that ID, and a row without an ID is added at the
            ' top.
            If fld.Grid.ErrorData IsNot Nothing Then

                Dim RowsErroring As New List(Of String)

                For Each errorRow As DataRow In fld.Grid.ErrorData.Rows
                    Dim errorID = errorRow.Field(Of Integer?)(Fields.Grid_Columns.ClientStatementID.ColumnName)
                    If Not errorID Is Nothing Then
                        ' This is a linear scan of the fetched rows for each error row.
                        Dim dr = From row As DataRow In gridFeedDataTable.Rows
                                 Where row.Field(Of Integer?)(Fields.Grid_Columns.ClientStatementID.ColumnName) = errorID
                                 Select row
                        If Not dr.Any Then
                            'If the main grid doesn't have this record to display the error message against, then send it back to the user by an error message box
                            'Note: This will only happen if the record was deleted or updated to not match the grid filters
                            Dim message As String = errorRow.Field(Of String)(
                                Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            ' Only the text from the first "*" onward is kept. Each entry reads as
                            ' the column name and ID, then that text on the next line.
                            RowsErroring.Add($"{Fields.Grid_Columns.ClientStatementID.ColumnName}: {errorID}{vbCrLf}{message.Substring(message.IndexOf("*")) & vbCrLf & ""}")
                        Else
                            ' Only the first match is replaced, and the whole ItemArray is copied.
                            ' The error rows must therefore have the same column layout as the
                            ' fetched table after the five added columns.
                            gridFeedDataTable.Rows(gridFeedDataTable.Rows.IndexOf(dr(0))).ItemArray = errorRow.ItemArray
                        End If
                    Else
                        Dim dr = gridFeedDataTable.NewRow()
                        dr.ItemArray = errorRow.ItemArray
                        ' Rows without an ID are placed at position 0, so they appear above the
                        ' fetched rows.
                        gridFeedDataTable.Rows.InsertAt(dr, 0)
                    End If

                Next
                ' A single message box lists every error row that had no matching grid row, rather
                ' than one box per row.
                If RowsErroring.Count > 0 Then
                    MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on " &
                                            $"the grid as the related grid row no longer exists. The related grid " &
                                            $"row may have been updated or deleted by another user." &
                                            $"{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, RowsErroring.ToArray)}", False)

                End If
                ' The error button is shown when at least one error row was placed in the grid.
                ' For example, with 3 error rows and 2 unmatched, 3 > 2 and the button is visible.
                ' If all 3 are unmatched it is hidden. Rows without an ID always count as placed.
                If (fld.Grid.ErrorData.Rows.Count > RowsErroring.Count) Then
                    Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible
                Else
                    Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                End If

                ' The grid is marked dirty whenever error rows existed, even if none of them could
                ' be displayed.
                fld.Grid.IsDirty = True
            Else
                Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                fld.Grid.IsDirty = False
            End If

            ' Cleared here so that the next refresh starts from fetched data alone.
            fld.Grid.ErrorData = Nothing

            fld.Grid.RefreshGrid(gridFeedDataTable)
            ' Applied after RefreshGrid so that the Enabled setting made above and the error
            ' button visibility both take effect on the refreshed grid.
            fld.Grid.ControlPermissions.ApplyPermissionType()


        End Sub


        ''' <summary>
        ''' Fills the filter panel, then decides from Filters_IsValid whether the filter button is
        ''' usable.
        ''' </summary>
        Public Sub RefreshMainFilters()

            Dim fld = _cfg.Fields

            ' The Finally block turns suppression back off even when a lookup throws
            ' ScreenDataException.
            WFSV.IsSuppressEvents = True
            Try

            ' Runs only before the configuration is initialised, so later refreshes keep what the
            ' user chose.
            If Not _cfg.IsInitialised Then
                'These code lines are needed as this filter panel is also part of the Error spawn
                fld.DBSearchTextFilterTextBox.Value = Nothing
                fld.ClientTypeIDFilterComboBox.SelectedValue = Nothing
                fld.ClientID = Nothing
                fld.AccountManagerUIDFilterComboBox.SelectedValue = Nothing
                fld.LastSaleLocationIDFilterComboBox.SelectedValue = Nothing
                fld.FilterDirectDebitScheduleTypeIDFilterComboBox.SelectedValue = Nothing
                fld.FromDateFilterDatePicker.Value = Nothing
                fld.ToDateFilterDatePicker.Value = Nothing
                fld.HasPositiveStatementBalanceFilterCheckBox.IsChecked = False
                fld.IsWWAgencyFilterCheckBox.IsChecked = False
                fld.IsNotWWAgencyFilterCheckBox.IsChecked = False
                fld.IsNotSentFilterCheckBox.IsChecked = False
            End If

            ' Each lookup follows the same steps: fetch, stop on failure, then bind with its ID
            ' and display name columns.
            FILTER_PANEL_DATA.ClientTypeID_CACHEITEM = RENNONOR.DataLayer.ClientType.Get
            If Not FILTER_PANEL_DATA.ClientTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientTypeID_CACHEITEM)
            fld.ClientTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientTypeID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ClientType.Fields.CLIENTTYPEID, QUAVIRA.Common.DAL.Silos.ClientType.Fields.CLIENTTYPENAME)

            FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(True)
            If Not FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM)
            fld.AccountManagerUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, QUAVIRA.Common.DAL.Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

            FILTER_PANEL_DATA.LastSaleLocationID_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(False, False, True, False, False, False, True)
            If Not FILTER_PANEL_DATA.LastSaleLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LastSaleLocationID_CACHEITEM)
            fld.LastSaleLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LastSaleLocationID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONID, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONNAME)

            FILTER_PANEL_DATA.FilterDirectDebitScheduleTypeID_CACHEITEM = RENNONOR.DataLayer.DirectDebitScheduleType.Get
            If Not FILTER_PANEL_DATA.FilterDirectDebitScheduleTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterDirectDebitScheduleTypeID_CACHEITEM)
            fld.FilterDirectDebitScheduleTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterDirectDebitScheduleTypeID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.DirectDebitScheduleType.Fields.DIRECTDEBITSCHEDULETYPEID, QUAVIRA.Common.DAL.Silos.DirectDebitScheduleType.Fields.DIRECTDEBITSCHEDULETYPENAME)

            ' On a first load that has no spawn call value, the net defaults are not sent and not
            ' WW agency checked, with the other two unchecked. A spawned screen keeps the values
            ' cleared above.
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then fld.HasPositiveStatementBalanceFilterCheckBox.IsChecked = False
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then fld.IsWWAgencyFilterCheckBox.IsChecked = False
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then fld.IsNotWWAgencyFilterCheckBox.IsChecked = True
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then fld.IsNotSentFilterCheckBox.IsChecked = True

            ' Runs inside the suppressed block, so setting the selector's display value happens
            ' while WFSV.IsSuppressEvents is True.
            ClientIDFilterSelector_SetDisplayValue()

            Finally
                WFSV.IsSuppressEvents = False
            End Try

            ' Evaluated after suppression ends. When the dates are out of range, the button is
            ' hidden rather than disabled.
            If _cfg.DataBinder.Filters_IsValid Then
                fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

        End Sub

        ''' <summary>
        ''' Returns False when either date picker's value lies outside that picker's own MinValue to
        ''' MaxValue range. Both ends are inclusive.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            Dim fld = _cfg.Fields

            If fld.FromDateFilterDatePicker.Value < fld.FromDateFilterDatePicker.MinValue OrElse
            fld.FromDateFilterDatePicker.Value > fld.FromDateFilterDatePicker.MaxValue Then Return False

            If fld.ToDateFilterDatePicker.Value < fld.ToDateFilterDatePicker.MinValue OrElse
            fld.ToDateFilterDatePicker.Value > fld.ToDateFilterDatePicker.MaxValue Then Return False

            Return True
        End Function

        ''' <summary>
        ''' Shows the client name for the stored ClientID. When there is no ID, or the search
        ''' returns no rows, the selector is blanked.
        ''' </summary>
        Public Sub ClientIDFilterSelector_SetDisplayValue()
            Dim flds = _cfg.Fields
            If Not flds.ClientID Is Nothing Then
                Dim clientSearch = RENNONOR.DataLayer.Client_Search.Get(Nothing, flds.ClientID, Nothing, False, False, False, False, Nothing)
                If Not clientSearch.Success Then Throw New ScreenDataException(clientSearch)
                Dim dt = clientSearch.Data
                If GeneralHelpers.IsNotEmpty(dt) Then
                    ' Only the first row of the search result is used for the displayed name.
                    flds.ClientIDFilterSelector.Value = dt.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString
                Else
                    flds.ClientIDFilterSelector.Value = Nothing
                End If
            Else
                flds.ClientIDFilterSelector.Value = Nothing
            End If
        End Sub

    End Class
End Namespace
