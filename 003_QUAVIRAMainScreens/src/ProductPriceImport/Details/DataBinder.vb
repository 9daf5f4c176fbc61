' Loads the product price import's valid and invalid rows into two grids and resets the screen's
' count fields. Each grid refresh fetches fresh data, adds bookkeeping columns, merges back rows
' left in the grid's ErrorData by a failed save, and then rebinds the grid. _cfg holds the
' configuration, and its Fields object is shared by all the methods here. A data failure throws
' before the grid or its ErrorData is touched, so the previous state survives for a retry.
Namespace ProductPriceImport.Details

Public Class DataBinder

#Region "Class variables"

    ''' <summary>
    ''' Source of Fields and IsInitialised; every method here reads or writes through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared by RefreshControls and never set to True in this class.
    ''' </summary>
    Public Property IsDirty As Boolean = False

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Only stores the configuration; no field or grid is touched here.
    ''' </summary>
    Sub New(ByVal configuration As Configuration)

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''''''''''''''''''''''''''' WARNING: DO NOT use this constructor to ''''''''''''''''''
        ''' set values of data binds before the "IsInitialised" shared variable is set. '''''''
        ''''''''''''
        '''''''''''' The IsInitialised variable is triggered on the first call to the Control
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        _cfg = configuration

    End Sub

#End Region

#Region "Form Control: Refresh"

    Public Sub RefreshControls()

        With _cfg.Fields

            ' Events are switched off while fields are reset, and switched back on after; this is
            ' a shared setting, so it affects every control for that span.
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True

            ' The counts are blanked only before initialisation; after that, existing values are
            ' left as they are.
            If Not _cfg.IsInitialised Then
                .INVALIDROWSCOUNT = Nothing
                .VALIDROWSCOUNT = Nothing
            End If

            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

        End With

        Me.IsDirty = False

    End Sub

    Public Sub SetControlInitialValues()

    End Sub

#End Region

#Region "Grid: Refresh ProductPrice_ValidImport"

    ''' <summary>
    ''' Rebuilds the valid-import grid from the data layer, re-applying any unsaved or failed rows
    ''' kept in ErrorData from the last save attempt.
    ''' </summary>
    Public Sub Refresh_ProductPrice_ValidImportGrid()

        With _cfg.Fields

            'Get the data
            ProductPrice_ValidImportGrid_DATA.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_validImport.Get()

            'If the database connection and data retrieval was unsuccessful
            If Not ProductPrice_ValidImportGrid_DATA.CacheItem.Success Then
                ' Thrown before ErrorData is cleared, so the unsaved rows are still there for the
                ' next refresh.
                Throw New QUAVIRA.Common.Structures.ScreenDataException(ProductPrice_ValidImportGrid_DATA.CacheItem, False, False)
            End If

            ' Only the runtime permission is set here; it takes effect when ApplyPermissionType
            ' runs at the end of the method.
            .ProductPrice_ValidImportGrid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Visible

            'Get the data
            Dim _dt As DataTable = ProductPrice_ValidImportGrid_DATA.CacheItem.Data

            'Add the required columns
            _dt.Columns.Add(New DataColumn(Fields.ProductPrice_ValidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            ' With ISVALID above, new rows default to valid, not deleted, unchanged, unflagged and
            ' with empty error text; ItemArray copies below map by position, so ErrorData must
            ' have these columns in the same order.
            _dt.Columns.Add(New DataColumn(Fields.ProductPrice_ValidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            _dt.Columns.Add(New DataColumn(Fields.ProductPrice_ValidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            _dt.Columns.Add(New DataColumn(Fields.ProductPrice_ValidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            _dt.Columns.Add(New DataColumn(Fields.ProductPrice_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' ErrorData is non-null only after a save reported row errors.
            If .ProductPrice_ValidImportGrid.ErrorData IsNot Nothing Then
                Dim _errorRowsRemoved As New List(Of String)

                For Each row As DataRow In .ProductPrice_ValidImportGrid.ErrorData.Rows

                    ' Read as nullable so a row never saved (null ID) takes the insert branch
                    ' below.
                    Dim productPriceID = row.Field(Of Integer?)(Fields.ProductPrice_ValidImportGrid_Columns.ProductPriceID.ColumnName)

                    'If the row had been "saved", search grid for it - note: ".ErrorData.Rows" are rows which were either
                    'added (without having been saved) or saved (without having been ".AcceptChanges()").

                    If productPriceID IsNot Nothing Then

                        Dim matchingSavedRow = From r As DataRow In _dt.Rows
                                               Where r.Field(Of Integer?)(Fields.ProductPrice_ValidImportGrid_Columns.ProductPriceID.ColumnName) = productPriceID
                                               Select r

                        ' The saved row is gone from the fresh data, so it is reported instead of
                        ' shown. For ID 42 with error text "Bad value *price missing", the entry
                        ' is the ID column name, ": 42", a line break, then "*price missing" and a
                        ' line break.
                        If matchingSavedRow.Any = False Then
                            Dim errorText = row.Field(Of String)(Fields.ProductPrice_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            _errorRowsRemoved.Add(
                            $"{Fields.ProductPrice_ValidImportGrid_Columns.ProductPriceID.ColumnName}: {productPriceID}{vbCrLf}{If(errorText.Substring(errorText.IndexOf("*")) & vbCrLf, "")}"
                            )
                        Else
                            ' If duplicate IDs exist, only the first match is overwritten.
                            Dim idx = _dt.Rows.IndexOf(matchingSavedRow(0))
                            ' Replaces the fresh database values with the failed row's values,
                            ' including its error flag and text.
                            _dt.Rows(idx).ItemArray = row.ItemArray
                        End If

                    Else

                        'Add the row back to the dataTable
                        Dim newRow As DataRow = _dt.NewRow()
                        newRow.ItemArray = row.ItemArray

                        ' Each unsaved row goes to index 0, so two such rows A then B end up as B,
                        ' A at the top.
                        _dt.Rows.InsertAt(newRow, 0)

                    End If

                Next
                ' One message lists all unmatched rows rather than one box per row.
                If _errorRowsRemoved.Count > 0 Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, _errorRowsRemoved.ToArray)}", False)
                End If
                ' For example, 3 error rows with 1 unmatched gives 3 > 1, so the button column is
                ' Hidden; 2 error rows both unmatched gives ReadOnly.
                If .ProductPrice_ValidImportGrid.ErrorData.Rows.Count > _errorRowsRemoved.Count Then
                    Fields.ProductPrice_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                Else
                    Fields.ProductPrice_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                End If
                ' Marked dirty because the grid now holds values that differ from the database.
                .ProductPrice_ValidImportGrid.IsDirty = True
            Else
                Fields.ProductPrice_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                .ProductPrice_ValidImportGrid.IsDirty = False
            End If
            ' Cleared so that the next refresh does not merge the same error rows again.
            .ProductPrice_ValidImportGrid.ErrorData = Nothing

            ' The grid is bound only after all merging, so it sees the final table.
            .ProductPrice_ValidImportGrid.RefreshGrid(_dt, Nothing)

            .ProductPrice_ValidImportGrid.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

#End Region

#Region "Grid: Refresh ProductPrice_InvalidImport"

    ''' <summary>
    ''' Same steps as the valid grid, using the invalid-import data layer call, grid and column
    ''' definitions.
    ''' </summary>
    Public Sub Refresh_ProductPrice_InvalidImportGrid()

        With _cfg.Fields

            'Get the data
            ProductPrice_InvalidImportGrid_DATA.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductPrice_InvalidImport.Get()

            'If the database connection and data retrieval was unsuccessful
            If Not ProductPrice_InvalidImportGrid_DATA.CacheItem.Success Then
                ' Leaves the current grid and its ErrorData untouched on failure.
                Throw New QUAVIRA.Common.Structures.ScreenDataException(ProductPrice_InvalidImportGrid_DATA.CacheItem, False, False)
            End If

            .ProductPrice_InvalidImportGrid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Visible

            'Get the data
            Dim _dt As DataTable = ProductPrice_InvalidImportGrid_DATA.CacheItem.Data

            'Add the required columns
            _dt.Columns.Add(New DataColumn(Fields.ProductPrice_InvalidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            _dt.Columns.Add(New DataColumn(Fields.ProductPrice_InvalidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            _dt.Columns.Add(New DataColumn(Fields.ProductPrice_InvalidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            _dt.Columns.Add(New DataColumn(Fields.ProductPrice_InvalidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            _dt.Columns.Add(New DataColumn(Fields.ProductPrice_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' Merge of rows from a failed save, as in the valid grid.
            If .ProductPrice_InvalidImportGrid.ErrorData IsNot Nothing Then
                Dim _errorRowsRemoved As New List(Of String)

                For Each row As DataRow In .ProductPrice_InvalidImportGrid.ErrorData.Rows

                    Dim productPriceID = row.Field(Of Integer?)(Fields.ProductPrice_InvalidImportGrid_Columns.ProductPriceID.ColumnName)

                    'If the row had been "saved", search grid for it - note: ".ErrorData.Rows" are rows which were either
                    'added (without having been saved) or saved (without having been ".AcceptChanges()").

                    If productPriceID IsNot Nothing Then

                        Dim matchingSavedRow = From r As DataRow In _dt.Rows
                                               Where r.Field(Of Integer?)(Fields.ProductPrice_InvalidImportGrid_Columns.ProductPriceID.ColumnName) = productPriceID
                                               Select r

                        ' The unmatched ID is collected for the single message below instead of
                        ' being re-added.
                        If matchingSavedRow.Any = False Then
                            Dim errorText = row.Field(Of String)(Fields.ProductPrice_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            _errorRowsRemoved.Add(
                            $"{Fields.ProductPrice_InvalidImportGrid_Columns.ProductPriceID.ColumnName}: {productPriceID}{vbCrLf}{If(errorText.Substring(errorText.IndexOf("*")) & vbCrLf, "")}"
                            )
                        Else
                            Dim idx = _dt.Rows.IndexOf(matchingSavedRow(0))
                            ' Values are copied by position onto the matching fresh row.
                            _dt.Rows(idx).ItemArray = row.ItemArray
                        End If

                    Else

                        'Add the row back to the dataTable
                        Dim newRow As DataRow = _dt.NewRow()
                        newRow.ItemArray = row.ItemArray

                        ' Rows without an ID are placed at the top in reverse order of ErrorData.
                        _dt.Rows.InsertAt(newRow, 0)

                    End If

                Next
                If _errorRowsRemoved.Count > 0 Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, _errorRowsRemoved.ToArray)}", False)
                End If
                ' Hidden when at least one error row made it onto the grid, otherwise ReadOnly.
                If .ProductPrice_InvalidImportGrid.ErrorData.Rows.Count > _errorRowsRemoved.Count Then
                    Fields.ProductPrice_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                Else
                    Fields.ProductPrice_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                End If
                .ProductPrice_InvalidImportGrid.IsDirty = True
            Else
                Fields.ProductPrice_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                .ProductPrice_InvalidImportGrid.IsDirty = False
            End If
            ' Cleared after merging, so only one refresh consumes each set of save errors.
            .ProductPrice_InvalidImportGrid.ErrorData = Nothing

            .ProductPrice_InvalidImportGrid.RefreshGrid(_dt, Nothing)

            ' Applies the Visible runtime permission set earlier in the method.
            .ProductPrice_InvalidImportGrid.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

#End Region

End Class

End Namespace
