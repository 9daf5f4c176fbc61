' Recalculates a stock-take grid row's quantity difference, line cost and cost difference whenever
' its actual quantity cell changes, using grid columns taken from the configuration passed in.
Namespace StockTake.Details
    Public Class CustomMethods
        Inherits CloudStreet.WinForms.Base.CustomMethods

        Private _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function Grid_CellValueChanged(sender As Object, column As CloudStreet.WinForms.Controls.Grids.GridColumn, row As CloudStreet.WinForms.Controls.Grids.GridRow) As QUAVIRA.Common.Structures.ICustomMethodResult
            With _cfg.Fields
                ' Only edits to the actual quantity column trigger recalculation; any other column
                ' goes straight to the success result.
                If column Is .Grid_Columns.ActualItemQty Then
                    Dim actualItemQty As Decimal? = row.Value(.Grid_Columns.ActualItemQty)
                    Dim expectedItemQty As Decimal? = row.Value(.Grid_Columns.ExpectedItemQty)
                    Dim itemCostPrice As Decimal? = row.Value(.Grid_Columns.ItemCostPrice)
                    ' With nullable operands, an empty cell makes the result Nothing, which blanks
                    ' the derived cells.
                    Dim itemDifference As Decimal? = actualItemQty - expectedItemQty
                    Dim lineCostPrice As Decimal? = actualItemQty * itemCostPrice
                    Dim costPriceDifference As Decimal?
                    ' When the expected quantity is Nothing this test is not True, so the Else
                    ' branch runs. With actual 8, expected 10 and cost 2.5, the difference is -2,
                    ' the line cost is 20 and the cost difference is -5. With expected 0, the cost
                    ' difference is the whole line cost.
                    If expectedItemQty > 0 Then
                        costPriceDifference = (actualItemQty - expectedItemQty) * itemCostPrice
                    Else
                        costPriceDifference = lineCostPrice
                    End If
                    row.Value(.Grid_Columns.ItemQtyDifference) = itemDifference
                    row.Value(.Grid_Columns.LineCostPrice) = lineCostPrice
                    row.Value(.Grid_Columns.CostPriceDifference) = costPriceDifference
                End If
            End With
            Return New QUAVIRA.Common.Structures.CustomMethodSuccess()
        End Function

    End Class
End Namespace
