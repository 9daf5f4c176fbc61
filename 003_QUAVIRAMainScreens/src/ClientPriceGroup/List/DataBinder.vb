Option Explicit On
Option Strict On

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.GeneralHelpers
Imports QUAVIRA.Common.Structures

Namespace ClientPriceGroup.List
  Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration
    End Sub

    Public Sub Refresh_Grid()
      With _cfg.Fields
        Grid_DATA.CacheItem = RENNONOR.DataLayer.ClientPriceGroup.Get(.ClientID, .ClientPriceGroupIDFilterComboBox.SelectedValue)

        If Not Grid_DATA.CacheItem.Success Then
          Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
        End If

        .Grid.ControlPermissions.RuntimePermissionType = PermissionType.View

        Dim dt As DataTable = Grid_DATA.CacheItem.Data

        ' The child list uses the same client and price group filters, so it matches the parent
        ' rows.
        Grid_DATA.ChildCacheItem = RENNONOR.DataLayer.Client_List.Get(Nothing, Nothing, .ClientID, .ClientPriceGroupIDFilterComboBox.SelectedValue, Nothing, False, False, Nothing, False, False, False, False)

        If Not Grid_DATA.ChildCacheItem.Success Then
          Throw New ScreenDataException(Grid_DATA.ChildCacheItem, False, False)
        End If

        Dim dtChild As DataTable = Grid_DATA.ChildCacheItem.Data


        'add special columns for Data Errors & Warnings & edit control
        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        ' These columns must exist before the error rows are merged, because ItemArray is copied
        ' column by column. The defaults mark freshly loaded rows as valid, unchanged and error
        ' free.
        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

        If .Grid.ErrorData IsNot Nothing Then
          Dim InvalidRows As New List(Of String)
          For Each row As DataRow In .Grid.ErrorData.Rows
            ' A null key marks a row that was never saved. It is inserted as new rather than
            ' matched to an existing row.
            Dim keyID As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.ClientPriceGroupID.ColumnName)

            If keyID.HasValue Then
              'Apply the error info to the existing row's data
              Dim updatedRows = From tmpRow In dt.Rows.Cast(Of DataRow)() Where tmpRow.Field(Of Integer?)(Fields.Grid_Columns.ClientPriceGroupID.ColumnName) = keyID.Value

              Dim rowsToUpdate = From dtRow In updatedRows Select dtRow

              If Not rowsToUpdate.Any() Then
                'Record an error if the key for the row is not in the current grid
                Dim errorText As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                ' Each unmatched row is listed as "ClientPriceGroupID: 12" with its error text on
                ' the next line, taken from the first "*" onwards.
                InvalidRows.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.ClientPriceGroupID.ColumnName, keyID, vbCrLf, errorText.Substring(errorText.IndexOf("*")) + vbCrLf))
              Else
                ' The whole matched row is overwritten with the error row's values, so the user's
                ' unsaved edits and error flags replace the reloaded server values.
                dt.Rows(dt.Rows.IndexOf(rowsToUpdate(0))).ItemArray = row.ItemArray
              End If
            Else
              'Insert a new row at the top of the data
              Dim nrow = dt.NewRow()
              nrow.ItemArray = row.ItemArray
              ' Unsaved new rows go to the top so the user sees them first.
              dt.Rows.InsertAt(nrow, 0)
            End If

          Next
          'Display error message about any invalid rows that had error data
          If InvalidRows.Count > 0 Then
            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, InvalidRows.ToArray)), False)
          End If
          'Show the Edit button on the grid if there is error information available
          If .Grid.ErrorData.Rows.Count > InvalidRows.Count Then
            ' The Edit button is shown only when at least one error row found a place in the grid.
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Edit
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
          End If
          'Since there are update error rows, the grid is considered dirty, so set the dirty flag
          .Grid.IsDirty = True
        Else
          'Don't show a column containing an Edit button on the grid
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
          'The grid may no longer be dirty since all of the bad rows should have been fixed in the error process screen
          .Grid.IsDirty = False
        End If

        'Bind the data to the grid - note that the error data is added/updated into the dt datatable
        .Grid.ErrorData = Nothing
        ' The error rows already live in dt, and ErrorData is cleared just above, so a later
        ' refresh will not merge the same errors twice.
        .Grid.RefreshGrid(dt, dtChild)
        .Grid.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Sub RefreshMainFilters()
      With _cfg.Fields
        ' Events are suppressed so that setting the combo box and selector values here does not
        ' fire their change handlers.
        Settings.WFSV.IsSuppressEvents = True
        Try

        ' On first load both filters start empty.
        If Not _cfg.IsInitialised Then
          .ClientPriceGroupIDFilterComboBox.SelectedValue = Nothing
          .ClientID = Nothing
        End If

        FILTER_PANEL_DATA.ClientPriceGroupID_CACHEITEM = RENNONOR.DataLayer.ClientPriceGroup.Get(Nothing, Nothing)

        If Not FILTER_PANEL_DATA.ClientPriceGroupID_CACHEITEM.Success Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.ClientPriceGroupID_CACHEITEM, False, False)
        End If

        .ClientPriceGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientPriceGroupID_CACHEITEM.Data, Common.DAL.Silos.ClientPriceGroup.Fields.CLIENTPRICEGROUPID, Common.DAL.Silos.ClientPriceGroup.Fields.CLIENTPRICEGROUPNAME)

        'Initialise the ClientID selector
        ClientIDFilterSelector_SetDisplayValue()

        Finally
          Settings.WFSV.IsSuppressEvents = False
        End Try

        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
        End If
      End With
    End Sub

    Public Function Filters_IsValid() As Boolean
      With _cfg.Fields

        ' Every filter combination, including none, is accepted, so the filter button is always
        ' shown.
        Return True
      End With
    End Function

    Public Sub ClientIDFilterSelector_SetDisplayValue()
      With _cfg.Fields
        If .ClientID IsNot Nothing Then
          Dim searchResult = DirectCast(RENNONOR.DataLayer.Client_Search.Get(Nothing, .ClientID, Nothing, False, False, False, False, Nothing), Global.QUAVIRA.Common.DAL.Framework.CacheItem)
          If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
          Dim dt As DataTable = searchResult.Data

          If IsNotEmpty(dt) Then
            ' Only the first matching row's client name is displayed.
            .ClientIDFilterSelector.Value = dt.Rows(0).Field(Of String)(Common.DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString()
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
