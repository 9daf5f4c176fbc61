' Reconciles client receipts against sales orders. Rows are ticked in two grids of unallocated
' items, and each grid's change handler keeps the selection one-to-many and refreshes a running
' total. Main_Save checks the selection and then writes each receipt/order pair. The two total
' text boxes are shared state: PostRefresh zeroes them, the change handlers recompute them, and
' Main_Save reads them for its overpayment checks. Every handler reports back to the base
' framework as an ICustomMethodResult: success, validation, cancel or error.
Imports CloudStreet.WinForms.Base
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos

Namespace ClientReceipt_Balance.Details
    ''' <summary>
    ''' Custom handlers for the screen; each one works through _cfg.Fields, so the Configuration
    ''' given to the constructor must be set before any handler runs.
    ''' </summary>
    Public Class CustomMethods
        Inherits CloudStreet.WinForms.Base.CustomMethods
#Region " BOILERPLATE "
        ''' <summary>
        ''' Its Fields give access to both grids, both total text boxes and the ClientID used when
        ''' saving.
        ''' </summary>
        Private _cfg As Configuration
        Friend Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub
#End Region
#Region " CUSTOM METHODS "
        Friend Function PostRefresh() As ICustomMethodResult
            With _cfg.Fields
                .ClientReceiptTotalTextBox.Value = 0 'Must be initialised to include any debits in the list
                .SalesOrderTotalTextBox.Value = 0 'Must be initialised to include any debits in the list
                Return New CustomMethodSuccess()
            End With
        End Function

        Friend Function ClientReceipt_UnallocatedGrid_CellValueChanged(ByVal sender As Object, ByVal column As CloudStreet.WinForms.Controls.Grids.GridColumn, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow) As ICustomMethodResult
            With _cfg.Fields
                'SELECTION LOGIC (IF MORE THAN ONE SALES ORDER IS SELECTED, UNTICK THE OTHER RECEIPTS AND SET "COLUMN HAS CHANGED" SO ONLY ONE RECEIPT CAN BE RECONCILED AT ONCE)
                '-----------------------------------------------------------------------------------------------------------------------------------------------------------
                CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
                ' This block only runs when several sales orders are ticked; every other receipt
                ' is then unticked, so one receipt pays many orders. The changed row keeps the
                ' state the user gave it, so unticking that row here leaves no receipt ticked.
                If .SalesOrder_UnallocatedGrid.Data.Filter(Fields.SalesOrder_UnallocatedGrid_Columns.IsSelected.ColumnName, True).Rows.Count > 1 Then
                    For Each dr As DataRow In .ClientReceipt_UnallocatedGrid.Data.Rows
                        ' A row whose ClientReceiptID is Nothing compares as Nothing, which If
                        ' treats as False, so that row is never unticked.
                        If dr.Field(Of Integer?)(Fields.ClientReceipt_UnallocatedGrid_Columns.ClientReceiptID.ColumnName) <> row.Value(Fields.ClientReceipt_UnallocatedGrid_Columns.ClientReceiptID) Then dr.SetField(Fields.ClientReceipt_UnallocatedGrid_Columns.IsSelected.ColumnName, False)
                        ' COLUMN_HASCHANGED is set to match IsSelected on every row, ticked or
                        ' not, not only on the rows unticked above.
                        dr.SetField(Fields.ClientReceipt_UnallocatedGrid_Columns.COLUMN_HASCHANGED.ColumnName, dr.Field(Of Boolean)(Fields.ClientReceipt_UnallocatedGrid_Columns.IsSelected.ColumnName))
                    Next
                End If
                CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
                ' Sums TotalUnallocatedAmt over the ticked receipts, so ticked amounts 100 and -20
                ' give 80. Main_Save reads this value in its overpayment checks.
                .ClientReceiptTotalTextBox.Value = .ClientReceipt_UnallocatedGrid.Data.Filter(Fields.ClientReceipt_UnallocatedGrid_Columns.IsSelected.ColumnName, True).Sum(Of Decimal?)(Fields.ClientReceipt_UnallocatedGrid_Columns.TotalUnallocatedAmt.ColumnName)
                Return New CustomMethodSuccess()
            End With
        End Function

        Friend Function SalesOrder_UnallocatedGrid_CellValueChanged(ByVal sender As Object, ByVal column As CloudStreet.WinForms.Controls.Grids.GridColumn, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow) As ICustomMethodResult
            With _cfg.Fields
                'SELECTION LOGIC (IF MORE THAN ONE CLIENT RECEIPT IS SELECTED, UNTICK THE OTHER ORDERS AND SET "COLUMN HAS CHANGED" SO ONLY ONE ORDER CAN BE RECONCILED AT ONCE)
                '-----------------------------------------------------------------------------------------------------------------------------------------------------------
                CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
                ' Mirror of the receipt handler: when several receipts are ticked, every order
                ' other than the changed one is unticked, so many receipts pay one order.
                If .ClientReceipt_UnallocatedGrid.Data.Filter(Fields.ClientReceipt_UnallocatedGrid_Columns.IsSelected.ColumnName, True).Rows.Count > 1 Then
                    For Each dr As DataRow In .SalesOrder_UnallocatedGrid.Data.Rows
                        If dr.Field(Of Integer?)(Fields.SalesOrder_UnallocatedGrid_Columns.SalesOrderID.ColumnName) <> row.Value(Fields.SalesOrder_UnallocatedGrid_Columns.SalesOrderID) Then dr.SetField(Fields.SalesOrder_UnallocatedGrid_Columns.IsSelected.ColumnName, False)
                        dr.SetField(Fields.SalesOrder_UnallocatedGrid_Columns.COLUMN_HASCHANGED.ColumnName, dr.Field(Of Boolean)(Fields.SalesOrder_UnallocatedGrid_Columns.IsSelected.ColumnName))
                    Next
                End If
                CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

                ' Recomputed after events are switched back on; ticked orders of 60 and 50 give
                ' 110.
                .SalesOrderTotalTextBox.Value = .SalesOrder_UnallocatedGrid.Data.Filter(Fields.SalesOrder_UnallocatedGrid_Columns.IsSelected.ColumnName, True).Sum(Of Decimal?)(Fields.SalesOrder_UnallocatedGrid_Columns.TotalUnallocatedAmt.ColumnName)
                Return New CustomMethodSuccess()
            End With
        End Function

        Friend Function Main_Save() As ICustomMethodResult
            With _cfg.Fields
                'DO CHECKS
                '-------------------------------------------------------------------------------------------
                Dim selectedReceiptData As DataTable = .ClientReceipt_UnallocatedGrid.Data.Filter(Fields.ClientReceipt_UnallocatedGrid_Columns.IsSelected.ColumnName, True)
                Dim selectedOrderData As DataTable = .SalesOrder_UnallocatedGrid.Data.Filter(Fields.SalesOrder_UnallocatedGrid_Columns.IsSelected.ColumnName, True)
                Dim res As ProcResult = Nothing
                ' Both sides need at least one ticked row, because each save pairs one receipt
                ' with one order.
                If selectedReceiptData.Rows.Count = 0 OrElse selectedOrderData.Rows.Count = 0 Then
                    Return New CustomMethodValidation("At least one Sales Invoice and Receipt must be selected for Reconciliation.")
                End If

                'Check if we need to reconcile debits and credits
                Dim minReceiptAmt As Decimal? = selectedReceiptData.Min(Of Decimal?)(Fields.ClientReceipt_UnallocatedGrid_Columns.TotalUnallocatedAmt.ColumnName)
                Dim maxReceiptAmt As Decimal? = selectedReceiptData.Max(Of Decimal?)(Fields.ClientReceipt_UnallocatedGrid_Columns.TotalUnallocatedAmt.ColumnName)
                Dim minSalesOrderAmt As Decimal? = selectedOrderData.Min(Of Decimal?)(Fields.SalesOrder_UnallocatedGrid_Columns.TotalUnallocatedAmt.ColumnName)
                Dim maxSalesOrderAmt As Decimal? = selectedOrderData.Max(Of Decimal?)(Fields.SalesOrder_UnallocatedGrid_Columns.TotalUnallocatedAmt.ColumnName)

                'You can't match debits and credits for a receipt
                If (minReceiptAmt < 0 AndAlso maxReceiptAmt > 0) OrElse (minReceiptAmt > 0 AndAlso maxReceiptAmt < 0) Then
                    Return New CustomMethodValidation("When matching multiple Client Receipts, debits and credits cannot be matched in one operation. Please match the Client Receipt credit values first, then the debits.")
                End If
                'You can't match debits and credits for an orders
                If (minSalesOrderAmt < 0 AndAlso maxSalesOrderAmt > 0) OrElse (minSalesOrderAmt > 0 AndAlso maxSalesOrderAmt < 0) Then
                    Return New CustomMethodValidation("When matching multiple Sales Orders, debits and credits cannot be matched in one operation. Please match the Sales Order credit values first, then the debits.")
                End If

                'Check for overpayments
                If selectedOrderData.Rows.Count > 1 AndAlso .SalesOrderTotalTextBox.Value > .ClientReceiptTotalTextBox.Value Then Return New CustomMethodValidation("When matching multiple Sales Orders, the total cannot exceed the total of the Receipts/Payments")
                ' The same rule applies the other way round when several receipts are ticked. When
                ' exactly one row is ticked on each side, neither check applies.
                If selectedReceiptData.Rows.Count > 1 AndAlso .ClientReceiptTotalTextBox.Value > .SalesOrderTotalTextBox.Value Then Return New CustomMethodValidation("When matching multiple Receipts/Payments, the total cannot exceed the total of the Sales Orders")
                ' Nothing is written until the user confirms; any answer other than OK returns
                ' CustomMethodCancel.
                If CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOKCancel("This action will permanently match the selected Receipts/Payments. Are you sure you want to continue?") <> DialogResult.OK Then Return New CustomMethodCancel()

                'DO SAVE
                '-------------------------------------------------------------------------------------------
                Dim soID As Integer
                Dim crID As Integer
                ' Every ticked receipt is paired with every ticked order. Under the selection
                ' rules one side is normally a single row, so this works out one-to-many.
                For Each crRow As DataRow In selectedReceiptData.Rows
                    For Each soRow As DataRow In selectedOrderData.Rows
                        ' Calling .Value on an empty Integer? throws, so a ticked row with no ID
                        ' stops the save with an exception rather than a CustomMethodError.
                        soID = soRow.Field(Of Integer?)(SalesOrder_Unallocated.Fields.SALESORDERID).Value
                        crID = crRow.Field(Of Integer?)(ClientReceipt_Unallocated.Fields.CLIENTRECEIPTID).Value
                        res = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.ClientReceiptReconciliation.Save(crID, soID)
                        ' On failure the client balance is still recalculated before returning, so
                        ' it reflects the pairs saved in earlier iterations; nothing here undoes
                        ' those pairs.
                        If Not res.Success Then
                            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_CalcBalance.Execute(.ClientID)
                            Return New CustomMethodError(res)
                        End If
                        ' Order totals are recalculated after each pair, so an order matched to
                        ' several receipts is recalculated once per receipt.
                        res = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.SalesOrder_CalcTotals.Execute(soID)
                        If Not res.Success Then
                            QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_CalcBalance.Execute(.ClientID)
                            Return New CustomMethodError(res)
                        End If
                    Next
                Next
                ' The client balance is recalculated once, after all pairs, or before returning if
                ' any pair failed.
                res = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Client_CalcBalance.Execute(.ClientID)
                ' If this final recalculation fails, the reconciliations are already saved and
                ' only the error is returned.
                If Not res.Success Then Return New CustomMethodError(res)

                Return New CustomMethodSuccess()
            End With
        End Function
#End Region
    End Class
End Namespace
