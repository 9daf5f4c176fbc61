Imports System.Linq
Imports CloudStreet.WinForms.Extensions
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Security

Namespace ProductCategory.List

    Public Class DataBinder
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal configuration As Configuration)
            IsDirty = False
            _cfg = configuration
        End Sub

        Public Property IsDirty As Boolean

        Public Sub Refresh_Grid()
            With _cfg.Fields
                RefreshGridCombos_Grid()
                RefreshGridCombos_Grid()  '2nd time required to ensure maxoccurs combo rows have been created before updating map combos.

                ' The filter may be Nothing, for example on first load, and is passed to Get as
                ' is.
                Grid_DATA.CacheItem = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.Get(Nothing, .ProductTypeIDFilterComboBox.SelectedValue)

                ' Throwing here, before ErrorData is cleared, keeps any pending row errors for the
                ' next refresh.
                If Not Grid_DATA.CacheItem.Success Then
                    Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
                End If

                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.ModalPermission

                Dim data As DataTable = Grid_DATA.CacheItem.Data

                ' These helper columns must exist before error rows are merged, because error rows
                ' are cloned from grid data that already has them, and the ItemArray copies below
                ' rely on both tables having the same column layout. Loaded rows start valid, not
                ' deleted, unchanged, unflagged, with empty error text.
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, System.Type.GetType("System.Boolean")) With {.DefaultValue = True})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, System.Type.GetType("System.Boolean")) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, System.Type.GetType("System.Boolean")) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, System.Type.GetType("System.Boolean")) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, System.Type.GetType("System.String")) With {.DefaultValue = ""})

                If .Grid.ErrorData IsNot Nothing Then
                    'We'll need to move any previous grid row errors to the grid
                    Dim errAffectedRows As New Generic.List(Of String)

                    For Each errDataRow As DataRow In .Grid.ErrorData.Rows
                        Dim matchValue As Int32? = errDataRow.Field(Of Int32?)(Fields.Grid_Columns.ProductCategoryID.ColumnName)
                        If matchValue.HasValue Then
                            Dim matchRows = From row As DataRow In data.Rows Where row.Field(Of Int32?)(Fields.Grid_Columns.ProductCategoryID.ColumnName) = matchValue
                            If Not matchRows.Any Then
                                'Cannot find any rows matching the current flag we are trying to match
                                Dim errorText As String = errDataRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Each entry names the ID column and the category ID, followed by
                                ' the error text.
                                errAffectedRows.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.ProductCategoryID.ColumnName, matchValue, vbNewLine, If(errorText.Substring(errorText.IndexOf("*")) & vbNewLine, "")))
                            Else
                                'Copy row errors to 1st element of matchRows 
                                data.Rows(data.Rows.IndexOf(matchRows(0))).ItemArray = errDataRow.ItemArray
                            End If
                        Else
                            ' A row with no ProductCategoryID has never been saved, so there is
                            ' nothing to match. It is added at the top, and because each one goes
                            ' in at index 0, error rows A then B end up as B, A.
                            Dim newRow As DataRow = data.NewRow
                            newRow.ItemArray = errDataRow.ItemArray
                            data.Rows.InsertAt(newRow, 0)
                        End If
                    Next

                    If errAffectedRows.Count > 0 Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbNewLine & vbNewLine & "Rows affected:" & vbNewLine & vbNewLine & String.Join(vbNewLine, errAffectedRows.ToArray), False)

                    ' More error rows than unplaced ones means at least one errored row was put
                    ' back on the grid.
                    If .Grid.ErrorData.Rows.Count > errAffectedRows.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Write 'Ensures any rows with/without errors can be inserted/deleted from the grid
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.DisabledPermission 'Prevent errors column from being inserted/deleted in the grid. This ensures all errored rows remain ordered at the top of the grid
                    End If

                    'Only new grids or grids containing pre-1.1.0 errors will allow insert/delete
                    .Grid.IsInsertable = False

                    'The refreshgrid code was modified in 4.0 not to set the grid to IsDirty
                    ' - error'd rows move to the top of the list and because non-dirty can update overnight if going from page 1 to > 1 with no changes
                    .Grid.IsDirty = True

                Else
                    'Prevent errors column from being inserted/deleted in the grid. This ensures all errored rows remain ordered at the top of the grid
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.DisabledPermission

                    'Only new grids or grids containing pre-1.1.0 errors will allow insert/delete
                    .Grid.IsInsertable = True

                    'The refreshgrid code was modified in 4.0 not to set the grid to IsDirty
                    ' - error'd rows were marked as changed/in error and moved to the top of the list and because non-dirty can update overnight if going from page 1 to > 1 with no changes
                    .Grid.IsDirty = False
                End If

                .Grid.ErrorData = Nothing 'Once the errors are moved to the grid proper, clear the errors data table.

                .Grid.RefreshGrid(data, Nothing)
                ' Runs after the grid is loaded so the permission types set earlier in this method
                ' take effect.
                .Grid.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

        ''' <summary>
        ''' Fills the product type combo column of the grid. A failed load throws before the combo
        ''' data is replaced.
        ''' </summary>
        Private Sub RefreshGridCombos_Grid()
            With _cfg.Fields
                Grid_DATA.ProductTypeID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductType_SimpleList.Get(False)
                If Not Grid_DATA.ProductTypeID_CACHEITEM.Success Then
                    Throw New ScreenDataException(Grid_DATA.ProductTypeID_CACHEITEM, False, False)
                End If
                .Grid.SetComboData(Fields.Grid_Columns.ProductTypeID, Grid_DATA.ProductTypeID_CACHEITEM?.Data)
            End With
        End Sub
        Public Sub RefreshMainFilters()
            With _cfg.Fields
                ' Events stay suppressed while the filter combo is cleared, refilled and
                ' preselected.
                WFSV.IsSuppressEvents = True
                Try


                ' Only on first load is the selection cleared and the spawn value applied. Later
                ' refreshes keep the user's choice.
                If _cfg.IsInitialised = False Then
                    .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                End If
                FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductType_SimpleList.Get(False)
                If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM, False, False)
                End If

                .ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, QUAVIRA.Common.DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPEID, QUAVIRA.Common.DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPENAME)
                If _cfg.IsInitialised = False Then
                    If _cfg.SpawnParameters.HasSpawnCallValue Then .ProductTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ProductTypeID
                End If

                Finally
                WFSV.IsSuppressEvents = False
                End Try

                If _cfg.DataBinder.Filters_IsValid() Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Write Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledPermission
            End With
        End Sub

        ''' <summary>
        ''' Holds no filter checks, so the filter button is always enabled.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            With _cfg.Fields


                Return True
            End With

        End Function
        ''' <summary>
        ''' Deletes run before edits, and a row both changed and deleted is only deleted. Failed
        ''' rows are flagged and copied into ErrorData so Refresh_Grid can put them back. Counts are
        ''' reset only when the grid is dirty.
        ''' </summary>
        Public Function Grid_Save() As Boolean
            With _cfg.Fields
                If .Grid.IsDirty Then
                    .Grid.ResetCounts()

                    ' Only rows whose flag is exactly True are picked. A null flag does not match.
                    For Each deletedRow In From row In .Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = True Select row

                        Dim result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.Delete(deletedRow.Field(Of Int32?)(QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID))

                        If Not result.Success Then
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                            deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                            deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                            'Move rows in error to the grid before a potential grid refresh.
                            If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                            .Grid.ErrorData.ImportRow(deletedRow)

                            .Grid.ErrorCount += 1
                        Else
                            .Grid.SuccessCount += 1 'This should always be the same as the reporting of the read-back data
                        End If
                    Next

                    ' A null ISDELETED does not equal False, so such a row is not saved.
                    For Each changedRow In From row In .Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = False Select row

                        Dim result = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ProductCategory.Save(changedRow.Field(Of Int32?)(QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID), changedRow.Field(Of String)(QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME), changedRow.Field(Of Int32?)(QUAVIRA.Common.DAL.Silos.ProductCategory.Fields.PRODUCTTYPEID))

                        If Not result.Success Then
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                            changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                            changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                            'Move rows in error to the grid before a potential grid refresh.
                            If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                            .Grid.ErrorData.ImportRow(changedRow)

                            .Grid.ErrorCount += 1
                        Else
                            .Grid.SuccessCount += 1 'This should always be the same as the reporting of the read-back data
                        End If
                    Next
                End If

                Return .Grid.IsSuccess
            End With
        End Function

    End Class
End Namespace
