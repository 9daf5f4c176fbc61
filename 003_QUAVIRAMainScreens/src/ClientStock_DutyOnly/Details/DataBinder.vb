Imports System.Linq
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Structures
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Settings

Namespace ClientStock_DutyOnly.Details
  ''' <summary>
  ''' Loads the sales order line and its duty details grid, and merges any pending grid error rows
  ''' into freshly fetched data.
  ''' </summary>
  Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

    ''' <summary>
    ''' Throws if the call fails or does not return exactly one row. Without a SalesOrderLineID the
    ''' cache is cleared and nothing is fetched.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields

        If .SalesOrderLineID.HasValue Then
          Dim result As QUAVIRA.Common.DAL.Framework.CacheItem = RENNONOR.DataLayer.SalesOrderLine.Get(Nothing, .SalesOrderLineID, False)
          If Not result.Success Then Throw New ScreenDataException(result)

          If Not result.IsSingleRow Then
            Throw New ScreenDataException(result, True)
          End If

          SCREENDATA.CacheItem = result
        Else
          SCREENDATA.CacheItem = Nothing
        End If

      End With
    End Sub

    ''' <summary>
    ''' The id comes from the spawn parameters only on the first run; later refreshes keep the
    ''' current id. Events stay suppressed while fields are set.
    ''' </summary>
    Public Sub RefreshControls()
      With _cfg.Fields
        WFSV.IsSuppressEvents = True
        Try

        If Not _cfg.IsInitialised Then
          .SalesOrderLineID = Nothing
          .SubtitleText = Nothing
          .SalesOrderLineID = _cfg.SpawnParameters.SalesOrderLineID
        End If

        LoadScreenData()
        ' Events are re-enabled before the early return.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Return
        End If

        ' Without an id the subtitle keeps its earlier value, which is Nothing on the first run.
        If (.SalesOrderLineID.HasValue) Then .SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(QUAVIRA.Common.DAL.Silos.SalesOrderLine.Fields.SUBTITLETEXT, True)

        Finally
        WFSV.IsSuppressEvents = False
        End Try
        IsDirty = False
      End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' Without an id the grid is hidden. Otherwise duty details are fetched, helper columns are
    ''' added, pending errors are merged and consumed, and the grid is bound.
    ''' </summary>
    Public Sub Refresh_Grid()
      With _cfg.Fields
        If (.SalesOrderLineID.HasValue) Then
          Grid_DATA.CacheItem = RENNONOR.DataLayer.BondedStockSaleDutyDetails.Get(.SalesOrderLineID)
          If Not (Grid_DATA.CacheItem.Success) Then Throw New ScreenDataException(Grid_DATA.CacheItem)

          .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Editable

          Dim gridData As DataTable = Grid_DATA.CacheItem.Data
          'Adding extra columns to support logic behind the grid functionality
          'Reference: Extra Columns Presence
          'Specify 'true / false' as default value of type boolean as with no default value vb.net will set False value to the cell.
          gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True}) 'Obsolete: to be removed in future
          gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) 'Obsolete: to be removed in future
          gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) 'Obsolete: to be removed in future

          ' Columns.Add fails on a duplicate name, so the fetched table must not already hold
          ' these columns. The defaults False and "" mean rows without a merged error show none.
          gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False}) 'A framework requirement to exist on grid source
          gridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""}) 'A framework requirement to exist on grid source

          ' Error rows are matched to fetched rows by ProductID. For example, an error row with
          ' ProductID 12 replaces fetched row 12. If no fetched row has 12, it is listed in the
          ' message. A row with no ProductID is inserted at the top.
          If (.Grid.ErrorData IsNot Nothing) Then
            '#Region "A REMOVAL/AMENDMENT MADE BY SOMEONE"
            Dim rowRemovalAdditionalInfo As List(Of String) = New List(Of String)
            For Each errorRow As DataRow In .Grid.ErrorData.Rows

              Dim gridRowID As Int32? = errorRow.Field(Of Int32?)(Fields.Grid_Columns.ProductID.ColumnName)

              'ALTER THE 'OLD' GRIDROW TO ERROR REFLECT STATE, VIA THE 'NEW' COPY OF THE GRID ROW
              If gridRowID.HasValue Then
                ' If several fetched rows share a ProductID, only the first is replaced.
                Dim uncopied = From row As DataRow In gridData.Rows Where row.Field(Of Int32?)(Fields.Grid_Columns.ProductID.ColumnName) = gridRowID Select row

                If uncopied.Any = False Then
                  Dim errorText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  rowRemovalAdditionalInfo.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.ProductID.ColumnName, gridRowID, vbNewLine, If(errorText.Substring(errorText.IndexOf("*")) & vbNewLine, "")))
                Else
                  'The 'old' grid row value is replaced by the 'new' one along with any obvious column changes affected the 'old' grid row
                  Dim index As Integer = gridData.Rows.IndexOf(uncopied(0))
                  ' Copies every value, so ErrorData must have the same column layout as gridData,
                  ' including the added columns.
                  gridData.Rows(index).ItemArray = errorRow.ItemArray
                End If
              Else
                'INFO: SUPERSEDED scenario - usually that happens when user commits a blank record which turns out to be an invalid record
                'The 'new' record can not be mapped to any 'old' grid row, So a new row will be inserted at the top of the old grid.
                Dim request As DataRow = gridData.NewRow
                request.ItemArray = errorRow.ItemArray
                gridData.Rows.InsertAt(request, 0)
              End If

            Next

            'A row could be removed (or a new one could be added) potentially since ICAN validation was performed, or even the previous error check was performed
            If rowRemovalAdditionalInfo.Count > 0 Then
              MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}",
                  vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, rowRemovalAdditionalInfo.ToArray)), False)
            End If

            ' For example, 3 error rows with 1 unmatched gives 3 > 1, so the error button column
            ' shows read-only. If all are unmatched, it is hidden. Rows without a ProductID count
            ' as shown.
            If (.Grid.ErrorData.Rows.Count > rowRemovalAdditionalInfo.Count) Then
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            Else
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            End If

            'Grid state updated
            .Grid.IsDirty = True

            '#End Region
          Else
            'Hide the button when there is no errors
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden

            'Maintain the grid current state
            .Grid.IsDirty = False
          End If

          ' ErrorData is consumed here. Grid.IsDirty stays True after a merge, so the next
          ' RefreshGrids_MainTab reloads instead of skipping.
          .Grid.ErrorData = Nothing

          .Grid.RefreshGrid(gridData, Nothing)
          .Grid.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
        Else
          .Grid.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
        End If

        ' Applies whichever design permission either branch set.
        .Grid.ControlPermissions.ApplyPermissionType()
      End With
    End Sub


    Public Function GetScreenSubTitle() As String
      Return _cfg.Fields.SubtitleText
    End Function

  End Class

End Namespace
