' Binds the stock movement list screen to its data. Refresh_Grid runs the movement query with the
' current filter-panel values, adds internal state columns to the result and merges back rows held
' in the grid's ErrorData. RefreshMainFilters reloads every filter list and, on the first pass
' only, sets defaults either from fixed values or from the spawn parameters. It then enables the
' filter button only when Filters_IsValid passes. All control access goes through the Fields of
' the shared Configuration, and any data-layer result that reports failure becomes a
' ScreenDataException.
Imports System.Linq
Imports QUAVIRA.Common
Imports QUAVIRA.Main.Common
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL.Framework
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.Base

Namespace Stock_Movement.List
Public Class DataBinder

    ''' <summary>
    ''' Shared screen configuration, giving access to the screen's fields, its initialised flag, its
    ''' spawn parameters and the DataBinder used for the filter check.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the database. Error rows from an earlier attempt are laid over or
    ''' added to the fresh rows, so pending edits stay visible with their error text.
    ''' </summary>
    Public Sub Refresh_Grid()

        With _cfg.Fields

            ' Every filter control is passed straight through, so the rows returned depend on
            ' whatever the filter panel holds at this moment; the two check boxes are unwrapped
            ' with .Value.
            Grid_DATA.CacheItem = RENNONOR.DataLayer.Movement.Get(.DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value, .AddedByUIDFilterComboBox.SelectedValue, .ClientID, .IsCurrentFilterCheckBox.IsChecked.Value, .IsOurStockFilterCheckBox.IsChecked.Value, .LocationIDFilterComboBox.SelectedValue, .MovementTypeIDFilterComboBox.SelectedValue, .ProductID, .StockLocationIDFilterComboBox.SelectedValue, .StockTypeIDFilterComboBox.SelectedValue, .PurchaseOrderNoFilterTextBox.Value, .ProductTypeIDFilterComboBox.SelectedValue)

            ' A failed query stops the refresh before the grid is touched, so the grid keeps its
            ' previous rows.
            If Not Grid_DATA.CacheItem.Success Then
                Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
            End If

            .Grid.ControlPermissions.RuntimePermissionType = PermissionType.AllowEdit

            ' The internal columns below are added to the returned table itself, and that same
            ' table is handed to the grid at the end.
            Dim gridData As DataTable = Grid_DATA.CacheItem.Data

            ' add internal columns to underlying data table
            gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

            'added for row errors                      
            gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            ' Fresh rows start valid, not deleted, unchanged and error-free. The same defaults
            ' fill rows made later with NewRow, before their values are replaced from an error
            ' row.
            gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' ErrorData holds rows kept from an earlier attempt, each carrying the same columns as
            ' gridData including the internal ones added above.
            If .Grid.ErrorData IsNot Nothing Then

                Dim missingRowList As List(Of String) = New List(Of String)

                For Each errorRow As DataRow In .Grid.ErrorData.Rows
                    ' A MovementID marks an existing movement; a missing ID marks a row that was
                    ' never stored.
                    Dim id As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.MovementID.ColumnName)
                    If id.HasValue Then
                        ' Looks for the fresh row with the same MovementID so the error row can
                        ' replace it in place.
                        Dim matchingRows As IEnumerable(Of DataRow) = gridData.Rows.Cast(Of Object).Select(Function(row) DirectCast(row, DataRow)).Where(Function([next]) [next].Field(Of Integer?)(Fields.Grid_Columns.MovementID.ColumnName) = id).Select(Function(matchingRow) matchingRow)
                        If Not matchingRows.Any() Then
                            Dim errorText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            ' The row no longer came back from the query, so its ID and the error
                            ' text from the first "*" onward are collected for the message below
                            ' instead of being shown on the grid.
                            missingRowList.Add($"{Fields.Grid_Columns.MovementID.ColumnName}: {id}{vbNewLine}{If(errorText.Substring(errorText.IndexOf("*")) & vbNewLine, "")}")
                        Else
                            Dim rowAtIndex = gridData.Rows.IndexOf(matchingRows(0))
                            ' ItemArray is copied by column position, so the error row's columns
                            ' must be in the same order as gridData for values to land in the
                            ' right fields.
                            gridData.Rows(rowAtIndex).ItemArray = errorRow.ItemArray
                        End If

                    Else

                        Dim newRow As DataRow = gridData.NewRow()
                        newRow.ItemArray = errorRow.ItemArray
                        ' Never-stored rows go to the top of the grid, in the order they appear in
                        ' ErrorData, each placed above the one before.
                        gridData.Rows.InsertAt(newRow, 0)
                    End If
                Next


                If missingRowList.Count > 0 Then
                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, missingRowList.ToArray())}", False)
                End If

                ' The error button shows only if at least one error row reached the grid. For
                ' example, 3 error rows with 1 missing gives 3 > 1, so it shows; 2 error rows with
                ' both missing gives 2 > 2, which is false, so it is hidden.
                If .Grid.ErrorData.Rows.Count > missingRowList.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.AllowView
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.AllowNoAccess
                End If

                ' Merged error rows are unsaved changes, so the grid is marked dirty; with no
                ' error data the fresh load counts as clean.
                .Grid.IsDirty = True

            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.AllowNoAccess
                .Grid.IsDirty = False
            End If

            ' Cleared so that a later refresh does not merge the same error rows again.
            .Grid.ErrorData = Nothing
            .Grid.RefreshGrid(gridData, Nothing)
            ' Applies the AllowEdit permission and the error button's visibility set above, now
            ' that the grid holds the new rows.
            .Grid.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

    ''' <summary>
    ''' Loads the option lists for every filter combo and resolves the display text for the product
    ''' and client selectors. Defaults are set only while the configuration is not yet initialised,
    ''' so later calls keep the user's choices while lists are reloaded.
    ''' </summary>
    Public Sub RefreshMainFilters()

        With _cfg.Fields
            ' Suppresses control events while values are set in bulk; the Finally block turns them
            ' back on even when a data load throws.
            WFSV.IsSuppressEvents = True
            Try

            ' First pass: every filter is blanked before any list is loaded, so only the defaults
            ' set below remain.
            If Not _cfg.IsInitialised Then
                .LocationIDFilterComboBox.SelectedValue = Nothing
                .StockLocationIDFilterComboBox.SelectedValue = Nothing
                .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                .ProductID = Nothing
                .MovementTypeIDFilterComboBox.SelectedValue = Nothing
                .DateFromFilterDatePicker.Value = Nothing
                .DateToFilterDatePicker.Value = Nothing
                .StockTypeIDFilterComboBox.SelectedValue = Nothing
                .PurchaseOrderNoFilterTextBox.Value = Nothing
                .IsOurStockFilterCheckBox.IsChecked = False
                .IsCurrentFilterCheckBox.IsChecked = False
                .ClientID = Nothing
                .AddedByUIDFilterComboBox.SelectedValue = Nothing
            End If

            ' Each combo's list is fetched again on every call, and any failed fetch aborts the
            ' rest of the filter setup.
            FILTER_PANEL_DATA.LocationID_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(False, False, False, True, False, True, False, False)
            If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM, False, False)
            End If

            .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Location_SimpleList.Fields.LOCATIONID, Location_SimpleList.Fields.LOCATIONNAME)

            ' If spawn call then set the default value
            If Not _cfg.IsInitialised Then If _cfg.SpawnParameters.HasSpawnCallValue Then .LocationIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.LocationID


            FILTER_PANEL_DATA.StockLocationID_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(Nothing, Nothing)
            If Not FILTER_PANEL_DATA.StockLocationID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.StockLocationID_CACHEITEM, False, False)
            End If

            .StockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockLocationID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)

            ' If spawn call then set the default value
            If Not _cfg.IsInitialised Then If _cfg.SpawnParameters.HasSpawnCallValue Then .StockLocationIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.StockLocationID


            FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType_SimpleList.Get(False)
            If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM, False, False)
            End If

            .ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, ProductType_SimpleList.Fields.PRODUCTTYPEID, ProductType_SimpleList.Fields.PRODUCTTYPENAME)

            ' If spawn call then set the default value
            If Not _cfg.IsInitialised Then If _cfg.SpawnParameters.HasSpawnCallValue Then .ProductTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ProductTypeID

            FILTER_PANEL_DATA.MovementTypeID_CACHEITEM = RENNONOR.DataLayer.MovementType.Get()
            If Not FILTER_PANEL_DATA.MovementTypeID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.MovementTypeID_CACHEITEM, False, False)
            End If

            .MovementTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.MovementTypeID_CACHEITEM.Data, MovementType.Fields.MOVEMENTTYPEID, MovementType.Fields.MOVEMENTTYPENAME)

            ' If spawn call then set the default value
            If Not _cfg.IsInitialised Then If _cfg.SpawnParameters.HasSpawnCallValue Then .MovementTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.MovementTypeID
            If Not _cfg.IsInitialised Then
                ' Without a spawn call, both dates default to the system date, so a first load
                ' shows that day's movements; with one, the spawn's DateFrom and DateTo are used.
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then .DateFromFilterDatePicker.Value = RENNONOR.SysDate
                If _cfg.SpawnParameters.HasSpawnCallValue Then .DateFromFilterDatePicker.Value = _cfg.SpawnParameters.DateFrom
            End If
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then .DateToFilterDatePicker.Value = RENNONOR.SysDate
                If _cfg.SpawnParameters.HasSpawnCallValue Then .DateToFilterDatePicker.Value = _cfg.SpawnParameters.DateTo
            End If

            FILTER_PANEL_DATA.StockTypeID_CACHEITEM = RENNONOR.DataLayer.StockType.Get(True, True, False, Nothing, True, False)
            If Not FILTER_PANEL_DATA.StockTypeID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.StockTypeID_CACHEITEM, False, False)
            End If

            .StockTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockTypeID_CACHEITEM.Data, StockType.Fields.STOCKTYPEID, StockType.Fields.STOCKTYPENAME)

            ' If spawn call then set the default value
            If Not _cfg.IsInitialised Then If _cfg.SpawnParameters.HasSpawnCallValue Then .StockTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.StockTypeID

            If Not _cfg.IsInitialised Then
                ' The check boxes default to checked on a normal open. Filters_IsSelected treats
                ' them as a chosen filter only when unchecked.
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsOurStockFilterCheckBox.IsChecked = True
                If _cfg.SpawnParameters.HasSpawnCallValue Then .IsOurStockFilterCheckBox.IsChecked = _cfg.SpawnParameters.IsOurStock
            End If
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsCurrentFilterCheckBox.IsChecked = True
                If _cfg.SpawnParameters.HasSpawnCallValue Then .IsCurrentFilterCheckBox.IsChecked = _cfg.SpawnParameters.IsCurrent
            End If


            ' If spawn call then set the default value
            If Not _cfg.IsInitialised Then If _cfg.SpawnParameters.HasSpawnCallValue Then .ClientID = _cfg.SpawnParameters.ClientID

            FILTER_PANEL_DATA.AddedByUID_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(False, False)
            If Not FILTER_PANEL_DATA.AddedByUID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.AddedByUID_CACHEITEM, False, False)
            End If

            .AddedByUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AddedByUID_CACHEITEM.Data, DBUser_SimpleList.Fields.DBUSERID, DBUser_SimpleList.Fields.DISPLAYNAME)


            ' If spawn call then set the default value
            If Not _cfg.IsInitialised Then If _cfg.SpawnParameters.HasSpawnCallValue Then .ProductID = _cfg.SpawnParameters.ProductID

            ' The product and client filters hold only IDs, so their selector text is looked up
            ' from the IDs now set.
            ProductIDFilterSelector_SetDisplayValue()
            ClientIDFilterSelector_SetDisplayValue()
            Finally
            ' Events are re-enabled before the filter button state is decided, so that step runs
            ' with normal event handling.
            WFSV.IsSuppressEvents = False
            End Try

            'set initial state of filter button
            If _cfg.DataBinder.Filters_IsValid Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Normal Else _cfg.Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.AllowNoAccess

        End With

    End Sub

    ''' <summary>
    ''' The filters pass when both dates and the purchase order number lie within their controls'
    ''' Min/Max bounds and at least one filter is chosen.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean

        With _cfg.Fields

            ' A date left empty is a null Nullable, so these comparisons give Nothing, which If
            ' treats as False; empty dates therefore pass the range checks.
            If .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then Return False
            If .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then Return False
            If .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then Return False
            If .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then Return False
            If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value < .PurchaseOrderNoFilterTextBox.MinValue Then Return False
            If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing AndAlso .PurchaseOrderNoFilterTextBox.Value > .PurchaseOrderNoFilterTextBox.MaxValue Then Return False
            ' Runs last, so the "select at least one filter" label is updated only when all range
            ' checks have passed.
            If Not Filters_IsSelected() Then Return False

            Return True

        End With

    End Function

    ''' <summary>
    ''' Returns True at the first filter found set and clears the validation label first. It shows
    ''' the prompt only when none is set, so calling it also updates the screen.
    ''' </summary>
    Public Function Filters_IsSelected() As Boolean

        With _cfg.Fields

            .Filter_ValidationLabel.Caption = ""

            If .LocationIDFilterComboBox.SelectedValue.HasValue Then Return True

            If .StockLocationIDFilterComboBox.SelectedValue.HasValue Then Return True

            If .ProductTypeIDFilterComboBox.SelectedValue.HasValue Then Return True

            If .ProductID.HasValue Then Return True

            If .MovementTypeIDFilterComboBox.SelectedValue.HasValue Then Return True

            If .DateFromFilterDatePicker.Value.HasValue Then Return True

            If .DateToFilterDatePicker.Value.HasValue Then Return True

            If .StockTypeIDFilterComboBox.SelectedValue.HasValue Then Return True

            If .PurchaseOrderNoFilterTextBox.Value IsNot Nothing Then Return True

            ' The check boxes are checked by default, so clearing one counts as choosing a filter.
            If Not .IsOurStockFilterCheckBox.IsChecked Then Return True

            If Not .IsCurrentFilterCheckBox.IsChecked Then Return True

            If .ClientID.HasValue Then Return True

            If .AddedByUIDFilterComboBox.SelectedValue.HasValue Then Return True

        End With

        _cfg.Fields.Filter_ValidationLabel.Caption = "Please select at least one filter"

        Return False

    End Function

    Public Sub ProductIDFilterSelector_SetDisplayValue()
        With _cfg.Fields
            If .ProductID.HasValue Then
                ' Searches products by the selected ID alone; every other criterion is left empty
                ' or False.
                Dim searchResult = RENNONOR.DataLayer.Product_Search.Get(Nothing, False, .ProductID, Nothing, Nothing, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, False)
                If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
                Dim data As DataTable = searchResult.Data
                If GeneralHelpers.IsNotEmpty(data) Then
                    ' Shows the full name from the first row found. When the ID matches no
                    ' product, the selector is cleared rather than left with old text.
                    .ProductIDFilterSelector.Value = data.Rows(0).Field(Of String)(Product_Search.Fields.PRODUCTFULLNAME).ToString()
                Else
                    .ProductIDFilterSelector.Value = Nothing
                End If
            Else
                .ProductIDFilterSelector.Value = Nothing
            End If
        End With
    End Sub


    Public Sub ClientIDFilterSelector_SetDisplayValue()

        With _cfg.Fields

            If .ClientID.HasValue Then

                ' Searches clients by the selected ID alone, mirroring the product lookup above,
                ' and shows the first matching client's name or clears the selector if none is
                ' found.
                Dim searchResult = RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, Nothing, False, False, False, False, Nothing)
                If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
                Dim data As DataTable = searchResult.Data

                If GeneralHelpers.IsNotEmpty(data) Then

                    .ClientIDFilterSelector.Value = data.Rows(0).Field(Of String)(Client_Search.Fields.CLIENTNAME).ToString()

                Else

                    .ClientIDFilterSelector.Value = Nothing

                End If

            Else
                .ClientIDFilterSelector.Value = Nothing
            End If

        End With

    End Sub

End Class
End Namespace
