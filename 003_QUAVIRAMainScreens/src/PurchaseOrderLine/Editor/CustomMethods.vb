' Event handlers for a purchase order line editor that keep batch quantity, batch size, extra
' quantity, item quantity and line price consistent, and that run checks around saving. Choosing a
' supplier quote copies its batch size and price into the form and then calls CalcItemQty, which
' always finishes by calling CalcLinePrice; CalcBatchQty works the other way, from item quantity,
' and also ends in CalcLinePrice. Every method reads and writes controls through the Fields of the
' shared Configuration, and the three calculators change nothing until that configuration reports
' it is initialised. Main_PreSave asks the user to confirm a Rotation/Order No before saving.
' Main_PostSave recalculates line totals, order totals and current stock through the data layer,
' then may offer to write an edited batch price back to the supplier price.
Namespace PurchaseOrderLine.Editor
    Public Class CustomMethods
        Inherits CloudStreet.WinForms.Base.CustomMethods

#Region " Variables "

        ''' <summary>
        ''' Configuration passed to the constructor; it supplies the fields, the business logic and
        ''' the initialised flag that every method here relies on.
        ''' </summary>
        Private _cfg As Configuration

#End Region

#Region " Constructor "

        Friend Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Custom Methods "

        Friend Function SupplierQuoteIDComboBox_SelectedValueChanged(
                sender As Object, e As EventArgs
            ) As Common.Structures.ICustomMethodResult

            Dim fields As Fields = _cfg.Fields

            If fields.SupplierQuoteIDComboBox.SelectedValue.HasValue Then
                ' The selected row comes from the supplier price simple list, so a null batch size
                ' or price in that row leaves the field as Nothing.
                Dim row As DataRow = fields.SupplierQuoteIDComboBox.SelectedDataRow

                fields.BatchSizeTextBox.Value = row.Field(Of Integer?)(Common.DAL.Silos.SupplierPrice_SimpleList.Fields.BATCHSIZE)
                fields.BatchPriceTextBox.Value = row.Field(Of Decimal?)(Common.DAL.Silos.SupplierPrice_SimpleList.Fields.BATCHPRICE)
            Else
                ' With both fields cleared, CalcItemQty counts the batch size as 0, so item qty
                ' becomes just the extra qty and the line price is cleared.
                fields.BatchPriceTextBox.Value = Nothing
                fields.BatchSizeTextBox.Value = Nothing
            End If

            Dim result As Common.Structures.ICustomMethodResult

            'Recalc ItemQty
            result = Me.CalcItemQty(sender, e)
            ' Permissions are refreshed only after the whole recalculation chain has succeeded.
            If Not result.Success Then Return result

            'Main_RefreshControlPermissions
            _cfg.BusinessLogic.Main_RefreshControlPermissions()

            Return New Common.Structures.CustomMethodSuccess

        End Function

        Friend Function Main_PreSave(
            sender As Object, e As EventArgs
            ) As Common.Structures.ICustomMethodResult

            Dim fields As Fields = _cfg.Fields

            ' The prompt appears only when a Rotation/Order No is entered; any answer other than
            ' Yes cancels the save.
            If fields.DeliveryRotationNoTextBox.Value IsNot Nothing Then
                Dim res As DialogResult = CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo(
                    "You have entered a Rotation/Order No for this Purchase Order Line." & vbCrLf & vbCrLf &
                    "Once the items are marked as Delivered, the Rotation/Order No will not be editable." & vbCrLf & vbCrLf &
                    "Are you sure you want to continue and save with this Rotation/Order No?")
                If res <> DialogResult.Yes Then
                    Return New Common.Structures.CustomMethodCancel
                End If
            End If


            Return New Common.Structures.CustomMethodSuccess

        End Function

        Friend Function Main_PostSave(
                ByVal sender As Object, ByVal e As EventArgs,
                ByVal isTabSuccess As Boolean
            ) As Common.Structures.ICustomMethodResult

            Dim fields As Fields = _cfg.Fields

            ' If the tab save failed, no totals, stock or supplier prices are touched.
            If Not isTabSuccess Then
                Return New Common.Structures.CustomMethodCancel
            End If

            'update Totals for PurchaseOrderLine and PurchaseOrder
            Dim result As Common.DAL.Framework.ProcResult

            ' Each data layer call below stops at the first failure and returns its ProcResult
            ' wrapped as an error.
            result = Common.Helpers.RENNONOR.DataLayer.PurchaseOrderLine_CalcTotals.Execute(fields.PurchaseOrderID)
            If Not result.Success Then
                Return New Common.Structures.CustomMethodError(result)
            End If

            result = Common.Helpers.RENNONOR.DataLayer.PurchaseOrder_CalcTotals.Execute(fields.PurchaseOrderID)
            If Not result.Success Then
                Return New Common.Structures.CustomMethodError(result)
            End If

            'Recalc CurrentStock for PurchaseOrder
            result = Common.Helpers.RENNONOR.DataLayer.Movement_PopulateCurrentStock.Execute(
                productID:=Nothing,
                purchaseOrderID:=fields.PurchaseOrderID)
            If Not result.Success Then
                Return New Common.Structures.CustomMethodError(result)
            End If

            ' A Nothing batch price makes the comparison Nothing, which If treats as False, so no
            ' write-back is offered.
            If fields.SupplierQuoteIDComboBox.SelectedValue.HasValue AndAlso
                    fields.BatchPriceTextBox.Value > 0 Then

                'Update SupplierPrice if they changed the batchPrice in this line
                Dim recordset As Common.DAL.Framework.CacheItem = Common.Helpers.RENNONOR.DataLayer.SupplierPrice_List.Get(
                    batchSize:=fields.BatchSizeTextBox.Value,
                    productID:=fields.ProductIDComboBox.SelectedValue,
                    supplierQuoteID:=fields.SupplierQuoteIDComboBox.SelectedValue)
                If Not recordset.Success Then Return New Common.Structures.CustomMethodError(recordset)

                ' An empty result means there is no supplier price for this batch size, product
                ' and quote, so there is nothing to update.
                If Not recordset.IsEmpty Then
                    ' If the stored price is null, the comparison is Nothing and the prompt is
                    ' skipped.
                    If recordset.Data.Rows(0).Field(Of Decimal?)(Common.DAL.Silos.SupplierPrice_List.Fields.BATCHPRICE) <> fields.BatchPriceTextBox.Value Then
                        Dim res As DialogResult = CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo(
                         "Do you want to update the Supplier Case Price to match this Purchase Price?")
                        ' Declining returns a cancel result even though the totals and stock above
                        ' are already recalculated.
                        If res <> DialogResult.Yes Then
                            Return New Common.Structures.CustomMethodCancel
                        End If

                        'Update
                        result = Common.Helpers.RENNONOR.DataLayer.SupplierPrice_Update.Save(
                            batchPrice:=fields.BatchPriceTextBox.Value, batchSize:=fields.BatchSizeTextBox.Value,
                            productID:=fields.ProductIDComboBox.SelectedValue,
                            supplierPriceID:=recordset.Data.Rows(0).Field(Of Integer?)(Common.DAL.Silos.SupplierPrice_List.Fields.SUPPLIERPRICEID),
                            supplierQuoteID:=fields.SupplierQuoteIDComboBox.SelectedValue)
                        If Not result.Success Then
                            Return New Common.Structures.CustomMethodError(result)
                        End If

                    End If
                End If

            End If

            Return New Common.Structures.CustomMethodSuccess

        End Function

        Friend Function CalcItemQty(
            sender As Object, e As EventArgs
            ) As Common.Structures.ICustomMethodResult

            Dim fields As Fields = _cfg.Fields

            ' Until initialised, the quantity and price fields are left unchanged.
            If Not _cfg.IsInitialised Then
                Return New Common.Structures.CustomMethodSuccess
            End If

            ' Example: 3 batches of 12 plus 5 extra gives 41. A missing batch size counts as 0,
            ' but a Nothing batch qty or extra qty makes the item qty Nothing.
            fields.ItemQtyTextBox.Value =
                fields.BatchQtyTextBox.Value * CDec(If(fields.BatchSizeTextBox.Value, 0)) + fields.ExtraQtyTextBox.Value

            Dim result As Common.Structures.ICustomMethodResult

            result = Me.CalcLinePrice(sender, e)
            If Not result.Success Then
                Return result
            End If

            Return New Common.Structures.CustomMethodSuccess
        End Function

        Friend Function CalcBatchQty(
            sender As Object, e As EventArgs
            ) As Common.Structures.ICustomMethodResult

            Dim fields As Fields = _cfg.Fields

            If Not _cfg.IsInitialised Then
                Return New Common.Structures.CustomMethodSuccess
            End If

            ' A null batch size compares as Nothing and takes the Else branch, as zero does.
            If fields.BatchSizeTextBox.Value > 0 Then
                ' Example: item qty 41 with batch size 12 gives 3.41…, floored to 3; a Nothing
                ' item qty gives 0 batches.
                fields.BatchQtyTextBox.Value = Math.Floor(CDec(If(fields.ItemQtyTextBox.Value / CDec(fields.BatchSizeTextBox.Value), 0)))
            Else
                fields.BatchQtyTextBox.Value = Nothing
            End If

            ' Example: 41 - 3 × 12 = 5 extra. When the batch qty is Nothing, the product falls
            ' back to 0, so all items count as extra.
            fields.ExtraQtyTextBox.Value = fields.ItemQtyTextBox.Value - If(fields.BatchQtyTextBox.Value * fields.BatchSizeTextBox.Value, 0)

            Dim result As Common.Structures.ICustomMethodResult

            result = Me.CalcLinePrice(sender, e)
            If Not result.Success Then
                Return result
            End If

            Return New Common.Structures.CustomMethodSuccess
        End Function

        Friend Function CalcLinePrice(
                sender As Object, e As EventArgs
            ) As Common.Structures.ICustomMethodResult

            Dim fields As Fields = _cfg.Fields

            If Not _cfg.IsInitialised Then
                Return New Common.Structures.CustomMethodSuccess
            End If

            If fields.BatchSizeTextBox.Value > 0 Then
                ' Example: batch price 24.00 over batch size 12 gives a unit price of 2.00, and
                ' 2.00 × 41 = 82.00. A null price or qty gives 0, and midpoints round away from
                ' zero, so 0.125 becomes 0.13.
                fields.LinePriceTextBox.Value = Math.Round(If((fields.BatchPriceTextBox.Value / CDec(fields.BatchSizeTextBox.Value)) * fields.ItemQtyTextBox.Value, 0), 2, MidpointRounding.AwayFromZero)
            Else
                ' A zero or missing batch size clears the price instead of dividing by zero.
                fields.LinePriceTextBox.Value = Nothing
            End If

            Return New Common.Structures.CustomMethodSuccess
        End Function

#End Region

    End Class
End Namespace
