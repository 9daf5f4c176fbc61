' Loads the title list into the grid and writes its changes back through the data layer.
' Refresh_Grid fetches a fresh cache item and adds the helper columns the business logic reads. It
' also merges in any rows that failed the last save, so their errors stay visible. Grid_Save sends
' deletes, then edits, and Grid_SaveResult counts each result and copies failed rows into the
' grid's ErrorData, which the next Refresh_Grid consumes and clears. IsDirty is read by the
' business logic when deciding whether the screen is modal.
Option Strict On
Option Explicit On
Option Infer Off

Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Layout
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.Structures

Namespace Title.List
Public Class DataBinder
#Region "Variable Declarations"

  ''' <summary>
  ''' Set once in the constructor; all grid access goes through its Fields.
  ''' </summary>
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
    'Bind Title Grid Data
    Grid_DATA.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Title.Get()
		' A failed fetch throws ScreenDataException, leaving the abort decision to the caller's
		' error handling.
		If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
		screenFields.Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Full
		Dim gridData As DataTable = Grid_DATA.CacheItem.Data
		With gridData

			' Added before the merge so the fresh table carries the same extra columns as the
			' error rows, whose ItemArrays are copied whole. New rows start valid, not deleted,
			' unchanged and without errors.
			.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
      .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

			If screenFields.Grid.ErrorData IsNot Nothing Then
        'Refresh to get latest version of erroneous records
        Dim missingRows As List(Of String) = New List(Of String)
        ' Error rows without a TitleID were added in the grid and never saved, so they are
        ' inserted at the top. Rows with an ID replace their freshly loaded counterpart entirely,
        ' keeping the user's edits and the error text.
        For Each errorRow As Data.DataRow In screenFields.Grid.ErrorData.Rows
          'Check each row in error data
          'Get row id
          Dim rowID As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.TitleID.ColumnName)
          'Check to see if this is a dynamically added row (which would not have an ID assigned)
          If rowID Is Nothing Then
            'Add dynamic row
            Dim newRow As Data.DataRow = .NewRow
            newRow.ItemArray = errorRow.ItemArray
						.Rows.InsertAt(newRow, 0)
					Else
            'Get the related row in the main grid by searching for the ID and get the index number of the found row
            Dim row As Data.DataRow = (From d As Data.DataRow In .AsEnumerable() Where Nullable.Equals(d.Field(Of Integer?)(Fields.Grid_Columns.TitleID.ColumnName), rowID) Select d).FirstOrDefault()
            'Check to see if the related row was found in the main Grid DataTable
            If row Is Nothing Then
              'Could not find the related row ID on the main grid (which typically suggests that it has since been deleted or is stale and needs refreshing)
              Dim errorText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
              ' Each entry lists the ID followed by the error text from its first asterisk onward.
              missingRows.Add($"{Fields.Grid_Columns.TitleID.ColumnName}: {rowID}{vbNewLine}{errorText.Substring(errorText.IndexOf("*")) & vbNewLine}")
						Else
              .Rows(.Rows.IndexOf(row)).ItemArray = errorRow.ItemArray
            End If
          End If
        Next
        If missingRows.Count > 0 Then
          MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, missingRows.ToArray())}", False)
        End If
        ' The error button column is made read-only if at least one error row reached the grid;
        ' for example, 3 error rows with 3 missing gives Hide.
        If screenFields.Grid.ErrorData.Rows.Count > missingRows.Count Then
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
				Else
					Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hide
				End If
				' While errors are shown, inserting is blocked and the grid stays dirty, which
				' keeps the screen modal until the user saves again or cancels.
				screenFields.Grid.IsInsertable = False
        screenFields.Grid.IsDirty = True
      Else
        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hide
				screenFields.Grid.IsInsertable = True
        screenFields.Grid.IsDirty = False
      End If
    End With
    ' Cleared after the merge so the same errors are not merged a second time.
    screenFields.Grid.ErrorData = Nothing
    screenFields.Grid.RefreshGrid(gridData, Nothing)
    screenFields.Grid.ControlPermissions.ApplyPermissionType()
  End Sub

  ''' <summary>
  ''' A clean grid returns its existing IsSuccess without calling the data layer. Otherwise counts
  ''' are reset first, so SuccessCount and ErrorCount describe this save only.
  ''' </summary>
  Public Function Grid_Save() As Boolean
    Dim f As Fields = _cfg.Fields
    If Not f.Grid.IsDirty Then Return f.Grid.IsSuccess
    f.Grid.ResetCounts()
    ' Deletes run before edits; a deleted row is not saved.
    For Each row As DataRow In f.Grid.Data.Rows
      ' A null COLUMN_ISDELETED counts as not deleted.
      If Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault Then Continue For
      Grid_SaveResult(f, row, QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Title.Delete(row.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.Title.Fields.TITLEID)))
    Next
    For Each row As DataRow In f.Grid.Data.Rows
      ' Deleted rows are skipped here, as are rows whose COLUMN_HASCHANGED is not true, so
      ' unchanged rows are never sent.
      If row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault OrElse Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName).GetValueOrDefault Then Continue For
      Grid_SaveResult(f, row, QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Title.Save(row.Field(Of Integer?)(QUAVIRA.Common.DAL.Silos.Title.Fields.TITLEID), row.Field(Of String)(QUAVIRA.Common.DAL.Silos.Title.Fields.TITLENAME)))
    Next
    Return f.Grid.IsSuccess
  End Function

  Private Sub Grid_SaveResult(f As Fields, row As DataRow, result As QUAVIRA.Common.DAL.Framework.ProcResult)
    If result.Success Then
      f.Grid.SuccessCount += 1
      Return
    End If
    ' Only non-validation failures are logged; validation failures reach the user solely through
    ' the row's error text.
    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "Title.List.DataBinder", "Grid_Save")
    row.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
    row.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
    ' The first failure creates ErrorData as an empty copy of the grid table's schema, and each
    ' failure imports its row so Refresh_Grid can restore it.
    If f.Grid.ErrorData Is Nothing Then f.Grid.ErrorData = f.Grid.Data.Clone
    f.Grid.ErrorData.ImportRow(row)
    f.Grid.ErrorCount += 1
  End Sub

#End Region

End Class
End Namespace
