' Loads and binds the data behind the client invoice summary screen. It fills the filter panel
' from spawn parameters or defaults, and checks the filters. It fetches the parent and child
' tables for the grid and builds the report for the report tab. Every method works through the
' Configuration held in _cfg, whose Fields expose the controls and filter values:
' RefreshMainFilters writes them and Refresh_Grid reads them, so the filters must be refreshed
' before the grid is loaded. Error rows left in Grid.ErrorData by an earlier save are merged into
' the freshly loaded data so the user can correct them.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Screens
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common
Imports QUAVIRA.Common.BusinessObjects
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Reports.Framework

Namespace ClientInvoiceSummary.Details
''' <summary>
''' Keeps no data of its own beyond the configuration. Results are written into Grid_DATA,
''' FILTER_PANEL_DATA and the controls on _cfg.Fields.
''' </summary>
Public Class DataBinder
    '
    ' Fields
    '
    Private ReadOnly _cfg As Configuration
    '
    ' Constructors
    '
    Public Sub New(ByVal configuration As Configuration)
        ' The configuration supplies the IsInitialised flags, the SpawnParameters and the Fields
        ' that every method below reads or writes.
        _cfg = configuration
    End Sub

    '
    ' Properties
    '
    Public Property IsDirty As Boolean = False

    '
    ' Methods
    '
    Public Sub Refresh_Grid()

        ' Loads the parent rows using the statement date range, the client and the three check box
        ' filters. Then loads the sales order child rows using the client, the invoice-summary
        ' flag, the seller and the sales order number. Adds bookkeeping columns, merges pending
        ' error rows and gives both tables to the grid.
        With _cfg.Fields

            '
            '
            'Populate the Grid
            '
            '
            'Get the grid data from the database
            Grid_DATA.CacheItem = RENNONOR.DataLayer.ClientInvoiceSummary.Get(.StatementDateFromFilterDatePicker.Value, .StatementDateToFilterDatePicker.Value, .ClientID, , .IsNotSentFilterCheckBox.IsChecked.Value, .IsNotWWAgencyFilterCheckBox.IsChecked.Value, .IsWWAgencyFilterCheckBox.IsChecked.Value)

            ' A failed fetch stops the refresh before the grid is changed, and the exception
            ' carries the failed cache item.
            If Not Grid_DATA.CacheItem.Success Then
                Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem)
            End If

            ' Full permission is set at runtime before the grid is repopulated.
            ' ApplyPermissionType at the end of the method makes the permission state take effect.
            .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.FullPermission

            Dim grid_PopulateData As DataTable = Grid_DATA.CacheItem.Data

            ' The empty second argument leaves that parameter at its default value.
            Grid_DATA.ChildCacheItem = RENNONOR.DataLayer.SalesOrder_ClientInvoiceSummaryList.Get(.ClientID, , .HasInvoiceSummaryFilter, .SaleByUIDFilterComboBox.SelectedValue, .SalesOrderNoFilterTextBox.Value)

            If Not Grid_DATA.ChildCacheItem.Success Then
                Throw New Common.Structures.ScreenDataException(Grid_DATA.ChildCacheItem)
            End If


            ' The child table is passed to the grid unchanged. Only the parent table receives the
            ' extra columns and error merging.
            Dim grid_PopulateChildData As DataTable = Grid_DATA.ChildCacheItem.Data


            '
            'Add the grid.DATA extra columns (user cannot change these or see them except by export to excel)
            '
            grid_PopulateData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            ' These columns must exist before error rows are copied in, because assigning
            ' ItemArray copies the error table's values by position. The defaults mark a freshly
            ' loaded row as valid, not deleted, unchanged and free of errors.
            grid_PopulateData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            grid_PopulateData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            grid_PopulateData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            grid_PopulateData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            '
            'Populate the report with any row errors (if any)
            '
            If Not .Grid.ErrorData Is Nothing Then

                ' Collects one description for each saved error row whose key no longer matches
                ' any loaded row.
                Dim rowsNotFound As New List(Of String)

                For Each dataRow As DataRow In .Grid.ErrorData.Rows
                    'For each row that has errors, find it in the grid rows (again)
                    Dim rowKeyID As Int32? = dataRow.Field(Of Int32?)(Fields.Grid_Columns.ClientInvoiceSummaryID.ColumnName)
                    ' A null ClientInvoiceSummaryID means the errored row was never saved. It has
                    ' nothing to match against, so it is inserted as a new row.
                    If rowKeyID IsNot Nothing Then
                        Dim errorDataRow As DataRow = Nothing
                        ' Linear search over the loaded rows, where the first row with an equal
                        ' key wins.
                        For Each searchDataRow As DataRow In grid_PopulateData.Rows
                            Dim rowKeyIDBeingChecked As Int32? = searchDataRow.Field(Of Int32?)(Fields.Grid_Columns.ClientInvoiceSummaryID.ColumnName)
                            ' Compares nullable integers. If the row being checked has a null key,
                            ' the comparison yields Nothing and counts as no match.
                            If rowKeyIDBeingChecked = rowKeyID Then
                                errorDataRow = searchDataRow
                                Exit For
                            End If
                        Next
                        ' The description is the key column name and value, then a line break,
                        ' then the error text from its first "*" onward. For example, key 42 gives
                        ' "ClientInvoiceSummaryID: 42" followed by that error text.
                        If errorDataRow Is Nothing Then
                            'The error row could not be matched with a current grid row (may have been updated or deleted by another user)
                            rowsNotFound.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.ClientInvoiceSummaryID.ColumnName, rowKeyID, vbCrLf, dataRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName).Substring(dataRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName).IndexOf("*")) & vbCrLf & ""))
                        Else
                            'Set the row errors.  Required to support the user-initiated save procedure error fixing, so only the error rows can be tweaked, and the remaining error rows will still be present upon manager refresh
                            grid_PopulateData.Rows(grid_PopulateData.Rows.IndexOf(errorDataRow)).ItemArray = dataRow.ItemArray
                        End If
                    Else
                        'Deal with new row errors
                        Dim newRow As DataRow = grid_PopulateData.NewRow
                        ' Copies the unsaved row's values, including its error flag and text, into
                        ' a row built from the table's own schema.
                        newRow.ItemArray = dataRow.ItemArray
                        ' Each new error row goes to the top of the table, so when there are
                        ' several, the last one processed ends up first.
                        grid_PopulateData.Rows.InsertAt(newRow, 0)
                    End If
                Next

                'If some previously erred rows could not be displayed, warn the user
                If rowsNotFound.Count > 0 Then
                    ' Lists every unmatched row in one message, separated by line breaks, after a
                    ' blank line following the heading text.
                    MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, rowsNotFound.ToArray())), False)
                End If

                ' The error button column is shown read-only when at least one error row reached
                ' the grid. With 3 error rows and 1 unmatched, 3 > 1 and the button shows. With
                ' all 3 unmatched, 3 > 3 is false and the button is hidden.
                If .Grid.ErrorData.Rows.Count > rowsNotFound.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnlyPermission
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.HiddenPermission
                End If


                ' Marks the grid dirty so the restored error rows count as pending changes.
                .Grid.IsDirty = True


            Else

                ' With no saved errors, the error button is hidden and the grid starts clean.
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.HiddenPermission
                .Grid.IsDirty = False

            End If

            ' ErrorData is cleared before rebinding so the same errors are not merged again on the
            ' next refresh.
            .Grid.ErrorData = Nothing
            .Grid.RefreshGrid(grid_PopulateData, grid_PopulateChildData)

            'Set access
            .Grid.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

    ''' <summary>
    ''' On first load, clears every filter and then applies spawn parameter values or defaults. On
    ''' later calls it only reloads the seller lookup and refreshes the client name display, so the
    ''' user's choices are kept.
    ''' </summary>
    Public Sub RefreshMainFilters()
        With _cfg.Fields

            ' Events are suppressed while filters are set in code so the changes do not fire
            ' handlers. The Finally turns events back on even if a lookup throws.
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
            Try

            'Clear all inputs (but not SpawnParameters or globals)
            If Not _cfg.IsInitialised Then
                .ClientID = Nothing
                .SaleByUIDFilterComboBox.SelectedValue = Nothing
                .SalesOrderNoFilterTextBox.Value = Nothing
                .StatementDateFromFilterDatePicker.Value = Nothing
                .StatementDateToFilterDatePicker.Value = Nothing
                .IsWWAgencyFilterCheckBox.IsChecked = False
                .IsNotWWAgencyFilterCheckBox.IsChecked = False
                .IsNotSentFilterCheckBox.IsChecked = False
                .HasInvoiceSummaryFilter = False
            End If

            'Set Client filter from SpawnParam (if a ClientID was set)
            If Not _cfg.IsInitialised Then
                ' A spawn call supplies all filter values together, so each filter below also
                ' checks HasSpawnCallValue before taking its spawn value.
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    .ClientID = _cfg.SpawnParameters.ClientID
                End If
            End If

            'Refresh the filtering's Lookups and restore previously selected values
            FILTER_PANEL_DATA.SaleByUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get()
            If Not FILTER_PANEL_DATA.SaleByUID_CACHEITEM.Success Then
                Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.SaleByUID_CACHEITEM)
            End If
            ' The combo is reinitialised with DBUSERID as the value and DISPLAYNAME as the text.
            ' The spawn SaleByUID is assigned only after this list is loaded.
            .SaleByUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SaleByUID_CACHEITEM.Data, DBUser_SimpleList.Fields.DBUSERID, DBUser_SimpleList.Fields.DISPLAYNAME)

            'Set other filters from SpawnParam values (if any were used)
            If Not _cfg.IsInitialised Then
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    .SaleByUIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.SaleByUID
                End If
            End If
            If Not _cfg.IsInitialised Then
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    .SalesOrderNoFilterTextBox.Value = _cfg.SpawnParameters.SalesOrderNo
                End If
            End If
            If Not _cfg.IsInitialised Then
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    .StatementDateFromFilterDatePicker.Value = _cfg.SpawnParameters.StatementDateFrom
                End If
            End If
            If Not _cfg.IsInitialised Then
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    .StatementDateToFilterDatePicker.Value = _cfg.SpawnParameters.StatementDateTo
                End If
            End If
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' Without spawn values the defaults are: QUAVIRA agency unchecked, not-QUAVIRA
                    ' agency checked, not-sent checked and has-invoice-summary on.
                    .IsWWAgencyFilterCheckBox.IsChecked = False
                Else
                    .IsWWAgencyFilterCheckBox.IsChecked = _cfg.SpawnParameters.IsWWAgency
                End If
            End If
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsNotWWAgencyFilterCheckBox.IsChecked = True
                Else
                    .IsNotWWAgencyFilterCheckBox.IsChecked = _cfg.SpawnParameters.IsNotWWAgency
                End If
            End If
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsNotSentFilterCheckBox.IsChecked = True
                Else
                    .IsNotSentFilterCheckBox.IsChecked = _cfg.SpawnParameters.IsNotSent
                End If
            End If
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .HasInvoiceSummaryFilter = True
                Else
                    .HasInvoiceSummaryFilter = _cfg.SpawnParameters.HasInvoiceSummary.Value
                End If
            End If

            'Client Filters display value
            ClientIDFilterSelector_SetDisplayValue()

            Finally
            ' Restored before the filter button is updated, so that permission change is not made
            ' under suppressed events.
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
            End Try

            'Set the access state for the grid's Filter button based on the state of its filters/values
            If _cfg.DataBinder.Filters_IsValid Then
                ' Filters_IsValid can also set or clear the validation label, so this call
                ' refreshes the on-screen hint as well.
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.HiddenPermission
            End If


        End With
    End Sub

    ''' <summary>
    ''' Copies a spawn-supplied summary ID into the report tab filter, but only before the tab is
    ''' initialised. Any exception marks the screen to abort and close.
    ''' </summary>
    Public Sub RefreshTabFilters_ClientInvoiceSummaryReportTab()
        Try

            With _cfg.Fields

                'Set ClientInvoiceSummaryReport_ClientInvoiceSummaryID filter to SpawnParam value (setting to the same value should not trigger events so a tab report will not be rebuilt)
                If _cfg.SpawnParameters.ClientInvoiceSummaryReport_ClientInvoiceSummaryID IsNot Nothing AndAlso Not _cfg.ClientInvoiceSummaryReportTab_IsInitialised Then
                    ' Assigning the same value again is expected not to raise events, so the tab
                    ' report is not rebuilt.
                    .ClientInvoiceSummaryReport_ClientInvoiceSummaryIDFilter = _cfg.SpawnParameters.ClientInvoiceSummaryReport_ClientInvoiceSummaryID
                End If

            End With

        Catch ex As Structures.ScreenDataException

            ' A data failure keeps its cache item details, while any other exception is recorded
            ' as a general exception.
            _cfg.SetAbortAndClose(ex)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ErrorTypes.Exception, , ex)

        Finally
            ' Runs in Finally, so the critical error path follows either catch. It also reacts to
            ' an abort flag that was set before this method ran.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub


    ''' <summary> Returns whether the filter values are within their allowed ranges and the required filters are selected</summary>
    Public Function Filters_IsValid() As Boolean
        With _cfg.Fields

            ' Each value filter is checked against its bounds only when it has a value, so empty
            ' filters pass here. For example, a sales order number below MinValue returns False.
            ' The rule that at least one filter is set is checked last, by Filters_IsSelected.
            If .SalesOrderNoFilterTextBox.Value IsNot Nothing AndAlso .SalesOrderNoFilterTextBox.Value < .SalesOrderNoFilterTextBox.MinValue Then
                Return False
            ElseIf .SalesOrderNoFilterTextBox.Value IsNot Nothing AndAlso .SalesOrderNoFilterTextBox.Value > .SalesOrderNoFilterTextBox.MaxValue Then
                Return False
            ElseIf .StatementDateFromFilterDatePicker.Value IsNot Nothing AndAlso .StatementDateFromFilterDatePicker.Value < .StatementDateFromFilterDatePicker.MinValue Then
                Return False
            ElseIf .StatementDateFromFilterDatePicker.Value IsNot Nothing AndAlso .StatementDateFromFilterDatePicker.Value > .StatementDateFromFilterDatePicker.MaxValue Then
                Return False
            ElseIf .StatementDateToFilterDatePicker.Value IsNot Nothing AndAlso .StatementDateToFilterDatePicker.Value < .StatementDateToFilterDatePicker.MinValue Then
                Return False
            ElseIf .StatementDateToFilterDatePicker.Value IsNot Nothing AndAlso .StatementDateToFilterDatePicker.Value > .StatementDateToFilterDatePicker.MaxValue Then
                Return False
            ElseIf Not Filters_IsSelected() Then
                Return False
            Else
                Return True
            End If

        End With
    End Function

    ''' <summary> Returns whether the report tab's filter values are valid</summary>
    Public Function ClientInvoiceSummaryReportTabFilters_IsValid() As Boolean
        With _cfg.Fields

            ' No rule is checked for the report tab filters, so every value passes.
            Return True
        End With
    End Function

    ''' <summary> Sets the display value for the ClientID filter selector based on its filter value or clears it if no value exists</summary>
    Public Sub ClientIDFilterSelector_SetDisplayValue()
        With _cfg.Fields

            ' Without a ClientID, or when the search finds no client, the display is cleared.
            ' Otherwise it shows CLIENTNAME from the first row returned.
            If .ClientID IsNot Nothing Then

                Dim searchResult = RENNONOR.DataLayer.Client_Search.Get(ClientID:=.ClientID)
                ' A failed search raises ScreenDataException to the caller, which during
                ' RefreshMainFilters still passes through that method's Finally.
                If Not searchResult.Success Then Throw New Common.Structures.ScreenDataException(searchResult)
                Dim dt As DataTable = searchResult.Data

                If GeneralHelpers.IsNotEmpty(dt) Then
                    .ClientIDFilterSelector.Value = dt.Rows(0).Field(Of String)(Client_Search.Fields.CLIENTNAME).ToString
                Else
                    .ClientIDFilterSelector.Value = Nothing
                End If
            Else
                .ClientIDFilterSelector.Value = Nothing
            End If
        End With
    End Sub

    Public Sub ClientInvoiceSummaryReportTab_BindReport()
        With _cfg.Fields

            'Try to assign a value to the report's input parameter
            Try
                ' Building the report may raise CacheItemException. In that case the tab report is
                ' cleared and the user sees the message instead of the screen failing.
                .ClientInvoiceSummaryReport_TabReport = New Common.Reports.ClientInvoiceSummary.Custom.Report(.ClientInvoiceSummaryReport_ClientInvoiceSummaryIDFilter.Value)

            Catch ex As Common.Structures.CacheItemException

                .ClientInvoiceSummaryReport_TabReport = Nothing

                MessageBoxHelper.ShowOK(ex.UserErrorMessage)

            End Try
        End With
    End Sub


  ''' <summary>
  ''' True when at least one filter is set.
  ''' </summary>
  Public Function Filters_IsSelected() As Boolean
    ' Clears the validation caption first so an old message disappears once any filter is set.
    ' Returns at the first filter that has a value. HasInvoiceSummaryFilter is not checked here,
    ' so it never counts as a selected filter.
    Dim f As Fields = _cfg.Fields
    f.Filter_ValidationLabel.Caption = ""
    If f.ClientID IsNot Nothing Then Return True
    If f.SaleByUIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
    If f.SalesOrderNoFilterTextBox.Value IsNot Nothing Then Return True
    If f.StatementDateFromFilterDatePicker.Value IsNot Nothing Then Return True
    If f.StatementDateToFilterDatePicker.Value IsNot Nothing Then Return True
    ' The check boxes hold nullable Booleans. Comparing with True means an unset (Nothing) state
    ' counts as not selected.
    If f.IsWWAgencyFilterCheckBox.IsChecked = True Then Return True
    If f.IsNotWWAgencyFilterCheckBox.IsChecked = True Then Return True
    If f.IsNotSentFilterCheckBox.IsChecked = True Then Return True
    ' Reached only when every checked filter is empty or unticked. The caption is left set for the
    ' user to see.
    f.Filter_ValidationLabel.Caption = "Please select at least one filter"
    Return False
  End Function

End Class
End Namespace
