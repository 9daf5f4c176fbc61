' Holds the GridColumn objects that the sales analysis details code uses to reach the columns of
' two grids, as shared properties of two nested structures: Grid_Columns and
' SalesAnalysis_EmailAddressGrid_Columns. No column is created here. Each property stays Nothing
' until some code assigns it, so reading one before that assignment gives Nothing. Because every
' property is Shared, all Fields instances and all code in the application read and write the same
' column objects.
Imports CloudStreet.WinForms.Controls.Grids
Namespace SalesOrderLine_SalesAnalysis.Details
Partial Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    Partial Friend Structure Grid_Columns
        ''' <summary>
        ''' Each Shared property holds one value for the whole application, so assigning a different
        ''' GridColumn here replaces it for every reader of Grid_Columns.
        ''' </summary>
        Public Shared Property IsVindies As GridColumn
        Public Shared Property IsVoucher As GridColumn
        Public Shared Property MaxProductStrength As GridColumn
        Public Shared Property MinProductStrength As GridColumn
        Public Shared Property PaymentMethodID As GridColumn
        Public Shared Property ProducerID As GridColumn
        Public Shared Property ProductCategoryID As GridColumn
        Public Shared Property ProductID As GridColumn
        Public Shared Property ProductSubCategoryID As GridColumn
        Public Shared Property ProductTagID As GridColumn
        Public Shared Property ProductTypeID As GridColumn
        Public Shared Property RegionID As GridColumn
        Public Shared Property SaleByUID As GridColumn
        Public Shared Property SalesOrderCreditLineID As GridColumn
        Public Shared Property SalesOrderID As GridColumn
        Public Shared Property SalesOrderLineID As GridColumn
        Public Shared Property StockTypeID As GridColumn
        Public Shared Property SupplierID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property VarietyID As GridColumn
        ''' <summary>
        ''' The name and display columns below follow the same rule as the ID columns above: one
        ''' shared slot each, Nothing until assigned.
        ''' </summary>
        Public Shared Property ClientName As GridColumn
        Public Shared Property ProductFullName As GridColumn
        Public Shared Property StockTypeName As GridColumn
        Public Shared Property LineTypeName As GridColumn
        Public Shared Property LineMarginPercent As GridColumn
        Public Shared Property LineMargin As GridColumn
        Public Shared Property ItemQty As GridColumn
        Public Shared Property ItemPriceExcVAT As GridColumn
        Public Shared Property ItemCostPrice As GridColumn
        Public Shared Property LinePriceIncVAT As GridColumn
        Public Shared Property LinePriceExcVAT As GridColumn
        Public Shared Property LineCostPrice As GridColumn
        Public Shared Property DiscPercent As GridColumn
        Public Shared Property ClientTypeName As GridColumn
        Public Shared Property SaleByUserDisplayName As GridColumn
        Public Shared Property IsCredit As GridColumn
        Public Shared Property IsDelivery As GridColumn
        Public Shared Property OrderContactEmail As GridColumn
        Public Shared Property InvoicePostcode As GridColumn
        Public Shared Property DeliveryPostcode As GridColumn
        Public Shared Property SalesOrderNo As GridColumn
        Public Shared Property OrderDateTime As GridColumn
        Public Shared Property OrderStatusName As GridColumn
        Public Shared Property AccountManagerUserDisplayName As GridColumn
        Public Shared Property SaleLocationName As GridColumn
        Public Shared Property DispatchLocationName As GridColumn
        Public Shared Property SellingClientName As GridColumn
        Public Shared Property ColourName As GridColumn
        Public Shared Property ProductTypeName As GridColumn
        Public Shared Property ProductCategoryName As GridColumn
        Public Shared Property ProductSubCategoryName As GridColumn
        Public Shared Property ProducerName As GridColumn
        Public Shared Property ProductStrength As GridColumn
        ''' <summary>
        ''' GridDropdownButton is declared exactly like the data columns, so it too is a shared
        ''' GridColumn that holds Nothing until set.
        ''' </summary>
        Public Shared Property GridDropdownButton As GridColumn
    End Structure

    Partial Friend Structure SalesAnalysis_EmailAddressGrid_Columns
        ''' <summary>
        ''' These properties are independent of those in Grid_Columns, so assigning a column here
        ''' changes nothing in the other structure, and the reverse holds too.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        ''' <summary>
        ''' AccountManagerUID and ClientID exist only in this structure, while Grid_Columns holds
        ''' AccountManagerUserDisplayName and ClientName. Code that needs either ID column must
        ''' therefore go through SalesAnalysis_EmailAddressGrid_Columns.
        ''' </summary>
        Public Shared Property AccountManagerUID As GridColumn
        Public Shared Property ClientID As GridColumn
    End Structure
End Class
End Namespace
