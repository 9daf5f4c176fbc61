' Binds a supplier balance details screen to its data: a header of supplier name, currency and
' amount text boxes filled from a single cached row, plus two grids of unallocated purchase orders
' and unallocated supplier invoices for the same supplier. RefreshControls clears the header once,
' takes the supplier ID from the spawn parameters, loads the header row into SCREENDATA and copies
' its columns into the text boxes while WFSV.IsSuppressEvents is raised. Both grid refresh methods
' read the supplier ID that RefreshControls sets, fetch their rows, append tracking columns, merge
' back rows held in the grid's ErrorData and rebind the grid. Failed or ambiguous data reads raise
' ScreenDataException.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.Base

Namespace SupplierInvoice_Balance.Details

    ''' <summary>
    ''' Holds no data of its own beyond the configuration; the loaded rows are kept in the shared
    ''' SCREENDATA and per-grid _DATA cache items.
    ''' </summary>
    Public Class DataBinder
        ''' <summary>
        ''' Shared screen configuration whose Fields carry both the control references and the
        ''' current SupplierID used by every load.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Cleared by the constructor and at the end of a full RefreshControls pass.
        ''' </summary>
        Public Property IsDirty As Boolean

        Public Sub New(ByVal configuration As Configuration)

            IsDirty = False
            _cfg = configuration
            IsDirty = False

        End Sub

        ''' <summary>
        ''' Fills SCREENDATA.CacheItem with the header row for the current SupplierID, or clears it
        ''' when there is no supplier, so the header assignments in RefreshControls read from it.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields
                If .SupplierID IsNot Nothing Then
                    Dim result = RENNONOR.DataLayer.SupplierInvoice_Balance.Get(Nothing, False, .SupplierID, Nothing, False, Nothing, Nothing)
                    ' A failed read and a result that is not exactly one row are told apart by the
                    ' second ScreenDataException argument.
                    If Not result.Success Then Throw New ScreenDataException(result, False, False)
                    If Not result.IsSingleRow Then Throw New ScreenDataException(result, True, False)
                    SCREENDATA.CacheItem = result
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With

        End Sub

        ''' <summary>
        ''' Loads and displays the header values; on the first call it also seeds SupplierID, which
        ''' the grid refresh methods then rely on.
        ''' </summary>
        Public Sub RefreshControls()

            With _cfg.Fields

                ' Raised so that setting control values here does not fire change handlers; the
                ' Finally block lowers it again on every exit path.
                WFSV.IsSuppressEvents = True
                Try

                '--- RUN ONCE: APPLY DEFAULTS, CHECKBOX/RADIO BUTTON GROUPS, OTHER INITIALISATIONS THAT ARE NOT DATA DRIVEN ---
                If Not _cfg.IsInitialised Then
                    ' SupplierID is cleared before the text boxes and only replaced at the end of
                    ' this block, so a missing spawn parameter leaves the screen with no supplier
                    ' and LoadScreenData clears the cache.
                    .SupplierID = Nothing
                    .CurrencyCodeTextBox.Value = Nothing
                    .SupplierBalanceTextBox.Value = Nothing
                    .SupplierNameTextBox.Value = Nothing
                    .UnallocatedInvoiceAmtTextBox.Value = Nothing
                    .UnallocatedOrderAmtTextBox.Value = Nothing
                    ' The two total boxes are reset here but are not filled by the header
                    ' assignments below.
                    .PurchaseOrderTotalTextBox.Value = Nothing
                    .SupplierInvoiceTotalTextBox.Value = Nothing
                    .SupplierID = _cfg.SpawnParameters.SupplierID
                End If

                ' Runs on every call, not only the first, so each refresh re-reads the header row
                ' from the data layer.
                LoadScreenData()

                'RUN EVERY TIME: SET THE VALUE FOR EACH CONTROL ON SCREEN
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    ' Leaving from inside the Try still runs the Finally block, but skips the
                    ' IsDirty reset after it.
                    Return
                End If

                '--- HEADER ---
                If .SupplierID IsNot Nothing Then .CurrencyCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SupplierInvoice_Balance.Fields.CURRENCYCODE, True)
                ' Each header value is read only when a supplier is set, since
                ' SCREENDATA.CacheItem is Nothing otherwise.
                If .SupplierID IsNot Nothing Then .SupplierBalanceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Decimal))(Silos.SupplierInvoice_Balance.Fields.SUPPLIERBALANCE, True)
                If .SupplierID IsNot Nothing Then .SupplierNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SupplierInvoice_Balance.Fields.SUPPLIERNAME, True)
                If .SupplierID IsNot Nothing Then .UnallocatedInvoiceAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Decimal))(Silos.SupplierInvoice_Balance.Fields.UNALLOCATEDINVOICEAMT, True)
                If .SupplierID IsNot Nothing Then .UnallocatedOrderAmtTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Decimal))(Silos.SupplierInvoice_Balance.Fields.UNALLOCATEDORDERAMT, True)

                Finally
                WFSV.IsSuppressEvents = False
                End Try
                IsDirty = False

            End With

        End Sub

        Public Sub SetControlInitialValues()


        End Sub

        ''' <summary>
        ''' Rebuilds the unallocated purchase order grid for the current supplier, hiding it when
        ''' there is none; permissions are applied at the end in both cases.
        ''' </summary>
        Public Sub Refresh_PurchaseOrder_UnallocatedGrid()

            With _cfg.Fields

                If .SupplierID Is Nothing Then
                    .PurchaseOrder_UnallocatedGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                Else
                    ' A failed read throws here, before the grid is touched, so the grid keeps its
                    ' previous rows.
                    PurchaseOrder_UnallocatedGrid_DATA.CacheItem = RENNONOR.DataLayer.PurchaseOrder_Unallocated.Get(.SupplierID)
                    If Not PurchaseOrder_UnallocatedGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(PurchaseOrder_UnallocatedGrid_DATA.CacheItem, False, False)
                    .PurchaseOrder_UnallocatedGrid.ControlPermissions.RuntimePermissionType = PermissionType.Full
                    Dim data As System.Data.DataTable = PurchaseOrder_UnallocatedGrid_DATA.CacheItem.Data

                    'EXTEND DATATABLE
                    With data.Columns
                        ' New DataColumns with a DefaultValue give every fetched row these
                        ' defaults, so fresh rows start valid, unchanged and error free.
                        .Add(New DataColumn(Fields.PurchaseOrder_UnallocatedGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        .Add(New DataColumn(Fields.PurchaseOrder_UnallocatedGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        .Add(New DataColumn(Fields.PurchaseOrder_UnallocatedGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        .Add(New DataColumn(Fields.PurchaseOrder_UnallocatedGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        .Add(New DataColumn(Fields.PurchaseOrder_UnallocatedGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = String.Empty})
                    End With

                    'RESTORE ERROR DATA AND REFRESH ORIGINAL GRID DATA WITH IT
                    If .PurchaseOrder_UnallocatedGrid.ErrorData IsNot Nothing Then
                        Dim problemRows As New System.Collections.Generic.List(Of String)
                        For Each errorRow As System.Data.DataRow In .PurchaseOrder_UnallocatedGrid.ErrorData.Rows
                            Dim errorID As System.Nullable(Of Integer) = errorRow.Field(Of System.Nullable(Of Integer))(Fields.PurchaseOrder_UnallocatedGrid_Columns.PurchaseOrderID.ColumnName)
                            If errorID IsNot Nothing Then
                                ' Rows whose ID is null never match, because comparing a null
                                ' Nullable yields no true result; if several rows match, only the
                                ' first is overwritten.
                                Dim rowsFound = (From row As System.Data.DataRow In data.Rows Where row.Field(Of System.Nullable(Of Integer))(Fields.PurchaseOrder_UnallocatedGrid_Columns.PurchaseOrderID.ColumnName) = errorID Select row)
                                ' A saved row whose ID no longer exists in the fresh data cannot
                                ' be shown, so it is only listed for the message below.
                                If Not rowsFound.Any() Then
                                    With errorRow.Field(Of String)(Fields.PurchaseOrder_UnallocatedGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        problemRows.Add(String.Format("{0}: {1}{2}{3}", Fields.PurchaseOrder_UnallocatedGrid_Columns.PurchaseOrderID.ColumnName, errorID, vbCrLf, If(.Substring(.IndexOf("*")) & vbCrLf, "")))
                                    End With
                                Else
                                    ' ItemArray copies values by column position, so the saved
                                    ' rows must keep the same column order as the extended table.
                                    data.Rows(data.Rows.IndexOf(rowsFound(0))).ItemArray = errorRow.ItemArray
                                End If
                            Else
                                ' A saved row with no ID is treated as an unsaved new row and put
                                ' back at the top of the grid.
                                Dim newRow = data.NewRow
                                newRow.ItemArray = errorRow.ItemArray
                                data.Rows.InsertAt(newRow, 0)
                            End If
                        Next
                        If problemRows.Count > 0 Then
                            MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, problemRows.ToArray)), False)
                        End If
                        ' The error button stays visible when at least one saved row was shown:
                        ' with 3 saved rows and 1 missing, 3 > 1 gives ReadOnly; with 2 saved and
                        ' both missing, 2 > 2 is false and the button is hidden.
                        If .PurchaseOrder_UnallocatedGrid.ErrorData.Rows.Count > problemRows.Count Then
                            Fields.PurchaseOrder_UnallocatedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                        Else
                            Fields.PurchaseOrder_UnallocatedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        End If
                        ' Restored rows still hold unsaved changes, so the grid is marked dirty;
                        ' without error data it starts clean.
                        .PurchaseOrder_UnallocatedGrid.IsDirty = True
                    Else
                        Fields.PurchaseOrder_UnallocatedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        .PurchaseOrder_UnallocatedGrid.IsDirty = False
                    End If
                    ' Cleared before rebinding so the same saved rows are not merged again on the
                    ' next refresh.
                    .PurchaseOrder_UnallocatedGrid.ErrorData = Nothing
                    .PurchaseOrder_UnallocatedGrid.RefreshGrid(data, Nothing)
                    .PurchaseOrder_UnallocatedGrid.ControlPermissions.DesignPermissionType = PermissionType.Full
                End If
                .PurchaseOrder_UnallocatedGrid.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        ''' <summary>
        ''' Same steps as the purchase order grid refresh, applied to unallocated supplier invoices
        ''' matched by InvoiceID.
        ''' </summary>
        Public Sub Refresh_SupplierInvoice_UnallocatedGrid()

            With _cfg.Fields

                If .SupplierID Is Nothing Then
                    .SupplierInvoice_UnallocatedGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                Else
                    ' Keyed on the same SupplierID as the header and the purchase order grid.
                    SupplierInvoice_UnallocatedGrid_DATA.CacheItem = RENNONOR.DataLayer.SupplierInvoice_Unallocated.Get(.SupplierID)
                    If Not SupplierInvoice_UnallocatedGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(SupplierInvoice_UnallocatedGrid_DATA.CacheItem, False, False)
                    .SupplierInvoice_UnallocatedGrid.ControlPermissions.RuntimePermissionType = PermissionType.Full
                    Dim data As System.Data.DataTable = SupplierInvoice_UnallocatedGrid_DATA.CacheItem.Data

                    'EXTEND DATATABLE
                    With data.Columns
                        .Add(New DataColumn(Fields.SupplierInvoice_UnallocatedGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        .Add(New DataColumn(Fields.SupplierInvoice_UnallocatedGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        .Add(New DataColumn(Fields.SupplierInvoice_UnallocatedGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        .Add(New DataColumn(Fields.SupplierInvoice_UnallocatedGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        .Add(New DataColumn(Fields.SupplierInvoice_UnallocatedGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = String.Empty})
                    End With

                    'RESTORE ERROR DATA AND REFRESH ORIGINAL GRID DATA WITH IT
                    If .SupplierInvoice_UnallocatedGrid.ErrorData IsNot Nothing Then
                        Dim problemRows As New System.Collections.Generic.List(Of String)
                        For Each errorRow As System.Data.DataRow In .SupplierInvoice_UnallocatedGrid.ErrorData.Rows
                            Dim errorID As System.Nullable(Of Integer) = errorRow.Field(Of System.Nullable(Of Integer))(Fields.SupplierInvoice_UnallocatedGrid_Columns.InvoiceID.ColumnName)
                            If errorID IsNot Nothing Then
                                ' As in the purchase order grid, a null InvoiceID never matches
                                ' and only the first matching row receives the saved values.
                                Dim rowsFound = (From row As System.Data.DataRow In data.Rows Where row.Field(Of System.Nullable(Of Integer))(Fields.SupplierInvoice_UnallocatedGrid_Columns.InvoiceID.ColumnName) = errorID Select row)
                                If Not rowsFound.Any() Then
                                    With errorRow.Field(Of String)(Fields.SupplierInvoice_UnallocatedGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        problemRows.Add(String.Format("{0}: {1}{2}{3}", Fields.SupplierInvoice_UnallocatedGrid_Columns.InvoiceID.ColumnName, errorID, vbCrLf, If(.Substring(.IndexOf("*")) & vbCrLf, "")))
                                    End With
                                Else
                                    data.Rows(data.Rows.IndexOf(rowsFound(0))).ItemArray = errorRow.ItemArray
                                End If
                            Else
                                ' Invoice rows without an InvoiceID are inserted at the top as new
                                ' rows.
                                Dim newRow = data.NewRow
                                newRow.ItemArray = errorRow.ItemArray
                                data.Rows.InsertAt(newRow, 0)
                            End If
                        Next
                        If problemRows.Count > 0 Then
                            MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, problemRows.ToArray)), False)
                        End If
                        ' Same rule as the purchase order grid: the button shows only if some
                        ' saved row found a place in the fresh data.
                        If .SupplierInvoice_UnallocatedGrid.ErrorData.Rows.Count > problemRows.Count Then
                            Fields.SupplierInvoice_UnallocatedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                        Else
                            Fields.SupplierInvoice_UnallocatedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        End If
                        .SupplierInvoice_UnallocatedGrid.IsDirty = True
                    Else
                        Fields.SupplierInvoice_UnallocatedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        .SupplierInvoice_UnallocatedGrid.IsDirty = False
                    End If
                    ' Cleared so the saved invoice rows are merged only once.
                    .SupplierInvoice_UnallocatedGrid.ErrorData = Nothing
                    .SupplierInvoice_UnallocatedGrid.RefreshGrid(data, Nothing)
                    .SupplierInvoice_UnallocatedGrid.ControlPermissions.DesignPermissionType = PermissionType.Full
                End If
                .SupplierInvoice_UnallocatedGrid.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        ''' <summary>
        ''' Takes the supplier name from the header text box, so it reflects the last
        ''' RefreshControls pass.
        ''' </summary>
        Public Function GetScreenSubTitle() As String
            Return CStr(_cfg.Fields.SupplierNameTextBox.Value)
        End Function
        ''' <summary>
        ''' Collects validation messages, shows them joined by line breaks, and returns True only
        ''' when the list is empty.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim errorMessages As New Generic.List(Of String)
                If errorMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorMessages), False)
                Return errorMessages.Count = 0
            End With

        End Function

    End Class

End Namespace
