' Loads the action list grid and its filter panel from data-layer calls, reading and writing every
' control through the Fields object of the shared Configuration. RefreshMainFilters clears the
' filters on first load and fills the three filter combo boxes. It then sets the client and
' supplier display text, and finally shows or hides the filter button according to
' Filters_IsValid. Refresh_Grid uses the current filter values to fetch records and appends five
' status columns. It then overlays any rows held in Grid.ErrorData before rebinding the grid.
' Fetched results are kept in the Grid_DATA and FILTER_PANEL_DATA cache items.
Imports QUAVIRA.Common.DAL.Silos

Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Descriptors
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace Action.List

    ''' <summary>
    ''' Holds no data of its own apart from the configuration reference and the IsDirty flag; all
    ''' screen state lives in the controls reached through _cfg.Fields.
    ''' </summary>
    Public Class DataBinder

#Region "Fields"

        ''' <summary>
        ''' Set once in the constructor; supplies Fields, IsInitialised, SpawnParameters and the
        ''' DataBinder used by RefreshMainFilters.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets or sets a value indicating whether this screen is dirty and requires a data save.
        ''' </summary>
        ''' <value>
        '''     <c>true</c> if this instance is dirty; otherwise, <c>false</c>.
        ''' </value>
        Public Property IsDirty As Boolean = False

#End Region

#Region "Constructors"

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

#End Region

#Region "Core Functions - Public"

        ''' <summary>
        ''' Rebuilds the grid from the database and re-applies rows left in Grid.ErrorData, which
        ''' keeps the user's unsaved edits visible.
        ''' </summary>
        Public Sub Refresh_Grid()
            Dim fields = _cfg.Fields
            Dim searchText = CStr(fields.DBSearchTextFilterTextBox.Value)

            Dim contactLogRecords = RENNONOR.DataLayer.ContactLog_ActionList.Get(searchText,
                                             fields.AccountManagerUIDFilterComboBox.SelectedValue,
                                             fields.ActionByUIDFilterComboBox.SelectedValue,
                                             fields.ActionFilterIDFilterComboBox.SelectedValue, fields.ClientID, fields.SupplierID)

            ' The result is cached before its success check so that the thrown ScreenDataException
            ' receives the same cache item.
            Grid_DATA.CacheItem = contactLogRecords
            '-------------------------------------------------------------------------------------
            If (Not Grid_DATA.CacheItem.Success) Then Throw New ScreenDataException(Grid_DATA.CacheItem)
            ' Only sets the permission type here; it takes effect when ApplyPermissionType runs
            ' after the grid is refreshed.
            fields.Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite

            Dim gridDataTable = Grid_DATA.CacheItem.Data
            ' The five status columns are appended after the query columns with defaults, so every
            ' loaded row starts valid, not deleted, unchanged and without error text. Error rows
            ' are copied by ItemArray position, so their column order must match this layout.
            gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' A non-null ErrorData holds rows to be shown again on top of the fresh data.
            If (fields.Grid.ErrorData IsNot Nothing) Then
                Dim invalidContactLogIDList As New List(Of String)

                For Each row As DataRow In fields.Grid.ErrorData.Rows
                    Dim gridRowID = row.Field(Of Integer?)(Fields.Grid_Columns.ContactLogID.ColumnName)

                    ' A null ContactLogID marks a row that has never been saved, so there is no
                    ' database row to match.
                    If (gridRowID Is Nothing) Then
                        'It's a new record
                        Dim newRow = gridDataTable.NewRow
                        newRow.ItemArray = row.ItemArray
                        ' Inserting at index 0 places unsaved rows above all loaded rows.
                        gridDataTable.Rows.InsertAt(newRow, 0)
                    Else
                        ' Finds the freshly loaded row with the same ContactLogID as the error
                        ' row.
                        Dim dbRows = From gridRow As DataRow In gridDataTable.Rows Where gridRow.Field(Of Integer?)(Fields.Grid_Columns.ContactLogID.ColumnName) = gridRowID Select gridRow
                        If (Not dbRows.Any) Then
                            Dim errorText = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            ' Records the ID together with the error text taken from its first "*"
                            ' onward. For ID 42 the entry is the ID column name, ": 42", a line
                            ' break, then that error text.
                            invalidContactLogIDList.Add($"{Fields.Grid_Columns.ContactLogID.ColumnName}: {gridRowID}{vbNewLine}{errorText.Substring(errorText.IndexOf("*")) & vbNewLine}")
                        Else
                            ' Overwrites the matching loaded row in place, so it keeps its
                            ' position in the grid; only the first match is used.
                            gridDataTable.Rows(gridDataTable.Rows.IndexOf(dbRows.ElementAt(0))).ItemArray = row.ItemArray
                        End If
                    End If
                Next

                ' Tells the user which error rows had no matching row in the fresh data and were
                ' therefore dropped.
                If invalidContactLogIDList.Count > 0 Then
                    Dim errorMessage As String = "Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbNewLine & vbNewLine & "Rows affected:" & vbNewLine & vbNewLine & String.Join(vbNewLine, invalidContactLogIDList.ToArray)
                    MessageBoxHelper.ShowOK(errorMessage)
                End If
                ' The error button is shown as ReadOnly only if at least one error row was placed
                ' on the grid, counting new rows. For example, 3 error rows with 1 missing gives
                ' ReadOnly, while 3 error rows with 3 missing gives Hidden.
                If fields.Grid.ErrorData.Rows.Count > invalidContactLogIDList.Count Then Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly Else Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                ' Restored rows still carry unsaved changes, so the grid stays dirty.
                fields.Grid.IsDirty = True
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                fields.Grid.IsDirty = False
            End If
            ' Clearing ErrorData stops the same rows being re-applied on the next refresh.
            fields.Grid.ErrorData = Nothing
            fields.Grid.RefreshGrid(gridDataTable)
            ' Runs after RefreshGrid so the ReadWrite grid type and the error button type apply to
            ' the new rows.
            fields.Grid.ControlPermissions.ApplyPermissionType()
        End Sub

        ''' <summary>
        ''' Reloads the filter panel lists, resetting the selections only when the screen is not yet
        ''' initialised.
        ''' </summary>
        Public Sub RefreshMainFilters()
            Dim fields As Fields = _cfg.Fields
            ' Suppresses events so that setting values programmatically does not fire change
            ' handlers; the Finally block turns events back on even when a data call throws.
            IsSuppressEvents = True
            Try
            If Not _cfg.IsInitialised Then
                fields.ActionFilterIDFilterComboBox.SelectedValue = Nothing
                fields.DBSearchTextFilterTextBox.Value = Nothing
                fields.ActionByUIDFilterComboBox.SelectedValue = Nothing
                fields.AccountManagerUIDFilterComboBox.SelectedValue = Nothing
                fields.ClientID = Nothing
                fields.SupplierID = Nothing
            End If

            'ActionFilter
            FILTER_PANEL_DATA.ActionFilterID_CACHEITEM = RENNONOR.DataLayer.ActionFilter.Get
            If Not FILTER_PANEL_DATA.ActionFilterID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ActionFilterID_CACHEITEM)
            fields.ActionFilterIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ActionFilterID_CACHEITEM.Data, ActionFilter.Fields.ACTIONFILTERID, ActionFilter.Fields.ACTIONFILTERNAME)
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' On first load without a spawn call value, the action filter defaults to 2;
                    ' otherwise it is left as it was.
                    fields.ActionFilterIDFilterComboBox.SelectedValue = 2
                End If
            End If

            'ActionByUID
            FILTER_PANEL_DATA.ActionByUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(False, True)
            If Not FILTER_PANEL_DATA.ActionByUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ActionByUID_CACHEITEM)
            fields.ActionByUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ActionByUID_CACHEITEM.Data, DBUser_SimpleList.Fields.DBUSERID, DBUser_SimpleList.Fields.DISPLAYNAME)

            'AccountManagerUID
            FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(True, False)
            If Not FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM)
            fields.AccountManagerUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM.Data, DBUser_SimpleList.Fields.DBUSERID, DBUser_SimpleList.Fields.DISPLAYNAME)

            ' Resolves the display names only after the combo boxes are filled, while events are
            ' still suppressed.
            ClientIDFilterSelector_SetDisplayValue()
            SupplierIDFilterSelector_SetDisplayValue()

            Finally
            IsSuppressEvents = False
            End Try

            ' Runs after events are restored and shows the filter button only when Filters_IsValid
            ' passes.
            If _cfg.DataBinder.Filters_IsValid Then
                fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            Else
                fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            End If

        End Sub

        ''' <summary>
        ''' The only required filter is the action filter; the search text, users, client and
        ''' supplier may all be empty.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            Dim fields = _cfg.Fields
            If fields.ActionFilterIDFilterComboBox.SelectedValue Is Nothing Then Return False
            '---------------------------------------------------------------------------------
            Return True
        End Function

#End Region

#Region "Core Functions - Private"

        ''' <summary>
        ''' Shows the client name for the stored ClientID; a null ID or a search that returns no
        ''' rows clears the displayed value.
        ''' </summary>
        Public Sub ClientIDFilterSelector_SetDisplayValue()
            Dim fields As Fields = _cfg.Fields
            If fields.ClientID IsNot Nothing Then
                ' Searches by client ID only, and only the first returned row is used for the
                ' name.
                Dim searchResult = RENNONOR.DataLayer.Client_Search.Get(Nothing, fields.ClientID, Nothing, False, False, False, False, Nothing)
                If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
                Dim clientData As DataTable = searchResult.Data
                If GeneralHelpers.IsNotEmpty(clientData) Then
                    fields.ClientIDFilterSelector.Value = clientData.Rows(0).Field(Of String)(Client_Search.Fields.CLIENTNAME).ToString
                Else
                    fields.ClientIDFilterSelector.Value = Nothing
                End If
            Else
                fields.ClientIDFilterSelector.Value = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Mirrors the client lookup for SupplierID; a null ID or an empty result clears the
        ''' display, and a failed search throws ScreenDataException.
        ''' </summary>
        Public Sub SupplierIDFilterSelector_SetDisplayValue()
            Dim fields As Fields = _cfg.Fields
            If fields.SupplierID IsNot Nothing Then
                Dim searchResult = RENNONOR.DataLayer.Supplier_Search.Get(Nothing, False, fields.SupplierID)
                If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
                Dim supplierData As DataTable = searchResult.Data
                If GeneralHelpers.IsNotEmpty(supplierData) Then
                    fields.SupplierIDFilterSelector.Value = supplierData.Rows(0).Field(Of String)(Supplier_Search.Fields.SUPPLIERNAME).ToString
                Else
                    fields.SupplierIDFilterSelector.Value = Nothing
                End If
            Else
                fields.SupplierIDFilterSelector.Value = Nothing
            End If
        End Sub

#End Region


    End Class

End Namespace
