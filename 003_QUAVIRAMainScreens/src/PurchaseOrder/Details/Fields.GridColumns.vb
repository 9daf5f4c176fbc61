' Declares, inside the Fields partial class, three structures that serve only as holders of shared
' GridColumn slots, one structure per grid: purchase order lines, delivery order lines and
' purchase order line deliveries. None of the structures has instance members, so creating an
' instance of one gives nothing useful. Every property is Shared, which means there is one value
' per structure for the whole application. Each property starts as Nothing until some code assigns
' a GridColumn to it, so any code that reads a column must run after that assignment.
Option Strict On
Option Explicit On
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Panels
Imports CloudStreet.WinForms.Labels
Namespace PurchaseOrder.Details

    Partial Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields

#Region " COMMAND GRID COLUMNS "

        Friend Structure PurchaseOrderLineGrid_Columns

            ''' <summary>
            ''' The six COLUMN_ properties repeat the same status and error names in each structure,
            ''' so the bookkeeping columns look the same across the grids; the third structure
            ''' carries only the first two of them.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' These properties have no access modifier, but they are still Public because that is
            ''' the default for members of a Structure, so they are as visible as the COLUMN_
            ''' properties above.
            ''' </summary>
            Shared Property PurchaseOrderID As GridColumn
            Shared Property PurchaseOrderLineID As GridColumn
            Shared Property TrafficLightID As GridColumn
            Shared Property PurchaseOrderLineNoText As GridColumn
            Shared Property StockTypeName As GridColumn
            Shared Property DeliveryLocationName As GridColumn
            Shared Property ProductFullName As GridColumn
            Shared Property SupplierQuoteName As GridColumn
            Shared Property BatchSize As GridColumn
            Shared Property CurrencyCode As GridColumn
            Shared Property BatchPrice As GridColumn
            Shared Property BatchQty As GridColumn
            Shared Property ExtraQty As GridColumn
            Shared Property LinePrice As GridColumn
            Shared Property ShortNotes As GridColumn

            Shared Property EditPurchaseOrderLineButton As GridColumn
            Shared Property DeleteButton As GridColumn

        End Structure

        Friend Structure DeliveryOrderLineGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property DeliveryOrderLineID As GridColumn
            Public Shared Property PurchaseOrderID As GridColumn
            Public Shared Property CollectionDate As GridColumn
            Public Shared Property DeliveryServiceLevelName As GridColumn
            Public Shared Property ShortCollectionLocation As GridColumn
            Public Shared Property ShortDeliveryLocation As GridColumn
            Public Shared Property PurchaseOrderNoText As GridColumn
            Public Shared Property TotalItemQty As GridColumn
            Public Shared Property CurrencyCode As GridColumn
            Public Shared Property LinePrice As GridColumn
            Public Shared Property RedsExcVAT As GridColumn
            Public Shared Property ItemDeliveryCost As GridColumn
            Public Shared Property ItemRedsCost As GridColumn

            Public Shared Property EditDeliveryOrderLineButton As GridColumn
        End Structure

        Friend Partial Structure PurchaseOrderLine_DeliveryGrid_Columns

            ''' <summary>
            ''' The structure is declared Partial, so other partial declarations of the same name
            ''' can add more members, and the compiler merges them into one type.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn

        End Structure

#End Region

#Region " COMMAND GRID ENUMS "

#End Region

#Region " BANNER GRID COLUMNS "

#End Region

#Region " BANNER GRID ENUMS "
#End Region

    End Class

End Namespace
