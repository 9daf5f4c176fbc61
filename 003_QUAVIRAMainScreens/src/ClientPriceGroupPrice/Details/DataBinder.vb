' Loads client price group prices into an editable grid, fills the filter panel and the grid's
' lookup combos, checks the filters, and writes grid deletions and edits back through the data
' layer. RefreshMainFilters sets up the filter controls and enables the filter button only when
' Filters_IsValid passes. Refresh_Grid then queries with those filter values, adds bookkeeping
' columns and merges back any rows that Grid_Save left in Grid.ErrorData. Grid_Save should
' therefore run before the next Refresh_Grid so that failed rows reappear. All methods work on the
' Fields reached through _cfg and on the Grid_DATA and FILTER_PANEL_DATA cache holders.
Imports CloudStreet
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Helpers

Namespace ClientPriceGroupPrice.Details

Public Class DataBinder

    ''' <summary>
    ''' Set once in the constructor; supplies the Fields, the IsInitialised flag and the DataBinder
    ''' used by every method.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean

    Public Sub New(configuration As Configuration)
        IsDirty = False
        _cfg = configuration
    End Sub

#Region " Grid "
    Public Sub Refresh_Grid()
        Dim f As Fields = _cfg.Fields
        Dim dr As DataRow
        Dim ErrorIds As List(Of String)

        ' The lookup tables for the grid's combo columns are bound before the main query, so combo
        ' cells can show names for the IDs in the fetched rows.
        Me.RefreshGridCombos_Grid()

        Me.RefreshGridCombos_Grid()

        ' Arguments follow the data layer's order: group, product ID, product type, search text,
        ' then maximum strength before minimum strength.
        Grid_DATA.CacheItem = RENNONOR.DataLayer.ClientPriceGroupPrice.Get(f.ClientPriceGroupIDFilterComboBox.SelectedValue, _
                                                                       f.ProductID, _
                                                                       f.ProductTypeIDFilterComboBox.SelectedValue, _
           CStr(f.DBSearchTextFilterTextBox.Value), _
           f.MaxProductStrengthFilterTextBox.Value, _
           f.MinProductStrengthFilterTextBox.Value)

        ' A failed query throws before the grid is touched, so the previous rows stay on screen.
        If Not Grid_DATA.CacheItem.Success _
        Then Throw New Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)

        f.Grid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWrite
        
        Dim data As DataTable = Grid_DATA.CacheItem.Data
        
        'add "control" columns
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

        'check for existing errors
        If f.Grid.ErrorData IsNot Nothing Then
            ' Collects a description of each failed row whose ID is no longer in the fresh data.
            ErrorIds = New List(Of String)
            For Each dr In f.Grid.ErrorData.Rows
                ' A null ClientPriceGroupPriceID marks a row that was never saved, so it cannot
                ' match a fetched row.
                Dim ErrorId As Integer? = dr.Field(Of Integer?)(Fields.Grid_Columns.ClientPriceGroupPriceID.ColumnName)

                If ErrorId IsNot Nothing Then
                    Dim error_rvList = From row As DataRow In data.Rows
                           Where row.Field(Of Integer?)(Fields.Grid_Columns.ClientPriceGroupPriceID.ColumnName) = ErrorId Select row
                    If Not error_rvList.Any() Then
                        Dim ErrorText As String = dr.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                        ' Example: ID 42 with error text "Save failed *Price required" gives
                        ' "ClientPriceGroupPriceID: 42", a line break, then "*Price required" and
                        ' a line break. The text is taken from the first "*" onward.
                        ErrorIds.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.ClientPriceGroupPriceID.ColumnName, ErrorId, vbNewLine, If(ErrorText.Substring(ErrorText.IndexOf("*")) & vbNewLine, "")))
                    Else
                        Dim error_row As DataRow = error_rvList(0)
                        Dim error_rowindex As Integer = data.Rows.IndexOf(error_row)
                        ' Overwrites the fresh row with the failed row's whole ItemArray, so the
                        ' user's unsaved values and the error flag and text show again. This
                        ' relies on both tables having the same column layout.
                        data.Rows(error_rowindex).ItemArray = dr.ItemArray
                    End If
                Else
                    Dim new_row As DataRow
                    new_row = data.NewRow
                    new_row.ItemArray = dr.ItemArray
                    ' Unsaved failed rows are placed at the top of the grid.
                    data.Rows.InsertAt(new_row, 0)
                End If
            Next

            If ErrorIds.Count > 0 Then
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. " & _
                           "The related grid row may have been updated or deleted by another user.{0}" & _
                           "Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, ErrorIds.ToArray())), False)
            End If

            ' Example: 3 error rows with 1 missing gives 3 > 1, so the error button is shown
            ' read-only. If every error row is missing, the button is hidden.
            If f.Grid.ErrorData.Rows.Count > ErrorIds.Count Then
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            End If
            ' While failed rows are pending, inserting is turned off and the grid is marked dirty
            ' so the next Grid_Save retries them.
            f.Grid.IsInsertable = False
            f.Grid.IsDirty = True
        Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            f.Grid.IsInsertable = True
            f.Grid.IsDirty = False
        End If

        ' Cleared so the merge happens only once; Grid_Save rebuilds ErrorData on its next
        ' failure.
        f.Grid.ErrorData = Nothing
        f.Grid.RefreshGrid(data, Nothing)

        f.Grid.ControlPermissions.ApplyPermissionType()

    End Sub


    ''' <summary>
    ''' Loads the group, product type and product lookups in that order. Each is checked before
    ''' binding, and a failure throws before the later lookups run.
    ''' </summary>
    Private Sub RefreshGridCombos_Grid()
        Dim f As Fields = _cfg.Fields
        Grid_DATA.ClientPriceGroupID_CACHEITEM = RENNONOR.DataLayer.ClientPriceGroup.Get(Nothing, Nothing)
        If Not Grid_DATA.ClientPriceGroupID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(Grid_DATA.ClientPriceGroupID_CACHEITEM, False, False)
        f.Grid.SetComboData(Fields.Grid_Columns.ClientPriceGroupID, Grid_DATA.ClientPriceGroupID_CACHEITEM?.Data)
        Grid_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType_SimpleList.Get(False)


        If Not Grid_DATA.ProductTypeID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(Grid_DATA.ProductTypeID_CACHEITEM, False, False)
        f.Grid.SetComboData(Fields.Grid_Columns.ProductTypeID, Grid_DATA.ProductTypeID_CACHEITEM?.Data)
        Grid_DATA.ProductID_CACHEITEM = RENNONOR.DataLayer.Product_SimpleList.Get(False, False)
        If Not Grid_DATA.ProductID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(Grid_DATA.ProductID_CACHEITEM, False, False)
        f.Grid.SetComboData(Fields.Grid_Columns.ProductID, Grid_DATA.ProductID_CACHEITEM?.Data)
        f = Nothing
    End Sub
#End Region


#Region " Filter panel "
    Public Sub RefreshMainFilters()
        Dim f As Fields = _cfg.Fields

        ' Stops control events from firing while values are set in code. The Finally block turns
        ' them back on even if a lookup throws.
        WFSV.IsSuppressEvents = True
        Try

        ' Filters are cleared only on the first load; on later refreshes the user's current
        ' choices are kept.
        If Not _cfg.IsInitialised Then
            f.DBSearchTextFilterTextBox.Value = Nothing
            f.ClientPriceGroupIDFilterComboBox.SelectedValue = Nothing
            f.ProductTypeIDFilterComboBox.SelectedValue = Nothing
            f.ProductID = Nothing
            f.MinProductStrengthFilterTextBox.Value = Nothing
            f.MaxProductStrengthFilterTextBox.Value = Nothing
        End If
        
        FILTER_PANEL_DATA.ClientPriceGroupID_CACHEITEM = RENNONOR.DataLayer.ClientPriceGroup.Get(Nothing, Nothing)


        If Not FILTER_PANEL_DATA.ClientPriceGroupID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ClientPriceGroupID_CACHEITEM, False, False)
        f.ClientPriceGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientPriceGroupID_CACHEITEM.Data, DAL.Silos.ClientPriceGroup.Fields.CLIENTPRICEGROUPID, DAL.Silos.ClientPriceGroup.Fields.CLIENTPRICEGROUPNAME)
        FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = RENNONOR.DataLayer.ProductType_SimpleList.Get(False)


        If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM, False, False)
        f.ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPEID, DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPENAME)
        ' Runs after the reset, because the selector's text is derived from f.ProductID.
        Me.ProductIDFilterSelector_SetDisplayValue()

        Finally
            WFSV.IsSuppressEvents = False
        End Try

        ' Evaluated after events are turned back on. A hidden filter button stops a search with
        ' out-of-range or empty filters.
        If _cfg.DataBinder.Filters_IsValid Then
            f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active
        Else
            f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
        End If

        f = Nothing
    End Sub

    ''' <summary>
    ''' Each strength box must be empty or within its own MinValue to MaxValue range, and then at
    ''' least one filter must be set. Example: a minimum box with range 0–100 holding 150 returns
    ''' False. Minimum and maximum strength are not compared with each other.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
        Dim f As Fields = _cfg.Fields
        If f.MinProductStrengthFilterTextBox.Value Is Nothing OrElse f.MinProductStrengthFilterTextBox.Value >= f.MinProductStrengthFilterTextBox.MinValue Then
        Else
            Return False
        End If
        If f.MinProductStrengthFilterTextBox.Value Is Nothing OrElse f.MinProductStrengthFilterTextBox.Value <= f.MinProductStrengthFilterTextBox.MaxValue Then
        Else
            Return False
        End If
        If f.MaxProductStrengthFilterTextBox.Value Is Nothing OrElse f.MaxProductStrengthFilterTextBox.Value >= f.MaxProductStrengthFilterTextBox.MinValue Then
        Else
            Return False
        End If
        If f.MaxProductStrengthFilterTextBox.Value Is Nothing OrElse f.MaxProductStrengthFilterTextBox.Value <= f.MaxProductStrengthFilterTextBox.MaxValue Then
        Else
            Return False
        End If
        ' Filters_IsSelected also sets the validation label as a side effect.
        If Not Filters_IsSelected() Then Return False
        Return True
    End Function


    ''' <summary>
    ''' Clears the label first, then returns True at the first filter that has a value. The prompt
    ''' is shown only when every filter is empty.
    ''' </summary>
    Public Function Filters_IsSelected() As Boolean
        Dim f As Fields = _cfg.Fields
        f.Filter_ValidationLabel.Caption = ""
        If f.DBSearchTextFilterTextBox.Value IsNot Nothing Then Return True
        If f.ClientPriceGroupIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
        If f.ProductTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
        If f.ProductID IsNot Nothing Then Return True
        If f.MinProductStrengthFilterTextBox.Value IsNot Nothing Then Return True
        If f.MaxProductStrengthFilterTextBox.Value IsNot Nothing Then Return True
        f.Filter_ValidationLabel.Caption = "Please select at least one filter"
        Return False
    End Function
#End Region

    ''' <summary>
    ''' Searches products by f.ProductID alone and shows the full name from the first result row. An
    ''' empty result or no selected ID clears the selector.
    ''' </summary>
    Public Sub ProductIDFilterSelector_SetDisplayValue()
        Dim f As Fields = _cfg.Fields
        Dim SelectedValue As Integer? = f.ProductID
        If SelectedValue IsNot Nothing Then
            Dim q As DAL.Framework.CacheItem = RENNONOR.DataLayer.Product_Search.Get(Nothing, False, f.ProductID, Nothing, Nothing, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, False, False, False)
            If Not q.Success Then Throw New Structures.ScreenDataException(q, False, False)
            Dim dt As DataTable = q.Data
            If (GeneralHelpers.IsNotEmpty(dt)) Then
                Dim dr As DataRow = dt.Rows(0)
                f.ProductIDFilterSelector.Value = dr.Field(Of String)(DAL.Silos.Product_Search.Fields.PRODUCTFULLNAME).ToString()
            Else
                f.ProductIDFilterSelector.Value = Nothing
            End If
        Else
            f.ProductIDFilterSelector.Value = Nothing
        End If
        f = Nothing
    End Sub
    ''' <summary>
    ''' Does nothing unless the grid is dirty; otherwise it runs deletes first, then updates. Each
    ''' failure logs non-validation errors, writes the error text and flag onto the row, copies the
    ''' row into ErrorData and counts it. Success and error counts feed the returned Grid.IsSuccess.
    ''' </summary>
    Public Function Grid_Save() As Boolean
        Dim f As Fields = _cfg.Fields
        If f.Grid.IsDirty Then
            Dim procResult As DAL.Framework.ProcResult
            ' Resets the counters so ErrorCount and SuccessCount cover only this run; on a clean
            ' grid they are left as they were.
            f.Grid.ResetCounts()

            'deletes
            For Each deletedRow As DataRow In From row As DataRow In f.Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault() Select row

                procResult = RENNONOR.DataLayer.ClientPriceGroupPrice.Delete(deletedRow.Field(Of Integer?)(DAL.Silos.ClientPriceGroupPrice.Fields.CLIENTPRICEGROUPPRICEID))
                If Not procResult.Success Then
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    deletedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage(Nothing, Nothing))
                    deletedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                    ' ErrorData is created on the first failure by cloning the grid's schema, so
                    ' ImportRow keeps every column, including the control columns.
                    If f.Grid.ErrorData Is Nothing Then f.Grid.ErrorData = f.Grid.Data.Clone
                    f.Grid.ErrorData.ImportRow(deletedRow)
                    f.Grid.ErrorCount += 1
                Else
                    f.Grid.SuccessCount += 1
                End If
            Next

            'updates
            For Each changedRow As DataRow In From row As DataRow In f.Grid.Data Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) Select row

                ' Sends the group ID, price ID, item price and product ID read from the row's
                ' data-layer columns.
                procResult = RENNONOR.DataLayer.ClientPriceGroupPrice.Save(changedRow.Field(Of Integer?)(DAL.Silos.ClientPriceGroupPrice.Fields.CLIENTPRICEGROUPID), changedRow.Field(Of Integer?)(DAL.Silos.ClientPriceGroupPrice.Fields.CLIENTPRICEGROUPPRICEID), changedRow.Field(Of Decimal?)(DAL.Silos.ClientPriceGroupPrice.Fields.ITEMPRICE), changedRow.Field(Of Integer?)(DAL.Silos.ClientPriceGroupPrice.Fields.PRODUCTID))
                If Not procResult.Success Then
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                    changedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage(Nothing, Nothing))
                    changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                    If f.Grid.ErrorData Is Nothing Then f.Grid.ErrorData = f.Grid.Data.Clone
                    f.Grid.ErrorData.ImportRow(changedRow)
                    f.Grid.ErrorCount += 1
                Else
                    f.Grid.SuccessCount += 1
                End If

            Next

        End If
        ' When the grid was not dirty, this returns IsSuccess based on the counts left from the
        ' previous run.
        Return f.Grid.IsSuccess
    End Function


End Class
End Namespace
