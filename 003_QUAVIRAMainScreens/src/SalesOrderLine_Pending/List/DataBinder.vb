' Loads the data behind a list of pending sales order lines: the filter combo boxes are filled
' from data-layer lists, and the grid rows are fetched using the current filter selections.
' RefreshMainFilters builds the filter panel with events suppressed, and it applies spawn
' parameters only before the screen is initialised. Refresh_Grid reads those filter controls, adds
' status columns to the loaded table, and merges back any error rows left from a failed save. Both
' methods share state through _cfg.Fields and the Grid_DATA and FILTER_PANEL_DATA caches.
Imports Telerik.WinControls.UI
Imports CloudStreet.WinForms.Enums
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL.Silos.dbo
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Exceptions
Imports QUAVIRA.Common.Security
Imports QUAVIRA.Common.Enums
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security
Imports ControlPermissionType = CloudStreet.WinForms.Security.PermissionType
Imports MethodCallPermissionType = QUAVIRA.Common.Security.PermissionType
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Events.RENNONOR


Namespace SalesOrderLine_Pending.List

    Public Class DataBinder

#Region "Properties"

        ''' <summary>
        ''' Holds the screen's controls, spawn parameters, initialisation flag and data binder;
        ''' every method reads and writes the screen through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Every method dereferences _cfg, so a configuration must be supplied here before any
        ''' refresh is called.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration

        End Sub

#End Region

#Region "DataBind Functions"
        ''' <summary>
        ''' Loads the grid, adds the client-side status columns, re-applies saved error rows, sets
        ''' the error button's visibility and the grid's dirty flag, then hands the merged table to
        ''' the grid.
        ''' </summary>
        Public Sub Refresh_Grid()

            With _cfg.Fields

                ' The filter values are passed in the order dispatch location, product, stock
                ' type, sale by, sale location, and an empty selection is passed as Nothing.
                Grid_DATA.CacheItem = DataLayer.SalesOrderLine_PendingList.Get(.DispatchLocationIDFilterComboBox.SelectedValue, .ProductID, .StockTypeIDFilterComboBox.SelectedValue, .SaleByUIDFilterComboBox.SelectedValue, .SaleLocationIDFilterComboBox.SelectedValue)

                ' A failed load throws before any column is added or any grid state is touched.
                If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

                .Grid.ControlPermissions.RuntimePermissionType = ControlPermissionType.Write 'reset control permission

                Dim gridData As DataTable = Grid_DATA.CacheItem.Data
                With gridData
                    ' These five columns are not in the loaded data, so their defaults mark each
                    ' loaded row as valid, not deleted, unchanged, error-free and with empty error
                    ' text.
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' ErrorData is present only when rows came back from a failed save; its rows
                    ' are copied by ItemArray, which is positional, so they must match this
                    ' table's column layout.
                    If _cfg.Fields.Grid.ErrorData IsNot Nothing Then

                        Dim failedRowIDs As New List(Of String)

                        For Each errorRow As DataRow In _cfg.Fields.Grid.ErrorData.Rows
                            ' A row with an ID refers to an existing line and is matched against
                            ' the fresh data; a row without an ID is a new, unsaved line.
                            Dim gridRowID As Int32? = errorRow.Field(Of Int32?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)
                            If gridRowID IsNot Nothing Then
                                ' Each error row scans every loaded row, and a loaded row whose ID
                                ' is Nothing compares as Nothing, which the filter treats as no
                                ' match.
                                Dim existingGridRow = .Rows.Cast(Of Object).Select(Function(row) DirectCast(row, DataRow)).Where(Function(row) row.Field(Of Int32?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName) = gridRowID).Select(Function(row) row)
                                If Not existingGridRow.Any Then
                                    Dim errorColumn As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Each entry reads as the ID column name and the ID on one
                                    ' line, followed by the error text from its first asterisk
                                    ' onward.
                                    failedRowIDs.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.SalesOrderLineID.ColumnName, gridRowID, vbCrLf, errorColumn.Substring(errorColumn.IndexOf("*")) & vbCrLf & ""))
                                Else
                                    ' Overwrites the whole freshly loaded row, so the user's
                                    ' unsaved values and error flags reappear in place of the
                                    ' stored ones.
                                    .Rows(.Rows.IndexOf(existingGridRow(0))).ItemArray = errorRow.ItemArray
                                End If
                            Else
                                Dim newErrorRow As DataRow = .NewRow
                                newErrorRow.ItemArray = errorRow.ItemArray
                                ' Unsaved new lines go to the top of the grid, each one inserted
                                ' ahead of those added before it.
                                .Rows.InsertAt(newErrorRow, 0)
                            End If
                        Next

                        ' Tells the user about error rows whose line is gone; these rows are
                        ' dropped and not shown.
                        If failedRowIDs.Count > 0 Then
                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, failedRowIDs.ToArray)}", False)
                        End If

                        ' The error button is shown only if at least one error row landed on the
                        ' grid: for 3 error rows with 1 failed, 3 > 1 gives Read; for 2 error rows
                        ' with 2 failed it is Hidden.
                        If _cfg.Fields.Grid.ErrorData.Rows.Count > failedRowIDs.Count Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = ControlPermissionType.Read
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = ControlPermissionType.Hidden
                        End If

                        ' The grid carries unsaved edits from the error rows, so it is marked
                        ' dirty; without error data it is clean.
                        _cfg.Fields.Grid.IsDirty = True
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = ControlPermissionType.Hidden
                        _cfg.Fields.Grid.IsDirty = False
                    End If

                    ' Cleared before the grid refresh, so the next call to this method loads plain
                    ' data unless a new save fails.
                    _cfg.Fields.Grid.ErrorData = Nothing ' Flag that this refresh was done
                    _cfg.Fields.Grid.RefreshGrid(gridData, Nothing)

                    ' Re-applies permissions after the runtime type was reset to Write at the
                    ' start of this method.
                    _cfg.Fields.Grid.ControlPermissions.ApplyPermissionType()

                End With

            End With

        End Sub

        ''' <summary>
        ''' Rebuilds every filter list, applies spawn values on first load only, updates the product
        ''' display text, then sets the filter button's visibility.
        ''' </summary>
        Public Sub RefreshMainFilters()

            With _cfg.Fields

                ' Stops combo value changes from firing handlers while the lists are rebuilt; the
                ' Finally block turns this off again even when a data load throws.
                CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
                Try

                ' Before initialisation, all filters are cleared first, so any spawn values set
                ' below start from an empty panel.
                If Not _cfg.IsInitialised Then .ProductID = Nothing : .StockTypeIDFilterComboBox.SelectedValue = Nothing : .DispatchLocationIDFilterComboBox.SelectedValue = Nothing : .SaleByUIDFilterComboBox.SelectedValue = Nothing : .SaleLocationIDFilterComboBox.SelectedValue = Nothing

                If Not _cfg.IsInitialised Then
                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        .ProductID = _cfg.SpawnParameters.ProductID
                    End If
                End If

                ' Stock types are loaded before dispatch locations because the dispatch location
                ' list is fetched for the selected stock type.
                FILTER_PANEL_DATA.StockTypeID_CACHEITEM = DataLayer.StockType.Get(False, True, False, Nothing, True, False)
                If Not FILTER_PANEL_DATA.StockTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.StockTypeID_CACHEITEM, False, False)
                .StockTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockTypeID_CACHEITEM.Data, StockType.Fields.STOCKTYPEID, StockType.Fields.STOCKTYPENAME)

                If Not _cfg.IsInitialised Then
                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        ' The spawn stock type is set after the combo is filled, so the value is
                        ' applied against the loaded list.
                        .StockTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.StockTypeID
                    End If
                End If

                FILTER_PANEL_DATA.SaleByUID_CACHEITEM = DataLayer.DBUser_SimpleList.Get(False, False)
                If Not FILTER_PANEL_DATA.SaleByUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.SaleByUID_CACHEITEM, False, False)
                .SaleByUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SaleByUID_CACHEITEM.Data, DBUser_SimpleList.Fields.DBUSERID, DBUser_SimpleList.Fields.DISPLAYNAME)

                FILTER_PANEL_DATA.SaleLocationID_CACHEITEM = DataLayer.Location_SimpleList.Get(False, False, True, False, False, False, True, False)
                If Not FILTER_PANEL_DATA.SaleLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.SaleLocationID_CACHEITEM, False, False)
                .SaleLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SaleLocationID_CACHEITEM.Data, Location_SimpleList.Fields.LOCATIONID, Location_SimpleList.Fields.LOCATIONNAME)

                ' A dispatch location is only offered once a stock type is chosen; otherwise it is
                ' cleared and made read-only.
                If .StockTypeIDFilterComboBox.SelectedValue IsNot Nothing Then

                    FILTER_PANEL_DATA.DispatchLocationID_CACHEITEM = DataLayer.Location_ByStockType.Get(False, .StockTypeIDFilterComboBox.SelectedValue, False, True)
                    If Not FILTER_PANEL_DATA.DispatchLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.DispatchLocationID_CACHEITEM, False, False)
                    .DispatchLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.DispatchLocationID_CACHEITEM.Data, Location_ByStockType.Fields.LOCATIONID, Location_ByStockType.Fields.LOCATIONNAME)

                    If Not _cfg.IsInitialised Then
                        If _cfg.SpawnParameters.HasSpawnCallValue Then
                            .DispatchLocationIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.DispatchLocationID
                        End If
                    End If
                    .DispatchLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = ControlPermissionType.Write ' Enable control
                Else
                    .DispatchLocationIDFilterComboBox.SelectedValue = Nothing
                    .DispatchLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = ControlPermissionType.Read ' Disable control
                End If

                ProductIDFilterSelector_SetDisplayValue()

                Finally
                CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
                End Try

                ' Runs after the Finally block, so events are no longer suppressed;
                ' Filters_IsValid returns True, so the button is set Enabled.
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = ControlPermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = ControlPermissionType.Hidden
                End If

            End With

        End Sub

        ''' <summary>
        ''' Returns True whatever the fields hold.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean

            With _cfg.Fields

                Return True

            End With

        End Function

        ''' <summary>
        ''' Shows the selected product's full name in the product selector, or clears it when there
        ''' is no product ID or no match.
        ''' </summary>
        Public Sub ProductIDFilterSelector_SetDisplayValue()

            With _cfg.Fields

                If .ProductID IsNot Nothing Then

                    ' Only the product ID argument narrows the search here.
                    Dim searchResult = DataLayer.Product_Search.Get(Nothing, False, .ProductID, Nothing, Nothing, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, False)
                    If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
                    Dim productFullNameCacheData = searchResult.Data

                    ' An empty result means the ID matched no product, so the selector is cleared
                    ' and not left showing an old name.
                    If IsNotEmpty(productFullNameCacheData) Then
                        ' Takes the full name from the first returned row.
                        .ProductIDFilterSelector.Value = productFullNameCacheData.Rows(0).Field(Of String)(Product_Search.Fields.PRODUCTFULLNAME).ToString
                    Else
                        .ProductIDFilterSelector.Value = Nothing
                    End If

                Else
                    .ProductIDFilterSelector.Value = Nothing
                End If

            End With

        End Sub


#End Region

    End Class

End Namespace
