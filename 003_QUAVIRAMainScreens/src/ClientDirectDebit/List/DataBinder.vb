' Binds a client direct-debit list screen to its data. Refresh_Grid loads rows from the data layer
' using the current filter control values, adds bookkeeping columns, merges back any error rows
' held on the grid and redraws it. RefreshMainFilters resets the filters on first load and reloads
' the schedule-type choices. It then shows or hides the filter button based on Filters_IsValid,
' which in turn calls Filters_IsSelected. Every method reaches its controls and state through the
' Configuration given to the constructor.
Imports CloudStreet.WinForms.Settings

Namespace ClientDirectDebit.List
Partial Public Class DataBinder
#Region "Properties"

    ''' <summary>
    ''' All controls, the initialisation flag and the spawn parameters used here are read through
    ''' this configuration, which is fixed at construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

#End Region

#Region "Constructor"

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
    End Sub

#End Region

#Region "Public Methods"

    Public Sub Refresh_Grid()
        With _cfg.Fields
            ' Filter values are passed as they are, including Nothing for an unset combo or date;
            ' reading .Value on each checkbox's nullable IsChecked throws if that checkbox holds
            ' Nothing.
            Grid_DATA.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_DirectDebitList.Get(
                .DateFromFilterDatePicker.Value,
                .DateToFilterDatePicker.Value,
                .DirectDebitScheduleTypeIDFilterComboBox.SelectedValue,
                .IsNotCreditFilterCheckBox.IsChecked.Value,
                .IsNotZeroFilterCheckBox.IsChecked.Value,
                .IsNotWWAgencyFilterCheckBox.IsChecked.Value,
                .IsWWAgencyFilterCheckBox.IsChecked.Value
            )

            ' A failed fetch stops the refresh before the grid or its permissions are touched, so
            ' the previous grid contents stay on screen.
            If Not Grid_DATA.CacheItem.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(Grid_DATA.CacheItem)
            .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Editable

            Dim gridTable As DataTable = Grid_DATA.CacheItem.Data

            ' These columns are added before errors are merged because error rows carry the
            ' ERRORTEXT column and their ItemArray is copied position for position into this
            ' table; fetched rows take the defaults: valid, not deleted, unchanged, no error.
            gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            'If there are any errors they should be shown 
            If .Grid.ErrorData IsNot Nothing Then
                Dim mismatchedRowIDs As New List(Of String)
                For Each errorRow As DataRow In .Grid.ErrorData.Rows

                    ' Error rows are matched to fetched rows by ClientID; a row with a null
                    ' ClientID is not matched but inserted at the top of the grid.
                    Dim rowID = errorRow.Field(Of Integer?)(Fields.Grid_Columns.ClientID.ColumnName)

                    If rowID IsNot Nothing Then

                        ' Only the first match is used, and its whole ItemArray is replaced, so
                        ' that row shows the error row's values and error state instead of the
                        ' fetched ones.
                        Dim rows = gridTable.Rows _
                                        .Cast(Of Object)() _
                                        .Select(Function(row) DirectCast(row, DataRow)) _
                                        .Where(Function(row) row.Field(Of Integer?)(Fields.Grid_Columns.ClientID.ColumnName) = rowID) _
                                        .Select(Function(row) row)

                        If rows.Any() Then
                            gridTable.Rows(gridTable.Rows.IndexOf(rows(0))).ItemArray = errorRow.ItemArray
                        Else
                            ' Worked entry: ClientID 42 with error text "Save failed *Amount
                            ' required" becomes the ClientID column name, ": 42", a new line, then
                            ' "*Amount required" and another new line, since the text is cut to
                            ' start at the first asterisk.
                            Dim errorMessage = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            mismatchedRowIDs.Add(String.Format("{0}: {1}{2}{3}",
                                                                Fields.Grid_Columns.ClientID.ColumnName,
                                                                rowID,
                                                                System.Environment.NewLine,
                                                                errorMessage.Substring(errorMessage.IndexOf("*")) & System.Environment.NewLine))
                        End If

                    Else
                        Dim newRow As DataRow = gridTable.NewRow()
                        newRow.ItemArray = errorRow.ItemArray
                        gridTable.Rows.InsertAt(newRow, 0)
                    End If

                Next

                If mismatchedRowIDs.Count > 0 Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(
                        "Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." &
                        System.Environment.NewLine & System.Environment.NewLine &
                        "Rows affected:" & System.Environment.NewLine & System.Environment.NewLine &
                        String.Join(Environment.NewLine, mismatchedRowIDs.ToArray()))
                End If

                ' More error rows than mismatches means at least one error was placed on the grid,
                ' so the error button is shown; for example, 3 error rows with 3 mismatches leave
                ' it hidden.
                If .Grid.ErrorData.Rows.Count > mismatchedRowIDs.Count() Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Visible
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                End If

                ' The grid is marked dirty while restored error rows are shown, and clean after a
                ' plain reload.
                .Grid.IsDirty = True
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                .Grid.IsDirty = False
            End If

            ' Clearing ErrorData makes the merge happen once; a later refresh loads fresh data
            ' without re-applying these errors.
            .Grid.ErrorData = Nothing
            .Grid.RefreshGrid(gridTable)


            ' Applies the Editable runtime permission set above together with the error button
            ' visibility chosen during this refresh.
            .Grid.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Sub RefreshMainFilters()
        With _cfg.Fields

            ' Events are suppressed while filters are reset and the combo is reloaded, so these
            ' value changes do not fire handlers; Finally restores events even if the
            ' schedule-type fetch throws.
            WFSV.IsSuppressEvents = True
            Try

            ' Filters are cleared only on first load; later calls keep the user's current choices.
            If Not _cfg.IsInitialised Then

                .DirectDebitScheduleTypeIDFilterComboBox.SelectedValue = New Integer?
                .DateFromFilterDatePicker.Value = New Date?
                .DateToFilterDatePicker.Value = New Date?
                .IsWWAgencyFilterCheckBox.IsChecked = False
                .IsNotWWAgencyFilterCheckBox.IsChecked = False
                .IsNotCreditFilterCheckBox.IsChecked = False
                .IsNotZeroFilterCheckBox.IsChecked = False

            End If
            FILTER_PANEL_DATA.DirectDebitScheduleTypeID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.DirectDebitScheduleType.Get()
            If Not FILTER_PANEL_DATA.DirectDebitScheduleTypeID_CACHEITEM.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.DirectDebitScheduleTypeID_CACHEITEM)
            ' The combo is repopulated on every call, with schedule type IDs as values and names
            ' as display text.
            .DirectDebitScheduleTypeIDFilterComboBox.Initialize(Of Integer)(FILTER_PANEL_DATA.DirectDebitScheduleTypeID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.DirectDebitScheduleType.Fields.DIRECTDEBITSCHEDULETYPEID, QUAVIRA.Common.DAL.Silos.DirectDebitScheduleType.Fields.DIRECTDEBITSCHEDULETYPENAME)

            ' On first load without a spawn call value, only "not QUAVIRA agency" is checked. When
            ' a spawn call value is present, these checkboxes stay cleared from the reset above.
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsWWAgencyFilterCheckBox.IsChecked = False
                End If
            End If
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsNotWWAgencyFilterCheckBox.IsChecked = True
                End If
            End If
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsNotCreditFilterCheckBox.IsChecked = False
                End If
            End If
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsNotZeroFilterCheckBox.IsChecked = False
                End If
            End If

            Finally
                WFSV.IsSuppressEvents = False
            End Try

            ' Runs after events are re-enabled; the filter button is offered only when the filters
            ' pass validation.
            If _cfg.DataBinder.Filters_IsValid() Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.OpenForEdit
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            End If

        End With
    End Sub

    ''' <summary>
    ''' Valid means a schedule type is chosen and both dates are set and inside their pickers'
    ''' MinValue/MaxValue range; the two dates are not compared to each other, so From later than To
    ''' still passes.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean

        With _cfg.Fields
            If Not .DirectDebitScheduleTypeIDFilterComboBox.SelectedValue Is Nothing Then

            Else
                Return False
            End If
            If .DateFromFilterDatePicker.Value Is Nothing Then
                Return False
            End If
            If .DateToFilterDatePicker.Value Is Nothing Then
                Return False
            End If
            If .DateFromFilterDatePicker.Value.HasValue Then
                If .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then
                    Return False
                End If
            End If
            If .DateFromFilterDatePicker.Value.HasValue Then
                If .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then
                    Return False
                End If
            End If
            If .DateToFilterDatePicker.Value.HasValue Then
                If .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then
                    Return False
                End If
            End If
            If .DateToFilterDatePicker.Value.HasValue Then
                If .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then
                    Return False
                End If
            Else

            End If
            ' By this point the schedule type is set, so Filters_IsSelected returns True; calling
            ' it still clears the validation label.
            If Filters_IsSelected() = False Then
                Return False
            Else
                Return True
            End If
        End With

    End Function

#End Region


  ''' <summary>
  ''' True when at least one filter is set.
  ''' </summary>
  Public Function Filters_IsSelected() As Boolean
    ' The label is cleared first so an earlier message disappears once any filter is set; checks
    ' stop at the first set filter, and a checkbox whose IsChecked is Nothing counts as unset.
    Dim f As Fields = _cfg.Fields
    f.Filter_ValidationLabel.Caption = ""
    If f.DirectDebitScheduleTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
    If f.DateFromFilterDatePicker.Value IsNot Nothing Then Return True
    If f.DateToFilterDatePicker.Value IsNot Nothing Then Return True
    If f.IsWWAgencyFilterCheckBox.IsChecked = True Then Return True
    If f.IsNotWWAgencyFilterCheckBox.IsChecked = True Then Return True
    If f.IsNotCreditFilterCheckBox.IsChecked = True Then Return True
    If f.IsNotZeroFilterCheckBox.IsChecked = True Then Return True
    f.Filter_ValidationLabel.Caption = "Please select at least one filter"
    Return False
  End Function

End Class
End Namespace
