' Loads data into the list screen's controls and checks its filters. RefreshMainFilters fills the
' location and region combo boxes from the data layer and keeps those results in
' FILTER_PANEL_DATA. It also resolves the client and product display names. Refresh_Grid fetches
' the combined list into GRID_DATA using the current filter values and merges any pending grid
' error rows before showing it. Every failed data-layer call is raised as a ScreenDataException
' for the configuration to handle, and Filters_IsValid decides both Filter button visibility and
' whether Configuration.Refresh shows content.
Imports QUAVIRA.Common.Extensions
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers

Namespace CombinedBrokingReport.List
Public Class DataBinder

#Region "Fields (state-related)"

  Private ReadOnly _cfg As Configuration

#End Region

#Region "Properties (state-related)"

  ''' <summary>
  ''' Read by Configuration.Refresh to force a reload of the filter lists; nothing in this class
  ''' sets it.
  ''' </summary>
  Public Property IsDirty As Boolean = False

#End Region

#Region "Methods (state-related)"

  Public Sub New(ByVal configuration As Configuration)
    Me._cfg = configuration
  End Sub

#End Region

#Region "Main"

#Region "Refresh"

  Public Sub RefreshMainFilters()
    With Me._cfg.Fields
      ' Events are suppressed so that filling and clearing the filter controls doesn't fire the
      ' TextChanged and SelectedValueChanged handlers the Controller wired. The Finally restores
      ' them even when a data call throws.
      WFSV.IsSuppressEvents = True
      Try

      '#### Clear filter fields
      If Not Me._cfg.IsInitialised Then
        ' Filters are cleared only on the first load after Initialise; later reloads keep the
        ' user's current selections.
        .ClientID = Nothing
        .ProductID = Nothing
        .LocationIDFilterComboBox.SelectedValue = Nothing
        .VintageFilterTextBox.Value = Nothing
        .FilterRegionIDFilterComboBox.SelectedValue = Nothing
      End If

      '#### Get the filter values
      FILTER_PANEL_DATA.LocationID_CACHEITEM = RENNONOR.DataLayer.Location_SimpleList.Get(False, False, False, True, False, True, False, False)
      If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM, False, False)
      .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONID, QUAVIRA.Common.DAL.Silos.Location_SimpleList.Fields.LOCATIONNAME)

      FILTER_PANEL_DATA.FilterRegionID_CACHEITEM = RENNONOR.DataLayer.Region_SimpleList.Get(Nothing, Nothing)
      If Not FILTER_PANEL_DATA.FilterRegionID_CACHEITEM.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.FilterRegionID_CACHEITEM, False, False)
      .FilterRegionIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterRegionID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.Region_SimpleList.Fields.REGIONID, QUAVIRA.Common.DAL.Silos.Region_SimpleList.Fields.REGIONNAME)

      'sets the search textbox values
      Call Me.ClientIDFilterSelector_SetDisplayValue()
      Call Me.ProductIDFilterSelector_SetDisplayValue()

      Finally
        WFSV.IsSuppressEvents = False
      End Try

      '#### Enable/disable buttons based on filter data and other stuff generally
      If Me._cfg.DataBinder.Filters_IsValid Then
        ' The Filter button is enabled only while the vintage value is within range and is hidden
        ' otherwise.
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      Else
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      End If

    End With
  End Sub

  ''' <summary>
  ''' Fetches grid rows for the current client, location, product, vintage and region filters. It
  ''' adds the status columns the grid expects, overlays error rows from Grid.ErrorData and
  ''' redisplays the grid.
  ''' </summary>
  Public Sub Refresh_Grid()
    With Me._cfg.Fields
      GRID_DATA.CACHEITEM = RENNONOR.DataLayer.BrokingStock_CombinedList.Get(.ClientID, .LocationIDFilterComboBox.SelectedValue, .ProductID, .VintageFilterTextBox.Value, .FilterRegionIDFilterComboBox.SelectedValue)
      If Not GRID_DATA.CACHEITEM.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(GRID_DATA.CACHEITEM, False, False)

      'set the grid as enabled.
      .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

      ' The five status columns added below have defaults that make plain fetched rows show as
      ' valid, not deleted, unchanged and error-free.
      Dim cachedTable As DataTable = GRID_DATA.CACHEITEM.Data

      '#### The view is expecting certain data fields. Add the ones not provided by the data layer.
      cachedTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
      cachedTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      cachedTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      cachedTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      cachedTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

      '#### Copy any error reports into the grid
      If .Grid.ErrorData IsNot Nothing Then
        '#### If we got an error report organise the errors and display them on the grid

        Dim saveErrors As New List(Of String)

        ' Error rows are copied by position through ItemArray, so ErrorData must share the cached
        ' table's column order, including the five added status columns.
        For Each errorRow As DataRow In .Grid.ErrorData.Rows

          Dim salesOrderLineID = errorRow.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)
          ' Error rows without a SalesOrderLineID are treated as new records and inserted at the
          ' top of the grid rather than matched.
          If salesOrderLineID Is Nothing Then
            '#### This is a new record, so just copy it
            Dim newDataRow As DataRow = cachedTable.NewRow
            newDataRow.ItemArray = errorRow.ItemArray
            cachedTable.Rows.InsertAt(newDataRow, 0)
          Else
            '#### Copy the receipt details to the grid, or if no corresponding grid row is found add it to the list for later processing
            Dim results = From row As DataRow In cachedTable.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName) = salesOrderLineID Select row

            ' An error row whose SalesOrderLineID no longer appears in the fetched data can't be
            ' shown, so its ID and error text are collected for one message after the loop.
            If Not results.Any() Then
              Dim errorText = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
              '#### We don't have a corresponding grid row, so warn the user later
              saveErrors.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.SalesOrderLineID.ColumnName, salesOrderLineID, ControlChars.NewLine, If(errorText.Substring(errorText.IndexOf("*")) & ControlChars.NewLine, "")))
            Else
              '#### Copy the transaction details onto the grid
              Dim destinationRow = cachedTable.Rows.IndexOf(results.ElementAtOrDefault(0))

              ' When several fetched rows share the ID, only the first one is overwritten.
              cachedTable.Rows(destinationRow).ItemArray = errorRow.ItemArray
            End If

          End If

        Next

        If saveErrors.Count > 0 Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", ControlChars.NewLine & ControlChars.NewLine, ControlChars.NewLine & ControlChars.NewLine, String.Join(ControlChars.NewLine, saveErrors.ToArray)), False)

        ' The error button column is visible only when at least one error row reached the grid.
        ' With 3 error rows of which 1 was unmatched, 3 > 1 shows it; with 2 rows both unmatched,
        ' 2 > 2 hides it.
        If .Grid.ErrorData.Rows.Count > saveErrors.Count Then
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Visible
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        End If

        ' Grid.IsDirty is True only when error rows were merged, and False after a plain fetch.
        .Grid.IsDirty = True
      Else
        '#### No error report - assume all records are OK
        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        .Grid.IsDirty = False
      End If

      '#### Display the grid
      .Grid.ErrorData = Nothing
      ' ErrorData was cleared just above so the next refresh doesn't merge the same errors again.
      .Grid.RefreshGrid(cachedTable, Nothing)
      .Grid.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

#End Region

#Region "Validate & Save"

  ''' <summary>
  ''' Only the vintage filter is checked, and an empty value passes. With a MinValue of 2000 and a
  ''' MaxValue of 2030, for example, 1999 fails the first test, 2031 fails the second, and 2015 or
  ''' Nothing returns True.
  ''' </summary>
  Public Function Filters_IsValid() As Boolean
    With Me._cfg.Fields

      '### check validity of vintage filter
      If .VintageFilterTextBox.Value IsNot Nothing AndAlso .VintageFilterTextBox.Value < .VintageFilterTextBox.MinValue Then
        Return False
      ElseIf .VintageFilterTextBox.Value IsNot Nothing AndAlso .VintageFilterTextBox.Value > .VintageFilterTextBox.MaxValue Then
        Return False
      End If

      Return True
    End With
  End Function

#End Region

#End Region

#Region "Client ID"
  'sets the search textbox value
  Public Sub ClientIDFilterSelector_SetDisplayValue()
    With Me._cfg.Fields
      ' Resolves the stored client ID to a name through a client search. The first row's
      ' CLIENTNAME is shown, and a missing ID or an empty result clears the display.
      If .ClientID IsNot Nothing Then
        Dim searchResult = RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, Nothing, False, False, False, False, Nothing)
        If Not searchResult.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(searchResult)
        Dim result As DataTable = searchResult.Data
        If IsNotEmpty(result) Then
          .ClientIDFilterSelector.Value = result.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString
        Else
          .ClientIDFilterSelector.Value = Nothing
        End If
      Else
        .ClientIDFilterSelector.Value = Nothing
      End If
    End With
  End Sub
#End Region

#Region "Product ID"
  'sets the search textbox value
  Public Sub ProductIDFilterSelector_SetDisplayValue()
    With Me._cfg.Fields
      ' Same lookup for products, showing PRODUCTFULLNAME from the first matching row.
      If .ProductID IsNot Nothing Then
        Dim searchResult = RENNONOR.DataLayer.Product_Search.Get(Nothing, False, .ProductID, Nothing, Nothing, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, False)
        If Not searchResult.Success Then Throw New QUAVIRA.Common.Structures.ScreenDataException(searchResult)
        Dim result As DataTable = searchResult.Data
        If IsNotEmpty(result) Then
          .ProductIDFilterSelector.Value = result.Rows(0).Field(Of String)(QUAVIRA.Common.DAL.Silos.Product_Search.Fields.PRODUCTFULLNAME).ToString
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
