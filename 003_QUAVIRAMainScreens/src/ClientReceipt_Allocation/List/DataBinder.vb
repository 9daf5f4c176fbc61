' Loads and saves the client receipt allocation list screen. It fills the filter lists and
' first-load defaults, fetches receipts that match the filters into the grid, and deletes the grid
' rows flagged for deletion. RefreshMainFilters sets the filters with events suppressed and then
' enables the filter button only when Filters_IsValid passes. Grid_Save copies each failed
' deletion into the grid's ErrorData. The next Refresh_Grid lays those rows back over the freshly
' fetched rows and then clears ErrorData, so save and refresh share that state through the
' configuration's Fields.
Imports CloudStreet

Namespace ClientReceipt_Allocation.List
Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
    End Sub

#Region "Grid"
    Public Sub Refresh_Grid()
        With _cfg.Fields
            ' The query takes the current filter values. An empty date or combo selection is
            ' passed through as Nothing.
            GRID_DATA.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceiptReconciliation.Get(
                .DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value, _
                .ClientID, .LocationIDFilterComboBox.SelectedValue, .PaymentMethodIDFilterComboBox.SelectedValue, _
                Nothing, .IsNotWWAgencyFilterCheckBox.IsChecked, .IsWWAgencyFilterCheckBox.IsChecked)
            ' A failed fetch throws before the grid is touched, so the grid keeps its previous
            ' rows.
            If Not GRID_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(GRID_DATA.CacheItem, False, False)

            .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleAndEnabled
            Dim dataTable As DataTable = GRID_DATA.CacheItem.Data
            ' These status columns give the fetched table the same columns as ErrorData, which
            ' Grid_Save clones from the grid data. The ItemArray copies below depend on that
            ' match. Grid_Save reads the deleted flag and writes the error flag and text.
            dataTable.Columns.Add(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)).DefaultValue = True
            dataTable.Columns.Add(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)).DefaultValue = False
            dataTable.Columns.Add(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)).DefaultValue = False
            dataTable.Columns.Add(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)).DefaultValue = False
            dataTable.Columns.Add(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)).DefaultValue = ""

            ' ErrorData is set only when a save has recorded failed rows.
            If .Grid.ErrorData IsNot Nothing Then
                'Update the rows in the data grid with their corresponding error data
                Dim notExistRows As List(Of String) = New List(Of String)()
                For Each errorRow As DataRow In .Grid.ErrorData.Rows
                    ' An error row with no receipt ID cannot be matched to a fetched row, so it is
                    ' inserted at the top of the grid instead.
                    Dim accountID = errorRow.Field(Of Integer?)(Fields.Grid_Columns.ClientReceiptID.ColumnName)
                    If accountID IsNot Nothing Then
                        ' Finds fetched rows with the same receipt ID. Only the first match is
                        ' overwritten with the error row's values, including its flags and error
                        ' text.
                        Dim userRows = (From row In dataTable.Rows.Cast(Of Object)() Where CType(row, DataRow).Field(Of Integer?)(Fields.Grid_Columns.ClientReceiptID.ColumnName) = accountID Select CType(row, DataRow)).Select(Function(row) row)
                        If userRows.Any() Then
                            'update the existing grid row with the error data. The index of the error row is used to get the correct index when updating associated grid row
                            dataTable.Rows(dataTable.Rows.IndexOf(userRows(0))).ItemArray = errorRow.ItemArray
                        Else
                            'construct a message to be displayed to user, when some error rows can not be displayed on the grid.
                            '  e.g. rows deleted by other users
                            Dim fullErrorString = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            ' Keeps the error text from the first "*" onward. For example, "Row 5
                            ' * Already allocated" becomes "* Already allocated" followed by a
                            ' line break.
                            Dim sh = fullErrorString.Substring(fullErrorString.IndexOf("*")) + vbCrLf
                            Dim v = $"{Fields.Grid_Columns.ClientReceiptID.ColumnName}: {accountID}{vbCrLf}{If(sh, "")}"
                            notExistRows.Add(v)
                        End If
                    Else
                        'add the error data that couldnt be updated to the grid rows
                        Dim row As DataRow = dataTable.NewRow
                        row.ItemArray = errorRow.ItemArray
                        dataTable.Rows.InsertAt(row, 0)
                    End If
                Next
                If notExistRows.Count > 0 Then
                    ' All unmatched rows are reported together in one message after the loop.
                    Dim v = $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, notExistRows.ToArray())}"
                    WinForms.Helpers.MessageBoxHelper.ShowOK(v, False)
                End If
                ' Rows inserted without an ID count as displayed. For example, 3 error rows with 1
                ' unmatched gives 3 > 1, so the clear errors button is enabled. If all 3 are
                ' unmatched, it is disabled.
                If .Grid.ErrorData.Rows.Count > notExistRows.Count Then
                    'show the clear errors button, when there are some error rows that were displayed.
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.EnabledAndVisible
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleAndDisabled
                End If
                ' Restored rows keep their deleted flags, so the grid stays dirty and the next
                ' Grid_Save retries them.
                .Grid.IsDirty = True
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleAndDisabled
                .Grid.IsDirty = False
            End If
            ' Cleared so the errors are shown once. A later failed save builds a new ErrorData.
            .Grid.ErrorData = Nothing

            .Grid.RefreshGrid(dataTable, Nothing)
            ' Applies the runtime permission set above, together with the error button permission
            ' chosen in this method.
            .Grid.ControlPermissions.ApplyPermissionType()
        End With
    End Sub


#End Region


#Region "Filter Panel"
    Public Sub RefreshMainFilters()
        With _cfg.Fields
            ' Stops handlers from reacting while filter values are set in code. The Finally block
            ' turns events back on even if a lookup throws.
            WinForms.Settings.WFSV.IsSuppressEvents = True
            Try
            'Default filter values
            If Not _cfg.IsInitialised Then
                ' Clears every filter on the first load only. Later calls keep whatever the user
                ' has chosen.
                .ClientID = Nothing
                .PaymentMethodIDFilterComboBox.SelectedValue = Nothing
                .LocationIDFilterComboBox.SelectedValue = Nothing
                .DateFromFilterDatePicker.Value = Nothing
                .DateToFilterDatePicker.Value = Nothing
                .IsWWAgencyFilterCheckBox.IsChecked = False
                .IsNotWWAgencyFilterCheckBox.IsChecked = False
            End If
            'Populate filter lists
            PaymentMethodID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PaymentMethod.Get(False, False, False)
            ' A failed list lookup throws, and the Finally block still restores events.
            If Not PaymentMethodID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(PaymentMethodID_CACHEITEM, False, False)
            .PaymentMethodIDFilterComboBox.Initialize(PaymentMethodID_CACHEITEM.Data, Common.DAL.Silos.PaymentMethod.Fields.PAYMENTMETHODID, Common.DAL.Silos.PaymentMethod.Fields.PAYMENTMETHODNAME)
            LocationID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.Get(False, False, True, False, False, False, True, False)
            If Not LocationID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(LocationID_CACHEITEM, False, False)
            .LocationIDFilterComboBox.Initialize(LocationID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONID, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONNAME)
            'Load
            If Not _cfg.IsInitialised Then
                ' When the screen is opened with a spawn call value, these date and agency
                ' defaults are skipped. On a plain first load, the from-date becomes SysDate minus
                ' 7 days and the to-date stays empty. If SysDate is Nothing, the from-date stays
                ' Nothing.
                If _cfg.SpawnParameters.HasSpawnCallValue = False Then
                    .DateFromFilterDatePicker.Value = Common.Helpers.RENNONOR.SysDate?.AddDays(-7)
                End If
            End If
            If Not _cfg.IsInitialised Then
                If _cfg.SpawnParameters.HasSpawnCallValue = False Then
                    .IsWWAgencyFilterCheckBox.IsChecked = False
                End If
            End If
            If Not _cfg.IsInitialised Then
                If _cfg.SpawnParameters.HasSpawnCallValue = False Then
                    ' On a plain first load, only receipts from non-QUAVIRA agencies are shown by
                    ' default.
                    .IsNotWWAgencyFilterCheckBox.IsChecked = True
                End If
            End If

            'Initialise the filter selectors
            ClientIDFilterSelector_SetDisplayValue()

            Finally
            WinForms.Settings.WFSV.IsSuppressEvents = False
            End Try


            ' The filter button is gated after events are back on. Invalid dates leave it visible
            ' but disabled.
            If _cfg.DataBinder.Filters_IsValid Then
                'Enable Filter Button
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            Else
                'Disable Filter Button
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleAndDisabled
            End If

        End With
    End Sub
    Function Filters_IsValid() As Boolean
        With _cfg.Fields
            ' An empty date always passes. A set date fails only when it lies outside its own
            ' picker's MinValue or MaxValue.
            If (.DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue) Then Return False
            If (.DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue) Then Return False
            If (.DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue) Then Return False
            If (.DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue) Then Return False

            Return True
        End With
    End Function
    Sub ClientIDFilterSelector_SetDisplayValue()
        With _cfg.Fields
            'Client
            If .ClientID IsNot Nothing Then
                ' Looks the client up by ID only and shows the name from the first row returned.
                ' No rows, or no ClientID, leaves the selector empty.
                Dim searchResult = [Common].Helpers.RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, Nothing, False, False, False, False, Nothing)
                If Not searchResult.Success Then Throw New Common.Structures.ScreenDataException(searchResult)
                Dim clientData As DataTable = searchResult.Data
                If QUAVIRA.Common.Helpers.GeneralHelpers.IsNotEmpty(clientData) Then
                    .ClientIDFilterSelector.Value = clientData.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString
                Else
                    .ClientIDFilterSelector.Value = Nothing
                End If
            Else
                .ClientIDFilterSelector.Value = Nothing
            End If
        End With
    End Sub
#End Region

#Region "Grid - Save"
    ''' <summary>
    ''' Saving only processes deletions here. The result is the grid's IsSuccess after the counts
    ''' are updated.
    ''' </summary>
    Public Function Grid_Save() As Boolean
        Try
            With _cfg.Fields
                ' When the grid is not dirty, nothing is deleted and the counts are not reset.
                ' IsSuccess then reflects whatever state the grid already had.
                If .Grid.IsDirty Then
                    Dim result As QUAVIRA.Common.DAL.Framework.ProcResult
                    ' Counts start from zero so IsSuccess reflects only this save.
                    .Grid.ResetCounts()

                    'DELETION
                    If True Then
                        ' Rows whose deleted flag is DBNull read as Nothing and are skipped, as
                        ' are rows set to False.
                        For Each deletedRow As DataRow In .Grid.Data.AsEnumerable.Where(Function(r) r.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = True).Select(Function(r) r)
                            result = _cfg.CustomMethods.Grid_GridDelete(deletedRow)
                            If Not result.Success Then
                                ' Only non-validation failures are logged. Every failure,
                                ' validation included, still gets its message and flag on the row.
                                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                                deletedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                                deletedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                                ' ErrorData is created on the first failure as an empty clone of
                                ' the grid's columns, so ImportRow keeps every column.
                                ' Refresh_Grid reads it on the next load.
                                If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                                .Grid.ErrorData.ImportRow(deletedRow)
                                .Grid.ErrorCount += 1
                            Else
                                ' Successful deletions only add to the count here. The rows
                                ' disappear from view when the grid is next refreshed.
                                .Grid.SuccessCount += 1
                            End If
                        Next
                    End If
                End If
                Return .Grid.IsSuccess
            End With
        Finally

        End Try
    End Function

#End Region

End Class
End Namespace
