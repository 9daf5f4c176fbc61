' Loads the bonded pick list grid and its filter panel through data-layer calls, working on the
' controls in the configuration's Fields. Refresh_Grid reads the current filter values, fetches
' rows, adds bookkeeping columns, merges any error rows held on the grid back into the fresh data,
' then binds. RefreshMainFilters resets the filters on first use and reloads the combo box sources
' with events suppressed. It then shows the filter button only when Filters_IsValid passes. A
' failed data-layer result is thrown as a ScreenDataException before it is bound to any control.
Imports CloudStreet
Imports QUAVIRA.Common.Helpers

Namespace BondedPickList.List
Public Class DataBinder

#Region " Construction "

  ''' <summary>
  ''' Shared screen configuration that supplies Fields, IsInitialised, SpawnParameters and
  ''' DataBinder to every method here.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Property IsDirty As Boolean

  ''' <summary>
  ''' Only stores the configuration and clears IsDirty; no data is loaded until Refresh_Grid or
  ''' RefreshMainFilters is called.
  ''' </summary>
  Public Sub New(configuration As Configuration)
    IsDirty = False
    _cfg = configuration
  End Sub

#End Region

#Region " Binding "

  ''' <summary>
  ''' Rebuilds the grid from the current filter values, carrying over any rows in Grid.ErrorData so
  ''' their error text shows against the fresh data.
  ''' </summary>
  Public Sub Refresh_Grid()

    With _cfg.Fields

      ' Pull latest data
      Grid_DATA.CacheItem = RENNONOR.DataLayer.BondedPickList_List.Get _
                                                                  (.DateFromFilterDatePicker.Value, _
                                                                   .DateToFilterDatePicker.Value, _
                                                                   .BondedPickListTypeIDFilterComboBox.SelectedValue, _
                                                                   .ClientID, _
                                                                   .FromLocationIDFilterComboBox.SelectedValue, _
                                                                   .IsUnconfirmedFilterCheckBox.IsChecked.Value, _
                                                                   .ToLocationIDFilterComboBox.SelectedValue, _
                                                                   CStr(.BondedPickListRefFilterTextBox.Value))

      ' Throwing here comes before any change to the grid or its permissions, so the grid still
      ' shows its previous data.
      If Not Grid_DATA.CacheItem.Success Then
        Throw New QUAVIRA.Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)
      End If

      'by default control is now not saveable
      .Grid.ControlPermissions.RuntimePermissionType = WinForms.Security.PermissionType.Allow

      ' Setup data format
      Dim data = Grid_DATA.CacheItem.Data
      ' These five columns get defaults, so each fetched row starts valid, not deleted, unchanged
      ' and without error. Error rows are later copied in by ItemArray, so ErrorData must have the
      ' same column layout as this table after the additions.
      data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
      data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

      ' Setup errors
      If .Grid.ErrorData IsNot Nothing Then

        ' Collects one message for each error row whose BondedPickListID no longer appears in the
        ' fresh data.
        Dim notUpdatedList = New List(Of String)
        For Each row As DataRow In .Grid.ErrorData.Rows
          ' An error row with a null ID has no match to look for and is inserted at the top of the
          ' fresh data instead.
          Dim jobOrderReferenceID = row.Field(Of Integer?)(Fields.Grid_Columns.BondedPickListID.ColumnName)
          If jobOrderReferenceID.HasValue Then
            ' Matches on BondedPickListID. If several fresh rows share the ID, only the first is
            ' overwritten.
            Dim foundRows = From targetRow As DataRow In data.Rows Where targetRow.Field(Of Integer?)(Fields.Grid_Columns.BondedPickListID.ColumnName) = jobOrderReferenceID Select targetRow
            If Not foundRows.Any Then
              Dim rowErrorText = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
              ' Expects the error text to contain "*" and keeps the text from the first "*"
              ' onward. For example, ID 42 with text "Row 3 *Qty too high" gives the column name,
              ' ": 42", a new line, then "*Qty too high" and a new line.
              Dim defaultError As String = String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.BondedPickListID.ColumnName, jobOrderReferenceID.Value, vbNewLine, rowErrorText.Substring(rowErrorText.IndexOf("*")) + vbNewLine + "")
              notUpdatedList.Add(defaultError)
              Continue For
            End If

            Dim foundIndex As Integer = data.Rows.IndexOf(foundRows.ElementAtOrDefault(0))
            ' Copying the whole ItemArray replaces every value in the fresh row, including the
            ' error flag and text columns, with the error row's values.
            data.Rows(foundIndex).ItemArray = row.ItemArray
          Else
            Dim foundRow = data.NewRow
            foundRow.ItemArray = row.ItemArray
            data.Rows.InsertAt(foundRow, 0)
          End If
        Next

        ' All missing rows are reported together in one message box rather than one box per row.
        If notUpdatedList.Count > 0 Then
          Dim notUpdatedError As String = String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine + vbNewLine, vbNewLine + vbNewLine, String.Join(vbNewLine, notUpdatedList.ToArray))
          WinForms.Helpers.MessageBoxHelper.ShowOK(notUpdatedError, False)
        End If

        ' The error button is shown read-only only if at least one error row reached the grid, by
        ' match or insert. Three error rows with three not found hides it; three with one not
        ' found shows it.
        If .Grid.ErrorData.Rows.Count > notUpdatedList.Count Then
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Hidden
        End If
        ' The grid is marked dirty whenever error rows were merged, even if none of them found a
        ' match, and is cleared to not dirty otherwise.
        .Grid.IsDirty = True

      Else
        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Hidden
        .Grid.IsDirty = False
      End If

      ' Bind
      .Grid.ErrorData = Nothing
      ' ErrorData was cleared just above, so a later Refresh_Grid will not merge the same errors a
      ' second time.
      .Grid.RefreshGrid(data, Nothing)

      'Resume normal control permissions
      'by default control IS saveable
      .Grid.ControlPermissions.ApplyPermissionType()

    End With

  End Sub

#End Region

#Region " Filters "

  ''' <summary>
  ''' Fills the filter combo boxes and the client display. Setting these values raises no handlers
  ''' because events are suppressed until the Finally block.
  ''' </summary>
  Public Sub RefreshMainFilters()
    With _cfg.Fields
      ' Suppression is switched off in Finally, so a ScreenDataException thrown below does not
      ' leave events suppressed.
      WinForms.Settings.WFSV.IsSuppressEvents = True
      Try

      ' Filters are cleared only before the configuration is initialised; later calls keep the
      ' user's current choices.
      If Not _cfg.IsInitialised Then
        .BondedPickListRefFilterTextBox.Value = Nothing
        .BondedPickListTypeIDFilterComboBox.SelectedValue = Nothing
        .ClientID = Nothing
        .FromLocationIDFilterComboBox.SelectedValue = Nothing
        .ToLocationIDFilterComboBox.SelectedValue = Nothing
        .DateFromFilterDatePicker.Value = Nothing
        .DateToFilterDatePicker.Value = Nothing
        .IsUnconfirmedFilterCheckBox.IsChecked = False
      End If

      ' The type list is fetched again on every call, not reused from the previous cache item.
      FILTER_PANEL_DATA.BondedPickListTypeID_CACHEITEM = RENNONOR.DataLayer.BondedPickListType.Get()
      If Not FILTER_PANEL_DATA.BondedPickListTypeID_CACHEITEM.Success Then
        Throw New QUAVIRA.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.BondedPickListTypeID_CACHEITEM, False, False)
      End If
      .BondedPickListTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.BondedPickListTypeID_CACHEITEM.Data, _
                                                     QUAVIRA.Common.DAL.Silos.BondedPickListType.Fields.BONDEDPICKLISTTYPEID, _
                                                     QUAVIRA.Common.DAL.Silos.BondedPickListType.Fields.BONDEDPICKLISTTYPENAME)


      FILTER_PANEL_DATA.FromLocationID_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get( _
                                                                                          False, _
                                                                                          True, _
                                                                                          False, _
                                                                                          False, _
                                                                                          False, _
                                                                                          False, _
                                                                                          False, _
                                                                                          False)
      If Not FILTER_PANEL_DATA.FromLocationID_CACHEITEM.Success Then
        Throw New QUAVIRA.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.FromLocationID_CACHEITEM, False, False)
      End If
      .FromLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FromLocationID_CACHEITEM.Data, _
                                               QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONID, _
                                               QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONNAME)

      ' for spawnCall reports, dont filter by unconfirmed orders default
      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          .IsUnconfirmedFilterCheckBox.IsChecked = True
        End If

      End If

      ' The to-location list depends on the chosen type, so it can only be loaded once a type is
      ' selected.
      If .BondedPickListTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
        'they have picked the BondedPickListType, so now pull data for ToLocationID
        FILTER_PANEL_DATA.ToLocationID_CACHEITEM = RENNONOR.DataLayer.Location_ByBondedPickListType.Get(.BondedPickListTypeIDFilterComboBox.SelectedValue)
        If Not FILTER_PANEL_DATA.ToLocationID_CACHEITEM.Success Then
          Throw New QUAVIRA.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ToLocationID_CACHEITEM, False, False)
        End If

        .ToLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ToLocationID_CACHEITEM.Data, _
                                               QUAVIRA.Common.DAL.Silos.Location_ByBondedPickListType.Fields.LOCATIONID, _
                                               QUAVIRA.Common.DAL.Silos.Location_ByBondedPickListType.Fields.LOCATIONNAME)

        .ToLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Allow

      Else

        ' With no type chosen, any earlier to-location choice is cleared and the combo box is made
        ' read-only.
        .ToLocationIDFilterComboBox.SelectedValue = Nothing
        .ToLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.ReadOnly

      End If

      ' Runs while events are still suppressed, so setting the client display text raises no
      ' handlers.
      ClientIDFilterSelector_SetDisplayValue()
      Finally
        WinForms.Settings.WFSV.IsSuppressEvents = False
      End Try

      ' Evaluated after suppression ends. Invalid dates hide the filter button rather than
      ' disabling it.
      If _cfg.DataBinder.Filters_IsValid() Then
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Editable
      Else
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Hidden
      End If

    End With
  End Sub

  ''' <summary>
  ''' Empty dates count as valid. A set date is invalid only outside its own picker's
  ''' MinValue..MaxValue range. The two dates are not compared with each other, so a From later than
  ''' To still passes.
  ''' </summary>
  Public Function Filters_IsValid() As Boolean
    With _cfg.Fields

      If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then Return False
      If .DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then Return False
      If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then Return False
      If .DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then Return False

      Return True

    End With
  End Function

  ''' <summary>
  ''' Turns the stored ClientID into the client name shown in the selector, or clears the selector
  ''' when there is no ID.
  ''' </summary>
  Public Sub ClientIDFilterSelector_SetDisplayValue()
    With _cfg.Fields
      If .ClientID.HasValue Then
        ' The search is by ClientID alone; the other arguments are passed as Nothing or False.
        Dim clientResult = RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, Nothing, False, False, False, False, Nothing)
        If Not clientResult.Success Then
          Throw New QUAVIRA.Common.Structures.ScreenDataException(clientResult, False, False)
        End If
        Dim dsData = clientResult.Data
        ' Only the first returned row is used. An empty result clears the display, leaving
        ' ClientID itself unchanged.
        If GeneralHelpers.IsNotEmpty(dsData) Then
          .ClientIDFilterSelector.Value = dsData.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString()
        Else
          .ClientIDFilterSelector.Value = Nothing
        End If
      Else
        .ClientIDFilterSelector.Value = Nothing
      End If
    End With
  End Sub

#End Region

End Class
End Namespace
