' Holds the column objects for three grids on the sales order details screen: the VCIS
' receipt/dispatch line grid, the client receipt reconciliation grid and the dispatch line grid.
' Each group is a Friend Structure whose members are all Shared GridColumn properties, so code
' reads them through the type name and never needs an instance. Because the properties are Shared,
' every Fields instance in the process reads and writes the same column objects. Each property
' holds Nothing until something assigns it.
Imports CloudStreet.WinForms.Interfaces

Namespace SalesOrder.Details
    Partial Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Columns for the VCIS sales order line grid. The first six COLUMN_ members appear with
        ''' the same names in all three structures here, followed by that grid's own data columns.
        ''' </summary>
        Friend Structure SalesOrderLine_VCISGrid_Columns
            ''' <summary>
            ''' Like every member here, this is a Shared auto-property. Assigning it for one grid
            ''' replaces the column that all other Fields instances see, so two open screens cannot
            ''' keep separate column objects through these properties.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' SalesOrderID and SalesOrderLineID also exist in SalesOrderLine_DispatchGrid_Columns,
            ''' but as separate Shared properties, so assigning one never sets the other.
            ''' </summary>
            Public Shared Property SalesOrderID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property SalesOrderLineID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductFullName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property DispatchRotationNo As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ItemQty As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property CasePriceExcVAT As CloudStreet.WinForms.Controls.Grids.GridColumn
        End Structure

        ''' <summary>
        ''' Columns for the client receipt reconciliation grid. Unlike the two line grids, it has
        ''' both IsPayment and IsReceipt columns next to ReceiptAmt and AllocatedAmt. It also has a
        ''' GridDropdownButton column.
        ''' </summary>
        Friend Structure ClientReceiptReconciliationGrid_Columns
            Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ClientReceiptID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsPayment As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property IsReceipt As CloudStreet.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' This SalesOrderID is its own Shared property and is independent of the same-named
            ''' members in the other two structures.
            ''' </summary>
            Public Shared Property SalesOrderID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ClientName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ReceiptDateTime As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property PaymentMethodName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property VoucherNo As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ReceiptAmt As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property AllocatedAmt As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property GridDropdownButton As CloudStreet.WinForms.Controls.Grids.GridColumn
        End Structure

        ''' <summary>
        ''' Columns for the dispatch line grid. ProductFullName and ItemQty share names with the
        ''' VCIS structure, yet each is a distinct Shared property holding its own column.
        ''' </summary>
        Friend Structure SalesOrderLine_DispatchGrid_Columns
            Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property SalesOrderID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property SalesOrderLineID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property TrafficLightID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property SalesOrderLineNoText As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductFullName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ProductCode As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ItemQty As CloudStreet.WinForms.Controls.Grids.GridColumn
            ''' <summary>
            ''' DispatchQty, OutstandingQty and ReturnQty are only column slots; these declarations
            ''' enforce no relation between their values.
            ''' </summary>
            Public Shared Property DispatchQty As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property OutstandingQty As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property ReturnQty As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property DeliveryStatusName As CloudStreet.WinForms.Controls.Grids.GridColumn
        End Structure

    End Class
End Namespace
