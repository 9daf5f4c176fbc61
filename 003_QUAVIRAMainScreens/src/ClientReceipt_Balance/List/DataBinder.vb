Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Grid
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Extensions
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Main.Screens.ClientReceipt_Balance.Details

Namespace ClientReceipt_Balance.List
Partial Public Class DataBinder

  Private ReadOnly _cfg As Configuration

  Public Property IsDirty As Boolean = False

  Public Sub New(ByVal configuration As Configuration)
    _cfg = configuration
  End Sub

#Region "Load Methods"

  ''' <summary>
  ''' Fetches rows for the current filters, merges any error rows from a save, then loads the grid
  ''' and applies permissions. Each call adds the five columns to the freshly fetched table.
  ''' </summary>
  Public Sub Refresh_Grid()


    '***--------------------------------------------------------------------------------------------***
    '*Capture control values into variables
    '***--------------------------------------------------------------------------------------------***
    With _cfg.Fields
      '*Get search values
      Dim searchText As String = .DBSearchTextFilterTextBox.Value
      '*Get current filter values
      Dim LastUnallocatedInvoiceDateFrom = .LastUnallocatedInvoiceDateFromFilterDatePicker.Value
      Dim LastUnallocatedInvoiceDateTo = .LastUnallocatedInvoiceDateToFilterDatePicker.Value
      Dim SelectedAccountManagerUIDID = .AccountManagerUIDFilterComboBox.SelectedValue
      Dim SelectedClientTypeID = .ClientTypeIDFilterComboBox.SelectedValue
      Dim SelectedDirectDebitScheduleTypeID = .FilterDirectDebitScheduleTypeIDFilterComboBox.SelectedValue
      ' .Value requires IsChecked to hold a value. The same holds for the two agency check boxes.
      Dim FilterIsActive As Boolean = .IsActiveFilterCheckBox.IsChecked.Value
      Dim FilterIsNotReconciled As Boolean = .IsNotReconciledFilter
      Dim FilterIsNotWWAgency As Boolean = .IsNotWWAgencyFilterCheckBox.IsChecked.Value
      Dim FilterIsWWAgency As Boolean = .IsWWAgencyFilterCheckBox.IsChecked.Value
      Dim SelectedLastSaleLocationID = .LastSaleLocationIDFilterComboBox.SelectedValue


      '***--------------------------------------------------------------------------------------------***
      '* Fetch latest DB data, check for success
      '***--------------------------------------------------------------------------------------------***
      Grid_DATA.CacheItem = RENNONOR.DataLayer.ClientReceipt_BalanceList.Get(searchText, LastUnallocatedInvoiceDateFrom, LastUnallocatedInvoiceDateTo, SelectedAccountManagerUIDID, SelectedClientTypeID, SelectedDirectDebitScheduleTypeID, FilterIsActive, FilterIsNotReconciled, FilterIsNotWWAgency, FilterIsWWAgency, SelectedLastSaleLocationID)


      ' A failed fetch throws before any column is added or the grid is touched, and ErrorData is
      ' not cleared, so the same error rows are merged on the next successful refresh.
      If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)


      '***--------------------------------------------------------------------------------------------***
      '* Set runtime permissions on necessary controls
      '***--------------------------------------------------------------------------------------------***
      '*The line below executes if a parent control disables the control but does not set the control permissions
      '* so that they reflect the control disabled state change and will run the permission events correctly
      .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Write2


      '***--------------------------------------------------------------------------------------------***
      '* Add new calculated columns to modify data
      '***--------------------------------------------------------------------------------------------***
      '*If you get a failure here then you've got two columns with the same name(s)
      '*Initialize the Update Flag Functionality - Grid specific functionality
      Dim gridData As DataTable = Grid_DATA.CacheItem.Data
      With gridData
        '***--------------------------------------------------------------------------------------------***
        '* Required IsValid, IsDeleted and HasChanged columns - Grid specific functionality
        '***--------------------------------------------------------------------------------------------***
        'Note that DefaultValue for these columns is very important.
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        ' Adding a column with a DefaultValue fills the existing fetched rows with it, so every
        ' row starts valid, not deleted, unchanged, unflagged and with empty error text.
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        '***--------------------------------------------------------------------------------------------***
        '* Add the error functionality in using the error data
        '***--------------------------------------------------------------------------------------------***
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
        '***--------------------------------------------------------------------------------------------***
        '* Capture passed in error data from modal form and move to grid
        '***--------------------------------------------------------------------------------------------***


        If Not _cfg.Fields.Grid.ErrorData Is Nothing Then

          Dim missingRowsList As New List(Of String)

          For Each row_error As DataRow In _cfg.Fields.Grid.ErrorData.Rows
            '***--------------------------------------------------------------------------------------------***
            '* For each row in Error Result set, add error message to appropriate row where ID is not already
            '* found on grid. IF id is found then reset all column vaules and place error message in the text column
            '* of the newly added row. Loop thourgh other rows on grid to find an identifier
            '***--------------------------------------------------------------------------------------------***
            Dim clientID = row_error.Field(Of Integer?)(Fields.Grid_Columns.ClientID.ColumnName)

            ' An error row without a ClientID has never been saved, so it is always inserted and
            ' can never count as missing.
            If clientID.HasValue Then

              ' A grid row whose ClientID is Nothing gives Nothing in the comparison and never
              ' matches. If several rows match, only the first is overwritten.
              Dim rows = From row As DataRow In .Rows
                         Where row.Field(Of Integer?)(Fields.Grid_Columns.ClientID.ColumnName) = clientID

              ' The error text cannot be shown on any row, so it is only collected for the message
              ' below.
              If Not rows.Any Then
                '***--------------------------------------------------------------------------------------------***
                '* Id for error result not found on grid as row does not exist in the grid. This could be because
                '* the grid was not refreshed or another user deleted the related grid row. If so, advise the user.
                '***--------------------------------------------------------------------------------------------***
                Dim errorText As String = row_error.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                missingRowsList.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.ClientID.ColumnName, clientID, vbCrLf, If(errorText.Substring(errorText.IndexOf("*")) & vbCrLf, "")))
              Else
                '***--------------------------------------------------------------------------------------------***
                '* Id for error result is already on the grid as row already exists on the grid. Copy the error
                '* values and values of the columns pulled in from the related db query result and override the
                '* existing values on the grid row with the error values.
                '***--------------------------------------------------------------------------------------------***
                .Rows(.Rows.IndexOf(rows(0))).ItemArray = row_error.ItemArray

              End If

            Else
              '***--------------------------------------------------------------------------------------------***
              '* Row is a new row. So simply add the row to the top of the grid row set.
              '***--------------------------------------------------------------------------------------------***
              Dim add_row As DataRow = .NewRow
              ' ItemArray is copied by position, so ErrorData must have the same column order as
              ' this table after the five columns above are added.
              add_row.ItemArray = row_error.ItemArray
              ' Index 0 puts unsaved error rows above all fetched rows.
              .Rows.InsertAt(add_row, 0)
            End If

          Next


          If missingRowsList.Count > 0 Then
            MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, missingRowsList.ToArray())), False)
          End If


          ' The count is higher only when at least one error row landed on the grid. For example,
          ' 3 error rows with 1 missing gives Write2, and 2 error rows with 2 missing gives
          ' Disabled.
          If _cfg.Fields.Grid.ErrorData.Rows.Count > missingRowsList.Count Then
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Write2
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
          End If
          ' The grid now holds error values that differ from the fresh fetch.
          _cfg.Fields.Grid.IsDirty = True
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
          ' With no error data the grid matches the fetch and starts clean.
          _cfg.Fields.Grid.IsDirty = False
        End If

        ' Cleared so the next refresh does not merge the same errors again.
        _cfg.Fields.Grid.ErrorData = Nothing


      End With


      '***--------------------------------------------------------------------------------------------***
      '* Load DB values into grid, handle pages and post grid load calculated column values
      '***--------------------------------------------------------------------------------------------***
      _cfg.Fields.Grid.RefreshGrid(gridData, Nothing)

      '***--------------------------------------------------------------------------------------------***
      '* Run permission code
      '***--------------------------------------------------------------------------------------------***
      .Grid.ControlPermissions.ApplyPermissionType()

    End With


  End Sub

  ''' <summary>
  ''' Loads the lookup lists for the filter combos and, on first load only, resets filters to their
  ''' defaults.
  ''' </summary>
  Public Sub RefreshMainFilters()

    With _cfg.Fields
      ' Stays True until the end of the method; the Finally resets it also when a failed lookup below throws.
      WFSV.IsSuppressEvents = True
      Try

      '*Set Intitialisation Values
      If Not _cfg.IsInitialised Then
        .IsNotReconciledFilter = False
        .DBSearchTextFilterTextBox.Value = Nothing
        .ClientTypeIDFilterComboBox.SelectedValue = Nothing
        .AccountManagerUIDFilterComboBox.SelectedValue = Nothing
        .FilterDirectDebitScheduleTypeIDFilterComboBox.SelectedValue = Nothing
        .LastUnallocatedInvoiceDateFromFilterDatePicker.Value = Nothing
        .LastUnallocatedInvoiceDateToFilterDatePicker.Value = Nothing
        .LastSaleLocationIDFilterComboBox.SelectedValue = Nothing

        .IsWWAgencyFilterCheckBox.IsChecked = False
        .IsNotWWAgencyFilterCheckBox.IsChecked = False
        .IsActiveFilterCheckBox.IsChecked = False
      End If

      '*Override Intitialisation Values
      If Not _cfg.IsInitialised Then If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsNotReconciledFilter = True

      'Fetch filter specific data
      FILTER_PANEL_DATA.ClientTypeID_CACHEITEM = RENNONOR.DataLayer.ClientType.Get(Nothing)
      If Not FILTER_PANEL_DATA.ClientTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientTypeID_CACHEITEM, False, False)
      .ClientTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientTypeID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ClientType.Fields.ClientTypeID, QUAVIRA.Common.DAL.Silos.ClientType.Fields.ClientTypeName)

      FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(True, False)
      If Not FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM, False, False)
      .AccountManagerUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AccountManagerUID_CACHEITEM.Data, DBUser_SimpleList.Fields.DBUserID, DBUser_SimpleList.Fields.DisplayName)

      FILTER_PANEL_DATA.FilterDirectDebitScheduleTypeID_CACHEITEM = RENNONOR.DataLayer.DirectDebitScheduleType.Get(False, False)
      If Not FILTER_PANEL_DATA.FilterDirectDebitScheduleTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterDirectDebitScheduleTypeID_CACHEITEM, False, False)
      .FilterDirectDebitScheduleTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterDirectDebitScheduleTypeID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.DirectDebitScheduleType.Fields.DirectDebitScheduleTypeID, QUAVIRA.Common.DAL.Silos.DirectDebitScheduleType.Fields.DirectDebitScheduleTypeName)

      FILTER_PANEL_DATA.LastSaleLocationID_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(False, False, True, False, False, False, True, False)
      If Not FILTER_PANEL_DATA.LastSaleLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LastSaleLocationID_CACHEITEM, False, False)
      .LastSaleLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LastSaleLocationID_CACHEITEM.Data, Location_SimpleList.Fields.LocationID, Location_SimpleList.Fields.LocationName)

      '*Override Intitialisation Values
      If Not _cfg.IsInitialised Then If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsWWAgencyFilterCheckBox.IsChecked = False
      ' On a first load with no spawn value, the net defaults are not reconciled, not agency and
      ' active set, and agency cleared. With a spawn value all of these stay False.
      If Not _cfg.IsInitialised Then If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsNotWWAgencyFilterCheckBox.IsChecked = True
      If Not _cfg.IsInitialised Then If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsActiveFilterCheckBox.IsChecked = True




      Finally
      WFSV.IsSuppressEvents = False
      End Try
      ' Checked after events are re-enabled, so the button state reflects the values set above.
      If _cfg.DataBinder.Filters_IsValid Then
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
      Else
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
      End If
    End With


  End Sub

#End Region

#Region "Filter IsValid Methods"

  ''' <summary>
  ''' True only when each date picker value lies within that picker's own Min and Max and
  ''' Filters_IsSelected passes. From and To are each checked only against their own limits.
  ''' </summary>
  Public Function Filters_IsValid() As Boolean


    With _cfg.Fields

      If .LastUnallocatedInvoiceDateFromFilterDatePicker.Value < .LastUnallocatedInvoiceDateFromFilterDatePicker.MinValue Then Return False
      If .LastUnallocatedInvoiceDateFromFilterDatePicker.Value > .LastUnallocatedInvoiceDateFromFilterDatePicker.MaxValue Then Return False
      If .LastUnallocatedInvoiceDateToFilterDatePicker.Value < .LastUnallocatedInvoiceDateToFilterDatePicker.MinValue Then Return False
      If .LastUnallocatedInvoiceDateToFilterDatePicker.Value > .LastUnallocatedInvoiceDateToFilterDatePicker.MaxValue Then Return False


      If Not Filters_IsSelected() Then Return False
    End With


    Return True
  End Function

  ''' <summary>
  ''' Whether any filter is set: the list shows only once one is.
  ''' </summary>
  Public Function Filters_IsSelected() As Boolean
    With _cfg.Fields
      If .DBSearchTextFilterTextBox.Value IsNot Nothing Then Return True
      If .ClientTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
      If .AccountManagerUIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
      If .FilterDirectDebitScheduleTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
      If .LastUnallocatedInvoiceDateFromFilterDatePicker.Value IsNot Nothing Then Return True
      If .LastUnallocatedInvoiceDateToFilterDatePicker.Value IsNot Nothing Then Return True
      If .LastSaleLocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
      If .IsWWAgencyFilterCheckBox.IsChecked OrElse .IsNotWWAgencyFilterCheckBox.IsChecked OrElse .IsActiveFilterCheckBox.IsChecked Then Return True
    End With
    Return False
  End Function

#End Region

End Class
End Namespace
