' Loads the stock target list for a screen from its filter controls, fills those filters, checks
' that at least one is set, and deletes grid rows marked for deletion. RefreshMainFilters fills
' the filter lists and then enables or disables the filter button through Filters_IsValid.
' Refresh_Grid queries with the current filter values. Grid_Save deletes rows and copies each
' failed row into Grid.ErrorData, and the next Refresh_Grid merges those rows back into the fresh
' data and then clears them. All methods share state through _cfg.Fields and the Grid_DATA and
' FILTER_PANEL_DATA cache holders.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures

Namespace StockTarget.List

  Public Class DataBinder

#Region "PROPERTIES / VARIABLES"

    ''' <summary>
    ''' Gives access to the screen fields, the initialisation flag, the spawn parameters and this
    ''' screen's DataBinder instance.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

#End Region

    Public Sub New(configuration As Configuration)
      _cfg = configuration
    End Sub

    ''' <summary>
    ''' Queries the rows matching the six filter values, adds row-state columns, overlays error rows
    ''' left by the last Grid_Save, and then passes the table to the grid.
    ''' </summary>
    Public Sub Refresh_Grid()

#Region "VARIABLES"

      Dim screenFields As Fields = _cfg.Fields

#End Region

#Region "CACHE"

      Grid_DATA.CacheItem = RENNONOR.DataLayer.StockTarget_List.Get(
        CType(screenFields.DBSearchTextFilterTextBox.Value, String),
        screenFields.DefaultStockLocationIDFilterComboBox.SelectedValue,
        screenFields.LocationIDFilterComboBox.SelectedValue,
        screenFields.ProducerIDFilterComboBox.SelectedValue,
        screenFields.ProductID,
        screenFields.SupplierID
      )
      ' A failed query throws before the grid is touched, so the previous grid contents stay on
      ' screen.
      If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
      screenFields.Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Update

#End Region

      Dim gridData As DataTable = Grid_DATA.CacheItem.Data

      With gridData

        ' These columns are not returned by the query. Their defaults make every fetched row start
        ' as valid, not deleted, unchanged and without errors. They are added before the merge
        ' below so that an error row's ItemArray, cloned from the grid's own table, lines up with
        ' this table's columns.
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

        ' ErrorData is only set by Grid_Save after a failed delete, so it is Nothing unless the
        ' last save had failures.
        If screenFields.Grid.ErrorData IsNot Nothing Then

          Dim failedUpdates As New System.Collections.Generic.List(Of String)

          For Each errorRow As DataRow In screenFields.Grid.ErrorData.Rows
            ' A row without a StockTargetID has never been saved, so it cannot be matched to a
            ' fetched row.
            Dim id As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.StockTargetID.ColumnName)
            If id IsNot Nothing Then

              Dim gridRows = From row As DataRow In .Rows.Cast(Of Object)
                             Where row.Field(Of Integer?)(Fields.Grid_Columns.StockTargetID.ColumnName) = id
                             Select row

              ' The error row's target is no longer in the fetched data. Its ID, and the error
              ' text from the first "*" onward, are collected for a single message instead of
              ' being merged.
              If Not gridRows.Any Then
                Dim msg As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                failedUpdates.Add(
                String.Format(
                  "{0}: {1}{2}{3}",
                  Fields.Grid_Columns.StockTargetID.ColumnName,
                  id,
                  vbNewLine,
                  If(msg.Substring(msg.IndexOf("*")) + vbNewLine, "")
                )
              )
                Continue For
              End If
              Dim gridRow As DataRow = gridRows(0)
              ' Replaces the fetched values with the failed row's values, including its error flag
              ' and text, so the user sees the pending state rather than the database version.
              .Rows(.Rows.IndexOf(gridRow)).ItemArray = errorRow.ItemArray

            Else

              ' Unsaved rows are inserted at the top, since there is no fetched row to overwrite.
              Dim newRow As DataRow = .NewRow
              newRow.ItemArray = errorRow.ItemArray
              .Rows.InsertAt(newRow, 0)


            End If
          Next

          If failedUpdates.Count > 0 Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, failedUpdates.ToArray)), False)

          ' The error button is enabled only if at least one error row reached the grid. For
          ' example, 3 error rows with 3 failures gives Disable, while 3 error rows with 1 failure
          ' gives Edit.
          If screenFields.Grid.ErrorData.Rows.Count > failedUpdates.Count Then
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disable
          End If
          ' Marking the grid dirty lets the next Grid_Save act on the restored rows again.
          screenFields.Grid.IsDirty = True

        Else

          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disable
          screenFields.Grid.IsDirty = False

        End If

        ' Clearing this means the errors are merged only once. A later refresh without a save
        ' shows only fetched data.
        screenFields.Grid.ErrorData = Nothing
        screenFields.Grid.RefreshGrid(gridData, Nothing)
        screenFields.Grid.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    ''' <summary>
    ''' Loads the location, producer and default stock location lists, and resolves the product and
    ''' supplier display names. On the first call it clears all filters and applies any spawn
    ''' values.
    ''' </summary>
    Public Sub RefreshMainFilters()

#Region "VARIABLES"

      Dim screenFields As Fields = _cfg.Fields

#End Region

      ' Setting values and lists here would otherwise raise change handlers. Finally turns events
      ' back on even when a data call throws.
      WFSV.IsSuppressEvents = True
      Try

      If Not _cfg.IsInitialised Then
        screenFields.DBSearchTextFilterTextBox.Value = Nothing
        screenFields.LocationIDFilterComboBox.SelectedValue = Nothing
        screenFields.DefaultStockLocationIDFilterComboBox.SelectedValue = Nothing
        screenFields.ProducerIDFilterComboBox.SelectedValue = Nothing
        screenFields.ProductID = Nothing
        screenFields.SupplierID = Nothing
      End If

      FILTER_PANEL_DATA.LocationID_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(False, False, True, True, False, True, False, False)
      If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM, False, False)
      screenFields.LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Location_SimpleList.Fields.LOCATIONID, Location_SimpleList.Fields.LOCATIONNAME)
      ' Spawn values are applied only before initialisation, so later refreshes keep the user's
      ' choices.
      If Not _cfg.IsInitialised Then
        If _cfg.SpawnParameters.HasSpawnCallValue Then screenFields.LocationIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.LocationID
      End If

      FILTER_PANEL_DATA.ProducerID_CACHEITEM = RENNONOR.DataLayer.Producer_List.Get(Nothing, False)
      If Not FILTER_PANEL_DATA.ProducerID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProducerID_CACHEITEM, False, False)
      screenFields.ProducerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProducerID_CACHEITEM.Data, Producer_List.Fields.PRODUCERID, Producer_List.Fields.PRODUCERNAME)

      ' The default stock location list is loaded for the selected location only. Without a
      ' location, that filter is cleared and its dependency permission is set to Edit instead of
      ' Update.
      If screenFields.LocationIDFilterComboBox.SelectedValue IsNot Nothing Then
        FILTER_PANEL_DATA.DefaultStockLocationID_CACHEITEM = RENNONOR.DataLayer.StockLocation.Get(Nothing, screenFields.LocationIDFilterComboBox.SelectedValue)
        If Not FILTER_PANEL_DATA.DefaultStockLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.DefaultStockLocationID_CACHEITEM, False, False)
        screenFields.DefaultStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.DefaultStockLocationID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONID, QUAVIRA.Common.DAL.Silos.StockLocation.Fields.STOCKLOCATIONNAME)
        screenFields.DefaultStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Update
      Else
        screenFields.DefaultStockLocationIDFilterComboBox.SelectedValue = Nothing
        screenFields.DefaultStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
      End If

      If Not _cfg.IsInitialised Then
        If _cfg.SpawnParameters.HasSpawnCallValue Then screenFields.ProductID = _cfg.SpawnParameters.ProductID
      End If
      ' Runs after the spawn ProductID is set, so the selector shows that product's name.
      ProductIDFilterSelector_SetDisplayValue()
      SupplierIDFilterSelector_SetDisplayValue()

      Finally
      WFSV.IsSuppressEvents = False
      End Try

      ' Runs after events are turned back on. Filters_IsValid also writes the validation label as
      ' a side effect.
      If _cfg.DataBinder.Filters_IsValid Then
        screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Normal
      Else
        screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disable
      End If

    End Sub

    ''' <summary>
    ''' Currently the only rule is that at least one filter is selected.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean

#Region "VARIABLES"

      Dim screenFields As Fields = _cfg.Fields

#End Region

      If Not Filters_IsSelected() Then Return False
      Return True

    End Function

    Public Function Filters_IsSelected() As Boolean

#Region "VARIABLES"

      Dim screenFields As Fields = _cfg.Fields

#End Region

      ' The label is cleared first, so an earlier warning disappears as soon as any filter is set.
      screenFields.Filter_ValidationLabel.Caption = ""

      ' Returns at the first filter that holds a value. The order of these checks does not change
      ' the result.
      If screenFields.DBSearchTextFilterTextBox.Value IsNot Nothing Then Return True
      If screenFields.LocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
      If screenFields.DefaultStockLocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
      If screenFields.ProducerIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
      If screenFields.ProductID IsNot Nothing Then Return True
      If screenFields.SupplierID IsNot Nothing Then Return True

      screenFields.Filter_ValidationLabel.Caption = "Please select at least one filter"
      Return False

    End Function

    ''' <summary>
    ''' ProductID holds the key, while the selector only displays the product's full name from the
    ''' first search row. The selector is cleared when there is no ID or no match.
    ''' </summary>
    Public Sub ProductIDFilterSelector_SetDisplayValue()

#Region "VARIABLES"

      Dim screenFields As Fields = _cfg.Fields

#End Region

      If screenFields.ProductID IsNot Nothing Then
        Dim searchResult = RENNONOR.DataLayer.Product_Search.Get(
            Nothing, False, screenFields.ProductID, Nothing, Nothing,
            False, False, False, False,
            Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
            False, False, False, False
        )
        If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
        Dim dt As DataTable = searchResult.Data
        If GeneralHelpers.IsNotEmpty(dt) Then
          screenFields.ProductIDFilterSelector.Value = dt.Rows(0).Field(Of String)(Product_Search.Fields.PRODUCTFULLNAME).ToString
        Else
          screenFields.ProductIDFilterSelector.Value = Nothing
        End If
      Else
        screenFields.ProductIDFilterSelector.Value = Nothing
      End If

    End Sub

    ''' <summary>
    ''' Same pattern as the product selector: SupplierID holds the key, and the selector shows the
    ''' first matching supplier's name or is cleared.
    ''' </summary>
    Public Sub SupplierIDFilterSelector_SetDisplayValue()

#Region "VARIABLES"

      Dim screenFields As Fields = _cfg.Fields

#End Region

      If screenFields.SupplierID IsNot Nothing Then
        Dim searchResult = RENNONOR.DataLayer.Supplier_Search.Get(
            Nothing, False, screenFields.SupplierID
        )
        If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
        Dim dt = searchResult.Data
        If GeneralHelpers.IsNotEmpty(dt) Then
          screenFields.SupplierIDFilterSelector.Value = dt.Rows(0).Field(Of String)(Supplier_Search.Fields.SUPPLIERNAME).ToString
        Else
          screenFields.SupplierIDFilterSelector.Value = Nothing
        End If
      Else
        screenFields.SupplierIDFilterSelector.Value = Nothing
      End If

    End Sub

    ''' <summary>
    ''' Only deletion is carried out here. Each row flagged as deleted is deleted by its
    ''' StockTargetID, and failures are added to ErrorData for the next Refresh_Grid. When the grid
    ''' is not dirty, the counters are not reset before IsSuccess is read.
    ''' </summary>
    Public Function Grid_Save() As Boolean

#Region "VARIABLES"

      Dim screenFields As Fields = _cfg.Fields

#End Region

      If screenFields.Grid.IsDirty Then

        ' Resets the success and error counters so they reflect only this save.
        screenFields.Grid.ResetCounts()

        ' A null deleted flag counts as False through GetValueOrDefault.
        For Each row As DataRow In From deletedRow In screenFields.Grid.Data Where deletedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault Select deletedRow
          Dim processResult As ProcResult = RENNONOR.DataLayer.StockTarget.Delete(row.Field(Of Integer?)(StockTarget_List.Fields.STOCKTARGETID))
          If Not processResult.Success Then
            ' Validation failures are not logged. Other failures are logged before being shown on
            ' the row.
            If processResult.IsNotValidation Then MainForm.LogScreenProcResultError(processResult)
            ' The text and flag are set before ImportRow, so the copied row carries them into
            ' ErrorData and Refresh_Grid can display them.
            row.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, processResult.UserErrorMessage(Nothing, Nothing))
            row.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
            ' Clone copies only the table's structure, so ErrorData has the grid's columns and
            ' starts empty. If ErrorData already exists, new failures are appended to it.
            If screenFields.Grid.ErrorData Is Nothing Then screenFields.Grid.ErrorData = screenFields.Grid.Data.Clone
            screenFields.Grid.ErrorData.ImportRow(row)
            screenFields.Grid.ErrorCount += 1
          Else
            screenFields.Grid.SuccessCount += 1
          End If
        Next

      End If

      Return screenFields.Grid.IsSuccess

    End Function

  End Class

End Namespace
