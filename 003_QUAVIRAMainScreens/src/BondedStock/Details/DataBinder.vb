' Loads and binds the data behind a bonded stock detail screen, reading and writing controls
' through the shared configuration's Fields. RefreshControls takes the purchase order line ID from
' the spawn parameters on first initialisation, fetches that line through LoadScreenData into
' SCREENDATA and copies its subtitle text into a field. RefreshMainFilters fills the location
' combo box, and Refresh_Grid fetches detail rows for the selected location and line, adds
' tracking columns and merges pending error rows before handing the table to the grid. Control
' updates run with WFSV.IsSuppressEvents on, and Finally blocks switch it back off.
Namespace BondedStock.Details
Public Class DataBinder
    ''' <summary>
    ''' Shared screen state: every method here reaches controls, flags and spawn parameters through
    ''' this object.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Only the constructor and RefreshControls assign this, and both set it to False; the grid's
    ''' own IsDirty is tracked separately.
    ''' </summary>
    Public Property IsDirty As Boolean = False
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

#Region "********** Screen Data **********"
    ''' <summary>
    ''' Fetches the single line for PurchaseOrderLineID. A failed call and a result that is not
    ''' exactly one row each throw, and only the row-count case passes True as the second argument.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            'Screen Data
            If .PurchaseOrderLineID.HasValue Then
                Dim item As QUAVIRA.Common.DAL.Framework.CacheItem

                item = Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine.Get(.PurchaseOrderLineID)
                If item.Success = False Then
                    Throw New Common.Structures.ScreenDataException(item, False, False)
                ElseIf item.IsSingleRow = False Then
                    Throw New Common.Structures.ScreenDataException(item, True, False)
                End If

                SCREENDATA.CacheItem = item
            Else
                ' Clearing the cache when there is no line ID keeps a previous line's data from
                ' being read later.
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub
#End Region

#Region "********** Control Constraints && Initial Values **********"
    Public Sub RefreshControls()
        With _cfg.Fields
            ' Stops the assignments below from firing control change handlers; the Finally block
            ' restores the flag even when LoadScreenData throws.
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
            Try

            If _cfg.IsInitialised = False Then
                'First time initialising screen
                .BondedStockSubtitleText = Nothing
                .PurchaseOrderLineID = Nothing
                .PurchaseOrderLineID = _cfg.SpawnParameters.PurchaseOrderLineID

            End If

            ' Must run before the subtitle read below, which depends on SCREENDATA.CacheItem being
            ' set for the current line ID.
            Call LoadScreenData()

            ' On abort, Exit Sub skips the subtitle read and the IsDirty reset, though the Finally
            ' block still runs.
            If _cfg.IsAbortAndClose = True Then
                CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            If .PurchaseOrderLineID.HasValue Then
                .BondedStockSubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.PurchaseOrderLine.Fields.BONDEDSTOCKSUBTITLETEXT, True)
            End If

            Finally
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
            End Try

            ' Reached only when no exception was thrown and the screen was not aborted.
            IsDirty = False

        End With
    End Sub

    Public Sub SetControlInitialValues()
        'There aren't any, they are controlled by the Screen Level Config file.
    End Sub
#End Region

#Region "********** Grid **********"
    ''' <summary>
    ''' Fetches detail rows for the selected location and the line ID. It adds bookkeeping columns,
    ''' merges any pending Grid.ErrorData rows and then refreshes the grid; with no line ID the grid
    ''' is hidden.
    ''' </summary>
    Public Sub Refresh_Grid()
        With _cfg.Fields
            ''Check for screen spawn parameter (PurchaseOrderLineID) and don't load grid if not present
            If .PurchaseOrderLineID.HasValue = True Then
                'Retrieve grid data for the given PurchaseOrderLineID 
                Grid_DATA.CacheItem = Common.Helpers.RENNONOR.DataLayer.BondedStockPurchaseDetails.Get(.LocationIDFilterComboBox.SelectedValue, .PurchaseOrderLineID)
                If Grid_DATA.CacheItem.Success = False Then
                    Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)
                End If

                .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

                ' Columns are added to the cached DataTable itself, so the error rows merged below
                ' must share this column layout for their ItemArray copies to fit.
                Dim dt As DataTable = Grid_DATA.CacheItem.Data

                ' Prepopulate grid with additional columns
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                'Re-merge error data
                If .Grid.ErrorData IsNot Nothing Then 'Grid.ErrorData is set depending on the error routine called
                    Dim missingRows As New List(Of String)

                    For Each errRow As DataRow In .Grid.ErrorData.Rows
                        Dim lineID = errRow.Field(Of Integer?)(Fields.Grid_Columns.PurchaseOrderLineID.ColumnName)

                        If lineID.HasValue Then
                            ' A row whose ID is null compares as Nothing and so never matches.
                            Dim gridRows = dt.Rows.Cast(Of DataRow).
                                Where(Function(row) row.Field(Of Integer?)(Fields.Grid_Columns.PurchaseOrderLineID.ColumnName) = lineID).
                                Select(Function(row) row)

                            If gridRows.Any() = False Then
                                Dim errText = errRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                missingRows.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.PurchaseOrderLineID.ColumnName, lineID, vbCrLf, errText.Substring(errText.IndexOf("*")) & vbCrLf & ""))
                            Else
                                ' Overwrites the first matching row wholesale with the error row's
                                ' values, including its error flag and text.
                                dt.Rows(dt.Rows.IndexOf(gridRows(0))).ItemArray = errRow.ItemArray
                            End If
                        Else
                            ' Error rows without a line ID are added at the top of the grid, since
                            ' no existing row can match them.
                            Dim newRow = dt.NewRow()
                            newRow.ItemArray = errRow.ItemArray

                            dt.Rows.InsertAt(newRow, 0)
                        End If
                    Next

                    If missingRows.Count > 0 Then
                        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(
                                "Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." &
                                vbCrLf & vbCrLf &
                                "Rows affected:" &
                                vbCrLf & vbCrLf &
                                String.Join(vbCrLf, missingRows.ToArray), False)
                    End If

                    ' The error button shows only if at least one error row reached the grid. For
                    ' example, three error rows with three missing gives 3 > 3 as False, so it is
                    ' hidden.
                    If .Grid.ErrorData.Rows.Count > missingRows.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Visible
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                    End If

                    ' Pending errors leave unsaved data on screen, so saving stays available.
                    .Grid.IsDirty = True 'Enable Save button
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                    .Grid.IsDirty = False 'Disable Save button
                End If

                ' Cleared so the same errors are merged only once, not again on the next refresh.
                .Grid.ErrorData = Nothing

                .Grid.RefreshGrid(dt, Nothing)

                .Grid.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled


            Else
                'If we have come to BondedStockPurchase, from Pogo PurchaseOrder Details, 
                'i.e.If we have opened the screen from a PurchaseOrderLine (Bonded Stock)
                '     we should have a Grid to display the specific order line (PurchaseOrderLineID)
                .Grid.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            End If
            ' Applies whichever design permission either branch set above.
            .Grid.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

#End Region

#Region "********** Filters **********"
    Public Sub RefreshMainFilters()
        With _cfg.Fields

            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
            Try

            If _cfg.IsInitialised = False Then
                'First time initialising screen
                .LocationIDFilterComboBox.SelectedValue = Nothing

            End If

            ' Reloaded on every call, not only on first initialisation.
            FILTER_PANEL_DATA.LocationID_CACHEITEM = Common.Helpers.RENNONOR.DataLayer.Location_SimpleList.Get(False, True, False, False, False, False, False, False)
            If FILTER_PANEL_DATA.LocationID_CACHEITEM.Success = False Then
                Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM, False, False)
            End If

            .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Common.DAL.Silos.Location_SimpleList.Fields.LocationID, Common.DAL.Silos.Location_SimpleList.Fields.LocationName)

            Finally
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
            End Try

            ' Filters_IsValid as written always returns True, so this branch always enables the
            ' filter button.
            If _cfg.DataBinder.Filters_IsValid() Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            End If

        End With
    End Sub

    ''' <summary>
    ''' Starts at True and no check changes it, so this always returns True.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
        With _cfg.Fields
            Dim result As Boolean = True


            Return result
        End With
    End Function
#End Region

    ''' <summary>
    ''' Returns the text set by RefreshControls: Nothing until a line with an ID has been loaded.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
        With _cfg.Fields
            Return .BondedStockSubtitleText
        End With
    End Function

End Class
End Namespace
