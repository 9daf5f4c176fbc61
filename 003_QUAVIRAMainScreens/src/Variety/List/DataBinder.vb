Option Strict On
Option Explicit On
Option Infer Off

Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Layout
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Structures

Namespace Variety.List
Public Class DataBinder
#Region "Variable Declarations"

  Private ReadOnly _cfg As Configuration

  Public Property IsDirty As Boolean = False

#End Region

#Region "Constructors"

  Public Sub New(configuration As Configuration)
		_cfg = configuration
  End Sub

#End Region

#Region "Bind Methods"

  Public Sub Refresh_Grid()
    Dim screenFields As Fields = _cfg.Fields
    'Bind Variety Grid Data
    Grid_DATA.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Variety.Get(screenFields.DBSearchTextFilterTextBox.Value)
		If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
		screenFields.Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Full
		Dim gridData As DataTable = Grid_DATA.CacheItem.Data
		With gridData

			' These columns must be added before the error rows are merged. ItemArray copies
			' values by position, and ErrorData was cloned from a grid table that already had
			' them.
			.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
      .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

			If screenFields.Grid.ErrorData IsNot Nothing Then
        'Refresh to get latest version of erroneous records
        Dim missingRows As List(Of String) = New List(Of String)
        For Each errorRow As Data.DataRow In screenFields.Grid.ErrorData.Rows
          'Check each row in error data
          'Get row id
          Dim rowID As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.VarietyID.ColumnName)
          'Check to see if this is a dynamically added row (which would not have an ID assigned)
          If rowID Is Nothing Then
            'Add dynamic row
            Dim newRow As Data.DataRow = .NewRow
            ' A row with no ID was added on screen and never stored, so it is re-created from the
            ' error copy.
            newRow.ItemArray = errorRow.ItemArray
						' Inserting at index 0 puts these unsaved rows at the top of the grid.
						.Rows.InsertAt(newRow, 0)
					Else
            'Get the related row in the main grid by searching for the ID and get the index number of the found row
            Dim row As Data.DataRow = (From d As Data.DataRow In .AsEnumerable() Where Nullable.Equals(d.Field(Of Integer?)(Fields.Grid_Columns.VarietyID.ColumnName), rowID) Select d).FirstOrDefault()
            'Check to see if the related row was found in the main Grid DataTable
            If row Is Nothing Then
              'Could not find the related row ID on the main grid (which typically suggests that it has since been deleted or is stale and needs refreshing)
              Dim errorText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
              ' Only the error text from the first "*" onward is listed. Text with no "*" gives
              ' IndexOf -1, and Substring then throws.
              missingRows.Add($"{Fields.Grid_Columns.VarietyID.ColumnName}: {rowID}{vbNewLine}{errorText.Substring(errorText.IndexOf("*")) & vbNewLine}")
						Else
              ' Overwrites the freshly loaded values with the failed edit, including its error
              ' flag and text, so the user sees what they tried to save.
              .Rows(.Rows.IndexOf(row)).ItemArray = errorRow.ItemArray
            End If
          End If
        Next
        If missingRows.Count > 0 Then
          MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, missingRows.ToArray())}", False)
        End If
        ' The error button is hidden only when every error row was missing. For example, 3 error
        ' rows with 3 missing hides it, and 3 with 1 missing shows it read-only.
        If screenFields.Grid.ErrorData.Rows.Count > missingRows.Count Then
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
				Else
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hide
				End If
				' While failed rows are shown, inserts are blocked. The grid stays dirty so the
				' next save retries them.
				screenFields.Grid.IsInsertable = False
        screenFields.Grid.IsDirty = True
      Else
        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hide
				screenFields.Grid.IsInsertable = True
        screenFields.Grid.IsDirty = False
      End If
    End With
    ' Clearing this makes the error rows show only once. Grid_Save builds it again on the next
    ' failure.
    screenFields.Grid.ErrorData = Nothing
    ' The parent column lists every variety, whatever the search text.
    Dim varieties As QUAVIRA.Common.DAL.Framework.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Variety.Get(Nothing)
    If Not varieties.Success Then Throw New ScreenDataException(varieties, False, False)
    screenFields.Grid.SetComboData(Fields.Grid_Columns.ParentVarietyID, varieties.Data)
    screenFields.Grid.RefreshGrid(gridData, Nothing)
    screenFields.Grid.ControlPermissions.ApplyPermissionType()
  End Sub

  Public Sub RefreshMainFilters()
    Dim screenFields As Fields = _cfg.Fields
    CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
    If Not _cfg.IsInitialised Then
      screenFields.DBSearchTextFilterTextBox.Value = Nothing
    End If
    CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
    ' The search text is the only filter and any text is valid, so Filter is always offered.
    screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
  End Sub

  Public Function Filters_IsValid() As Boolean
    Return True
  End Function

  Public Function Grid_Save() As Boolean
    Dim screenFields As Fields = _cfg.Fields
    If screenFields.Grid.IsDirty Then
      ' Counts are reset so that IsSuccess reflects only this save.
      screenFields.Grid.ResetCounts()
      'Perform "Delete" process on deleted rows first
      For Each deletedRow As Data.DataRow In From d As Data.DataRow In screenFields.Grid.Data Where d.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = True Select d
        'Send to middle tier
        Dim procResult As QUAVIRA.Common.DAL.Framework.ProcResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Variety.Delete(deletedRow.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.Variety.Fields.VARIETYID))
        'Perform Error Handling and Cache messages, tag rows and increment error count, or increment success count accordingly
        If procResult.Success = False Then
          'Log the error
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Variety\Variety.List\DataBinder.vb", "Grid_Save")
          ' The error text and flag are set before ImportRow so that the stored copy carries them.
          deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage(Nothing, Nothing))
          deletedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
          If screenFields.Grid.ErrorData Is Nothing Then
            ' The table is created on the first failure as an empty copy of the grid's columns. It
            ' stays Nothing when every call succeeds, which sends Refresh_Grid down the no-error
            ' branch.
            screenFields.Grid.ErrorData = screenFields.Grid.Data.Clone
          End If
          screenFields.Grid.ErrorData.ImportRow(deletedRow)
          screenFields.Grid.ErrorCount += 1
        Else
          screenFields.Grid.SuccessCount += 1
        End If
      Next
      'Perform "Save" process on all added or updated rows
      For Each changedRow As Data.DataRow In From d As Data.DataRow In screenFields.Grid.Data Where d.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso d.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) <> True Select d
        'Send to middle tier
				Dim procResult As QUAVIRA.Common.DAL.Framework.ProcResult = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Variety.Save(changedRow.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.Variety.Fields.PARENTVARIETYID), changedRow.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.Variety.Fields.VARIETYID), changedRow.Field(Of String)(QUAVIRA.Common.DAL.Silos.Variety.Fields.VARIETYNAME))
				'Perform Error Handling and Cache messages, tag rows and increment error count, or increment success count accordingly
				If procResult.Success = False Then
					'Log the error
					If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\QUAVIRA\QUAVIRA.Main\Screens\Gen\Variety\Variety.List\DataBinder.vb", "Grid_Save")
					changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage(Nothing, Nothing))
					changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
					If screenFields.Grid.ErrorData Is Nothing Then
						' Shares the same ErrorData as failed deletes, so one table holds both
						' kinds of failure.
						screenFields.Grid.ErrorData = screenFields.Grid.Data.Clone
					End If
					screenFields.Grid.ErrorData.ImportRow(changedRow)
          screenFields.Grid.ErrorCount += 1
				Else
          screenFields.Grid.SuccessCount += 1
        End If
      Next
    End If
    Return screenFields.Grid.IsSuccess
  End Function

#End Region

End Class
End Namespace
