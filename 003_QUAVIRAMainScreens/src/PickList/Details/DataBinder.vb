' Binds a pick list detail screen to its data. RefreshControls loads the pick list header through
' LoadScreenData into SCREENDATA.CacheItem and copies its values into the screen fields.
' RefreshMainFilters fills the product filter combo boxes as a type, category and sub-category
' cascade, and Refresh_Grid loads the pick list items that match those filters. All state is
' shared through the configuration's Fields and flags, and IsInitialised decides whether fields
' are reset to defaults or kept. Notes_Save writes the header and Grid_Save writes changed item
' rows, storing failures in the grid's ErrorData, which the next Refresh_Grid merges back into the
' reloaded rows and then clears.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings

Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Structures

Namespace PickList.Details
Public Class DataBinder

	''' <summary>
	''' Shared screen configuration: every method reads and writes screen state through its Fields,
	''' SpawnParameters and flags rather than holding state of its own.
	''' </summary>
	Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Tracks unsaved header changes only; it is cleared after binding in RefreshControls and after
    ''' a successful Notes_Save, while the grid keeps its own IsDirty flag.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub


    ''' <summary>
    ''' Fills SCREENDATA.CacheItem with the header row for the current PickListID; RefreshControls
    ''' reads it afterwards only when PickListID has a value.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields

            'load screen data from the data layer
            If .PickListID.HasValue Then
                ' A failed fetch throws, and so does any result other than exactly one row, so
                ' callers can read single values from the cache without checking row counts.
                Dim item = DataLayer.PickList.Get(.PickListID)

                If Not item.Success Then Throw New ScreenDataException(item)
                If Not item.IsSingleRow Then Throw New ScreenDataException(item, True)

                SCREENDATA.CacheItem = item
            Else
                ' With no PickListID the cache is cleared, so no values from a previously shown
                ' pick list can leak into a new record.
                SCREENDATA.CacheItem = Nothing

            End If

        End With
    End Sub


    ''' <summary>
    ''' Rebuilds the header fields: resets them on first binding, reloads the cached row, then
    ''' copies its values into the fields and marks the header clean.
    ''' </summary>
    Public Sub RefreshControls()
        With _cfg.Fields

            'suppress the .Value_Modified events in order to stop the DataBinder looping thru the (.Value_Modified events triggers the _cfg.DataBinder.RefreshControls method)
            WFSV.IsSuppressEvents = True
            ' The Finally guarantees that events are switched back on even when LoadScreenData
            ' throws a ScreenDataException, otherwise the screen would stop reacting to edits.
            Try
            ' On first binding every field is cleared before PickListID is taken from the spawn
            ' parameters, so a Nothing spawn value leaves the screen as a new record.
            If Not _cfg.IsInitialised Then
                .ConfirmedDateTime = Nothing
                .FromLocationID = Nothing
                .IsUnconfirmed = False
                .PickListID = Nothing
                .StockTypeID = Nothing
                .SubtitleText = Nothing
                .ToLocationID = Nothing
                .PopulateWithSuggestion = False
                .NotesTextBox.Value = Nothing
                .PickListID = _cfg.SpawnParameters.PickListID
            End If
            ' Must run after PickListID is set above, because it chooses what to load from that
            ' value.
            Call LoadScreenData()

            ' When the configuration has been flagged to abort, no values are copied and IsDirty
            ' is left as it was.
            If _cfg.IsAbortAndClose Then
                'abort and close
                WFSV.IsSuppressEvents = False

            Else

                'apply cacheitem property values to the screen controls - the screen will just ignore this for a new record (as intialised above)
                If .PickListID.HasValue Then .ConfirmedDateTime = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.PickList.Fields.CONFIRMEDDATETIME)
                ' Each copy is guarded by PickListID, so for a new record the defaults set during
                ' first binding stay in place.
                If .PickListID.HasValue Then .FromLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.PickList.Fields.FROMLOCATIONID)
                If .PickListID.HasValue Then .IsUnconfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.PickList.Fields.ISUNCONFIRMED)
				' A new record that is being bound for the first time keeps IsUnconfirmed False,
				' repeating the reset made during first binding.
				If Not .PickListID.HasValue Then If Not _cfg.IsInitialised Then .IsUnconfirmed = False

				If .PickListID.HasValue Then .StockTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.PickList.Fields.STOCKTYPEID)
                If .PickListID.HasValue Then .SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.PickList.Fields.SUBTITLETEXT)
                If .PickListID.HasValue Then .ToLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.PickList.Fields.TOLOCATIONID)
                ' PopulateWithSuggestion is never read from the cache; it is only forced to False
                ' on first binding, whether or not a PickListID exists.
                If .PickListID.HasValue Then If Not _cfg.IsInitialised Then .PopulateWithSuggestion = False
                If Not .PickListID.HasValue Then If Not _cfg.IsInitialised Then .PopulateWithSuggestion = False

                If .PickListID.HasValue Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.PickList.Fields.NOTES)
                WFSV.IsSuppressEvents = False

                ' Binding writes fields while events are suppressed, so the freshly loaded values
                ' must not count as user edits.
                Me.IsDirty = False
            End If
            Finally
                WFSV.IsSuppressEvents = False
            End Try
        End With

    End Sub


    Public Sub SetControlInitialValues()


    End Sub

    ''' <summary>
    ''' Reloads the item grid for the current pick list and filters, then re-applies any rows left
    ''' in error by the last Grid_Save; hides the grid when there is no PickListID.
    ''' </summary>
    Public Sub Refresh_Grid()


        With _cfg.Fields

            If .PickListID.HasValue Then

                ' The search text, every filter check box, the three combo box selections and
                ' ProductID are passed to the data layer, so the grid shows only items matching
                ' the filter panel.
                Grid_DATA.CacheItem = DataLayer.PickListItem.Get(.DBSearchTextFilterTextBox.Value, .HasStockFilterCheckBox.IsChecked.Value, .IsBiodynamicFilterCheckBox.IsChecked.Value, .IsFineWineFilterCheckBox.IsChecked.Value, .IsNotZeroFilterCheckBox.IsChecked.Value, .IsOrganicFilterCheckBox.IsChecked.Value, .IsSparklingFilterCheckBox.IsChecked.Value, .PickListID, .ProductCategoryIDFilterComboBox.SelectedValue, .ProductID, .ProductSubCategoryIDFilterComboBox.SelectedValue, .ProductTypeIDFilterComboBox.SelectedValue, .IsVeganFilterCheckBox.IsChecked.Value, .IsVegetarianFilterCheckBox.IsChecked.Value)
                If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

                'this grid is a slave grid - the runtime permission is determined by a parent screen
                .Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Edit 'if the user has access to this screen at all, allow them to change quantities

                ' Works directly on the cached DataTable, so the columns added below become part
                ' of that cached data.
                Dim gridData As DataTable = Grid_DATA.CacheItem.Data
                With gridData

                    'add the error columns
                    .Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    ' These defaults make every fetched row start as valid, not deleted, unchanged
                    ' and free of errors, which Grid_Save relies on when it picks changed rows.
                    .Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    ' The empty default keeps the error text column non-null for rows that never
                    ' failed.
                    .Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    'add any rows in the grid error (that can't be displayed due to not being in the CacheItem as they may have been deleted by another user after the save) to the bottom of this ccGrid
                    If _cfg.Fields.Grid.ErrorData IsNot Nothing Then
                        ' Collects one message per error row whose item no longer exists among the
                        ' reloaded rows, so they can all be reported in a single box.
                        Dim SkippedRows As New List(Of String)

                        For Each sourceRow As Data.DataRow In _cfg.Fields.Grid.ErrorData.Rows
                            ' Rows with an ID are matched against the reloaded data; rows without
                            ' an ID are carried over as new rows.
                            Dim PickListItemID = sourceRow.Field(Of Integer?)(Fields.Grid_Columns.PickListItemID.ColumnName)

                            If PickListItemID.HasValue Then

                                Dim destRow = .Rows _
                                    .Cast(Of Object) _
                                    .Select(Function(row) DirectCast(row, Data.DataRow)) _
                                    .Where(Function(row) row.Field(Of Integer?)(Fields.Grid_Columns.PickListItemID.ColumnName) = PickListItemID) _
                                    .Select(Function(row) row)

                                ' No match means the item is gone from the reloaded data, so only
                                ' its ID and the part of its error text starting at the first "*"
                                ' are reported.
                                If Not destRow.Any Then
                                    'no matching current destination row to update, add a note about the error for the user
                                    Dim ErrorText = sourceRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    SkippedRows.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.PickListItemID.ColumnName, PickListItemID, vbNewLine, ErrorText.Substring(ErrorText.IndexOf("*")) & vbNewLine & ""))
                                Else
                                    ' ItemArray copies values by position; this works because
                                    ' ErrorData is cloned from the grid data, which has the same
                                    ' columns in the same order as this table.
                                    .Rows(.Rows.IndexOf(destRow(0))).ItemArray = sourceRow.ItemArray 'transfer across all columns by order
                                End If

                            Else
                                'doesn't exists in the CacheItem, add removed rows
                                Dim NewRow = .NewRow
                                NewRow.ItemArray = sourceRow.ItemArray
                                ' Unsaved rows are inserted at index 0, ahead of the reloaded
                                ' rows.
                                .Rows.InsertAt(NewRow, 0)
                            End If

                        Next

                        ' Shown only once, after all error rows have been handled, so the user
                        ' sees one box listing every skipped row.
                        If SkippedRows.Count > 0 Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, SkippedRows.ToArray)))

                        'if there are more errors in the grid then rows added back into the grid above then allow the user to click on the error button again
                        If _cfg.Fields.Grid.ErrorData.Rows.Count > SkippedRows.Count Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Show
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hide
                        End If

                        'make sure that the next 'Save Changes' click picks up any rows left in error (ie: the skipped error rows and any other changed rows)
                        _cfg.Fields.Grid.IsDirty = True

                    Else
                        'resets the grid so there is no error data
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hide
                        ' With no error data the grid starts clean, so the next save does nothing
                        ' until the user edits a row.
                        _cfg.Fields.Grid.IsDirty = False

                    End If

                    'set the grid data to the new cacheitem + any rows left in error
                    _cfg.Fields.Grid.ErrorData = Nothing
                    ' ErrorData is cleared before the refresh, so the same errors are merged only
                    ' once; the next Grid_Save builds it again from scratch.
                    _cfg.Fields.Grid.RefreshGrid(gridData)
                    _cfg.Fields.Grid.ControlPermissions.DesignPermissionType = Security.PermissionType.Edit

                End With
            Else
                ' Without a saved pick list there are no items to show, so the grid is hidden
                ' instead of loaded.
                .Grid.ControlPermissions.DesignPermissionType = Security.PermissionType.Hide

            End If

            'udpate the grid permissions
            .Grid.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

    ''' <summary>
    ''' Resets the filter panel on first binding, reloads the product type list, then fills the
    ''' category and sub-category lists in a cascade that depends on the choices above them.
    ''' </summary>
    Public Sub RefreshMainFilters()
        With _cfg.Fields

            'suppress the .Value_Modified events in order to stop the DataBinder looping thru the (.Value_Modified events triggers the _cfg.DataBinder.RefreshControls method)
            WFSV.IsSuppressEvents = True
            ' As in RefreshControls, the Finally switches events back on even if a list load
            ' throws.
            Try
            If Not _cfg.IsInitialised Then
                .DBSearchTextFilterTextBox.Value = Nothing
                .ProductID = Nothing
                .ProductTypeIDFilterComboBox.SelectedValue = Nothing
                .ProductCategoryIDFilterComboBox.SelectedValue = Nothing
                .ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
                .IsOrganicFilterCheckBox.IsChecked = False
                .IsBiodynamicFilterCheckBox.IsChecked = False
                .IsFineWineFilterCheckBox.IsChecked = False
                .IsSparklingFilterCheckBox.IsChecked = False
                .IsVegetarianFilterCheckBox.IsChecked = False
                .IsVeganFilterCheckBox.IsChecked = False
                .HasStockFilterCheckBox.IsChecked = False
                .IsNotZeroFilterCheckBox.IsChecked = False
            End If

            ' The product type list is reloaded on every call, unlike the dependent lists, which
            ' load only when a parent value is selected.
            FILTER_PANEL_DATA.ProductTypeID_CACHEITEM = DataLayer.ProductType_SimpleList.Get()
            If Not FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM)
            .ProductTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductTypeID_CACHEITEM.Data, DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPEID, DAL.Silos.ProductType_SimpleList.Fields.PRODUCTTYPENAME)

			' On first binding without spawn values these flags are cleared again; with spawn
			' values they keep what the reset above gave them.
			If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsOrganicFilterCheckBox.IsChecked = False
			If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsBiodynamicFilterCheckBox.IsChecked = False
			If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsFineWineFilterCheckBox.IsChecked = False
			If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsSparklingFilterCheckBox.IsChecked = False
			If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsVegetarianFilterCheckBox.IsChecked = False
			If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsVeganFilterCheckBox.IsChecked = False

			If Not _cfg.IsInitialised Then
				' Stock and non-zero filters default to checked on first binding, unless the
				' spawning screen supplied its own HasStock and IsNotZero values.
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then .HasStockFilterCheckBox.IsChecked = True
				If _cfg.SpawnParameters.HasSpawnCallValue Then .HasStockFilterCheckBox.IsChecked = _cfg.SpawnParameters.HasStock
			End If

			If Not _cfg.IsInitialised Then
				If Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsNotZeroFilterCheckBox.IsChecked = True
				If _cfg.SpawnParameters.HasSpawnCallValue Then .IsNotZeroFilterCheckBox.IsChecked = _cfg.SpawnParameters.IsNotZero
			End If

			' Categories load only for a selected product type; otherwise the selection is cleared
			' and the box is set to Show rather than Edit.
			If .ProductTypeIDFilterComboBox.SelectedValue.HasValue Then
				FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM = DataLayer.ProductCategory.Get(, .ProductTypeIDFilterComboBox.SelectedValue)
				If Not FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM)
				.ProductCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductCategoryID_CACHEITEM.Data, DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYID, DAL.Silos.ProductCategory.Fields.PRODUCTCATEGORYNAME)
				.ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Edit
			Else
				.ProductCategoryIDFilterComboBox.SelectedValue = Nothing
				.ProductCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Show

			End If

			' Checked after the category step, so clearing the product type also clears the
			' category and therefore the sub-category too. Example: type cleared, category cleared
			' at the step above, sub-category cleared here.
			If .ProductCategoryIDFilterComboBox.SelectedValue.HasValue Then
				FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM = DataLayer.ProductSubCategory.Get(.ProductCategoryIDFilterComboBox.SelectedValue)
				If Not FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM)
				.ProductSubCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProductSubCategoryID_CACHEITEM.Data, DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYID, DAL.Silos.ProductSubCategory.Fields.PRODUCTSUBCATEGORYNAME)
				.ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Edit
			Else
				.ProductSubCategoryIDFilterComboBox.SelectedValue = Nothing
				.ProductSubCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Show

			End If

			' Runs inside the suppressed block so that setting the selector text cannot fire a
			' modified event.
			Call ProductIDFilterSelector_SetDisplayValue()
            Finally
            WFSV.IsSuppressEvents = False
            End Try

            'update the 'Filter' button's modal permission type complete - filter values have changed
            If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hide

            End If

        End With
    End Sub

    Public Function Filters_IsValid() As Boolean
        With _cfg.Fields


            Return True
        End With
    End Function


    ''' <summary>
    ''' Shows the selected product's full name in the selector by looking it up through the product
    ''' search; a missing ID or an empty result blanks the selector.
    ''' </summary>
    Public Sub ProductIDFilterSelector_SetDisplayValue()
        With _cfg.Fields

            If .ProductID.HasValue Then
                Dim searchResult = DataLayer.Product_Search.Get(Nothing, False, .ProductID)
                If Not searchResult.Success Then Throw New ScreenDataException(searchResult)
                Dim ProductRow = searchResult.Data 'get the full row as a datatable, faster than doing a seperate common call
                ' Only the first row is used; an empty result table blanks the selector instead of
                ' throwing.
                If IsNotEmpty(ProductRow) Then
                    .ProductIDFilterSelector.Value = ProductRow.Rows(0).Field(Of String)(DAL.Silos.Product_Search.Fields.PRODUCTFULLNAME).ToString
                Else
                    .ProductIDFilterSelector.Value = Nothing

                End If
            Else
                .ProductIDFilterSelector.Value = Nothing

            End If

        End With
    End Sub


    ''' <summary>
    ''' Returns the subtitle copied from the cached header in RefreshControls, or Nothing for a new
    ''' record.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
        With _cfg.Fields
            Return .SubtitleText

        End With

    End Function

    ''' <summary>
    ''' Builds the item report from the current pick list and filter values; a CacheItemException
    ''' clears the report and shows its user message instead of stopping the screen.
    ''' </summary>
    Public Sub PickListItemReportTab_BindReport()
        With _cfg.Fields

            Try
                .PickListItemReport_TabReport = New QUAVIRA.Common.Reports.PickListItem.Custom.Report(.ProductID, .ProductTypeIDFilterComboBox.SelectedValue, .ProductCategoryIDFilterComboBox.SelectedValue, .PickListID, .ProductSubCategoryIDFilterComboBox.SelectedValue, .IsOrganicFilterCheckBox.IsChecked, .IsBiodynamicFilterCheckBox.IsChecked, .IsFineWineFilterCheckBox.IsChecked, .IsSparklingFilterCheckBox.IsChecked, .IsVegetarianFilterCheckBox.IsChecked, .IsVeganFilterCheckBox.IsChecked, .DBSearchTextFilterTextBox.Value, .HasStockFilterCheckBox.IsChecked, .IsNotZeroFilterCheckBox.IsChecked)
            Catch ex As CacheItemException
                .PickListItemReport_TabReport = Nothing
                MessageBoxHelper.ShowOK(ex.UserErrorMessage)

            End Try

        End With
    End Sub



    ''' <summary>
    ''' The message list starts empty and nothing here adds to it, so no box is shown and the method
    ''' returns True.
    ''' </summary>
    Public Function Notes_PreSave() As Boolean
        With _cfg.Fields

            'declare message strings for errors / warnings / success
            Dim AllMessages As New List(Of String)

            'show error / warning / success messages to the user (at once in one box)
            If AllMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, AllMessages), False)

            Return AllMessages.Count = 0

        End With
    End Function


    ''' <summary>
    ''' Saves the header fields for the current pick list; on success the header is marked clean, on
    ''' failure the user sees the error message.
    ''' </summary>
    Public Function Notes_Save() As Boolean
        With _cfg.Fields

            Dim proc = DataLayer.PickList.Save(.FromLocationID, .PickListID, .PopulateWithSuggestion, .StockTypeID, .ToLocationID, .NotesTextBox.Value)

            If proc.Success Then
                IsDirty = False
            Else
                ' Validation failures are shown to the user but not logged; all other failures are
                ' logged and shown.
                If proc.IsNotValidation Then Call MainForm.LogScreenProcResultError(proc)
                MessageBoxHelper.ShowOK(proc.UserErrorMessage())
            End If

            'return the result
            _cfg.HasRowVersionValidation = proc.HasRowVersionValidation
            Return proc.Success

        End With
    End Function

    ''' <summary>
    ''' Saves each changed, not deleted grid row one at a time, counting successes and failures, and
    ''' keeps failed rows in ErrorData for the next Refresh_Grid to re-show.
    ''' </summary>
    Public Function Grid_Save() As Boolean
        With _cfg.Fields

            ' A clean grid skips the loop, and the result then depends only on the counts' state
            ' after the last save.
            If .Grid.IsDirty Then

                .Grid.ResetCounts() 'start the grid saving

                ' Rows flagged as deleted are skipped even when changed, so only the quantity and
                ' notes of rows still in use are written.
                For Each changedRow In .Grid.Data.AsEnumerable.Where(Function(dataRow) dataRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso dataRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = False).Select(Function(dataRow) dataRow)

                    Dim proc = DataLayer.PickListItem.Save(changedRow.Field(Of Decimal?)(DAL.Silos.PickListItem.Fields.ACTUALITEMQTY), changedRow.Field(Of String)(DAL.Silos.PickListItem.Fields.NOTES), changedRow.Field(Of Integer?)(DAL.Silos.PickListItem.Fields.PICKLISTITEMID))

                    If Not proc.Success Then
                        If proc.IsNotValidation Then Call MainForm.LogScreenProcResultError(proc)

                        ' The row keeps its error text and flag, so the error state travels into
                        ' ErrorData with it.
                        changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, proc.UserErrorMessage())
                        changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                        ' ErrorData is cloned from the grid data on the first failure only, giving
                        ' it the same columns so Refresh_Grid can copy values back by position.
                        If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                        .Grid.ErrorData.ImportRow(changedRow)

                        .Grid.ErrorCount += 1
                    Else
                        .Grid.SuccessCount += 1

                    End If

                Next
            End If
            ' The outcome comes from the grid's own state after ResetCounts and the counters
            ' updated above, not from any single row.
            Return .Grid.IsSuccess
        End With

    End Function

End Class
End Namespace
