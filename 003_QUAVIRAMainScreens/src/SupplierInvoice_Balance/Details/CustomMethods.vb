' Backs a screen that reconciles unallocated supplier invoices against unallocated purchase
' orders. The two grid handlers keep selection one-to-many: once one grid has more than one row
' ticked, ticking a row in the other grid clears that grid's other ticks. Each handler then writes
' the sum of its grid's selected TotalUnallocatedAmt into a total text box. PostRefresh zeroes
' both totals. Main_Save relies on those totals being current; it validates the selection, asks
' for confirmation, and then saves every invoice/PO pair.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports System.Windows.Forms
Imports QUAVIRA.Common.DAL.Silos

Namespace SupplierInvoice_Balance.Details
    Public Class CustomMethods
        Inherits CloudStreet.WinForms.Base.CustomMethods


#Region " Constructors "

        ''' <summary>
        ''' Supplies the grids and total text boxes that every method here reads and writes.
        ''' </summary>
        Private _cfg As Configuration

        Friend Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Methods "

        Friend Function PostRefresh() As ICustomMethodResult
            With _cfg.Fields
                ' After a refresh the totals stay 0 until a grid cell change recomputes them, and
                ' Main_Save compares these values.
                .SupplierInvoiceTotalTextBox.Value = 0
                .PurchaseOrderTotalTextBox.Value = 0
            End With
            Return New CustomMethodSuccess
        End Function

        Friend Function SupplierInvoice_UnallocatedGrid_CellValueChanged(sender As Object, column As GridColumn, row As GridRow) As ICustomMethodResult
            With _cfg.Fields
                ' WFSV.IsSuppressEvents stays True while the loop edits rows and is set back to
                ' False before the total is written.
                WFSV.IsSuppressEvents = True
                For Each rw As DataRow In .SupplierInvoice_UnallocatedGrid.Data.Rows
                    ' Deselection happens only when more than one PO is selected. It clears every
                    ' invoice except the one just changed, so many POs can pair with a single
                    ' invoice. With one or no PO selected, any number of invoices may stay ticked.
                    If GeneralHelpers.Filter(.PurchaseOrder_UnallocatedGrid.Data, Fields.PurchaseOrder_UnallocatedGrid_Columns.IsSelected.ColumnName, True).Rows.Count > 1 _
                       AndAlso rw.Field(Of Integer?)(Fields.SupplierInvoice_UnallocatedGrid_Columns.InvoiceID.ColumnName) <> row.Value(Fields.SupplierInvoice_UnallocatedGrid_Columns.InvoiceID) Then
                        rw.SetField(Fields.SupplierInvoice_UnallocatedGrid_Columns.IsSelected.ColumnName, False)
                    End If
                    ' Mirrors each row's selection into its changed flag, so rows are marked
                    ' changed exactly when they are selected.
                    rw.SetField(Fields.SupplierInvoice_UnallocatedGrid_Columns.COLUMN_HASCHANGED.ColumnName, rw.Field(Of Boolean)(Fields.SupplierInvoice_UnallocatedGrid_Columns.IsSelected.ColumnName))
                Next
                WFSV.IsSuppressEvents = False

                ' For example, two selected invoices of 120 and 80 give a total of 200.
                .SupplierInvoiceTotalTextBox.Value = GeneralHelpers.Sum(Of Decimal?)(GeneralHelpers.Filter(.SupplierInvoice_UnallocatedGrid.Data, Fields.SupplierInvoice_UnallocatedGrid_Columns.IsSelected.ColumnName, True), Fields.SupplierInvoice_UnallocatedGrid_Columns.TotalUnallocatedAmt.ColumnName)
            End With
            Return New CustomMethodSuccess
        End Function

        Friend Function PurchaseOrder_UnallocatedGrid_CellValueChanged(sender As Object, column As GridColumn, row As GridRow) As ICustomMethodResult
            With _cfg.Fields
                WFSV.IsSuppressEvents = True
                For Each rw As DataRow In .PurchaseOrder_UnallocatedGrid.Data.Rows
                    ' This handler is the mirror of the invoice handler. If more than one invoice
                    ' is selected, only the PO just changed stays ticked.
                    If GeneralHelpers.Filter(.SupplierInvoice_UnallocatedGrid.Data, Fields.SupplierInvoice_UnallocatedGrid_Columns.IsSelected.ColumnName, True).Rows.Count > 1 Then
                        If rw.Field(Of Integer?)(Fields.PurchaseOrder_UnallocatedGrid_Columns.PurchaseOrderID.ColumnName) <> row.Value(Fields.PurchaseOrder_UnallocatedGrid_Columns.PurchaseOrderID) Then
                            rw.SetField(Fields.PurchaseOrder_UnallocatedGrid_Columns.IsSelected.ColumnName, False)
                        End If
                    End If
                    rw.SetField(Fields.PurchaseOrder_UnallocatedGrid_Columns.COLUMN_HASCHANGED.ColumnName, rw.Field(Of Boolean)(Fields.PurchaseOrder_UnallocatedGrid_Columns.IsSelected.ColumnName))
                Next
                WFSV.IsSuppressEvents = False

                .PurchaseOrderTotalTextBox.Value = GeneralHelpers.Sum(Of Decimal?)(GeneralHelpers.Filter(.PurchaseOrder_UnallocatedGrid.Data, Fields.PurchaseOrder_UnallocatedGrid_Columns.IsSelected.ColumnName, True), Fields.PurchaseOrder_UnallocatedGrid_Columns.TotalUnallocatedAmt.ColumnName)
            End With
            Return New CustomMethodSuccess
        End Function

        Friend Function Main_Save() As ICustomMethodResult
            With _cfg.Fields
                ' Both tables contain only the ticked rows, and the loops below work from them.
                Dim InvoicesToReconcile As DataTable = GeneralHelpers.Filter(.SupplierInvoice_UnallocatedGrid.Data, Fields.SupplierInvoice_UnallocatedGrid_Columns.IsSelected.ColumnName, True)
                Dim POsToReconcile As DataTable = GeneralHelpers.Filter(.PurchaseOrder_UnallocatedGrid.Data, Fields.PurchaseOrder_UnallocatedGrid_Columns.IsSelected.ColumnName, True)

                If InvoicesToReconcile.Rows.Count = 0 OrElse POsToReconcile.Rows.Count = 0 Then Return New CustomMethodValidation("At least one Purchase Order and Supplier Invoice must be selected for Reconciliation.")

                Dim MinInvoiceAmount As Decimal? = GeneralHelpers.Min(Of Decimal?)(InvoicesToReconcile, Fields.SupplierInvoice_UnallocatedGrid_Columns.TotalUnallocatedAmt.ColumnName)
                Dim MaxInvoiceAmount As Decimal? = GeneralHelpers.Max(Of Decimal?)(InvoicesToReconcile, Fields.SupplierInvoice_UnallocatedGrid_Columns.TotalUnallocatedAmt.ColumnName)
                Dim MinPOAmount As Decimal? = GeneralHelpers.Min(Of Decimal?)(POsToReconcile, Fields.PurchaseOrder_UnallocatedGrid_Columns.TotalUnallocatedAmt.ColumnName)
                Dim MaxPOAmount As Decimal? = GeneralHelpers.Max(Of Decimal?)(POsToReconcile, Fields.PurchaseOrder_UnallocatedGrid_Columns.TotalUnallocatedAmt.ColumnName)


                ' A selection mixing signs is rejected. For example, invoices of -50 and 200 give
                ' a minimum below 0 and a maximum above 0.
                If (MinInvoiceAmount < 0 AndAlso MaxInvoiceAmount > 0) OrElse (MinInvoiceAmount > 0 AndAlso MaxInvoiceAmount < 0) Then Return New CustomMethodValidation("When matching multiple Supplier Invoices, debits and credits cannot be matched in one operation. Please match the Supplier Invoice credit values first, then the debits.")
                If (MinPOAmount < 0 AndAlso MaxPOAmount > 0) OrElse (MinPOAmount > 0 AndAlso MaxPOAmount < 0) Then Return New CustomMethodValidation("When matching multiple Purchase Orders, debits and credits cannot be matched in one operation. Please match the Purchase Order credit values first, then the debits.")
                ' These checks compare the text box totals and not the filtered tables. With two
                ' POs totalling 300 against an invoice total of 250, the save is rejected.
                If POsToReconcile.Rows.Count > 1 AndAlso .PurchaseOrderTotalTextBox.Value > .SupplierInvoiceTotalTextBox.Value Then Return New CustomMethodValidation("When matching multiple Purchase Orders, the total cannot exceed the total of the Invoices")
                If InvoicesToReconcile.Rows.Count > 1 AndAlso .SupplierInvoiceTotalTextBox.Value > .PurchaseOrderTotalTextBox.Value Then Return New CustomMethodValidation("When matching multiple Invoices, the total cannot exceed the total of the Purchase Orders")

                ' Cancelling returns before any data call, so nothing is saved.
                If MessageBoxHelper.ShowOKCancel("This action will permanently match the selected Invoices. Are you sure you want to continue?") <> DialogResult.OK Then Return New CustomMethodCancel

                Dim poID As Integer
                Dim invoiceID As Integer
                Dim result As DAL.Framework.ProcResult

                ' Every selected invoice is paired with every selected PO. Because of the grid
                ' rules, one side has at most one row whenever the other has several. For example,
                ' 3 invoices and 1 PO give 3 Save calls and 3 CalcTotals calls.
                For Each invoiceRow As DataRow In InvoicesToReconcile.Rows
                    For Each poRow As DataRow In POsToReconcile.Rows
                        ' IDs are read through the DAL field names, not the grid column names, and
                        ' .Value assumes neither ID is null.
                        poID = poRow.Field(Of Integer?)(DAL.Silos.PurchaseOrder_Unallocated.Fields.PURCHASEORDERID).Value
                        invoiceID = invoiceRow.Field(Of Integer?)(DAL.Silos.SupplierInvoice_Unallocated.Fields.INVOICEID).Value

                        result = RENNONOR.DataLayer.SupplierInvoiceReconciliation.Save(invoiceID, poID)
                        ' The first failure returns at once, so later pairs are never processed.
                        ' Pairs saved before it have already gone through Save and CalcTotals.
                        If (Not result.Success) Then Return New CustomMethodError(result)

                        ' The PO's totals are recalculated straight after each pairing is saved,
                        ' before the next pair.
                        result = RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(poID, Nothing)
                        If (Not result.Success) Then Return New CustomMethodError(result)

                    Next
                Next
            End With
            Return New CustomMethodSuccess
        End Function

#End Region

    End Class
End Namespace
