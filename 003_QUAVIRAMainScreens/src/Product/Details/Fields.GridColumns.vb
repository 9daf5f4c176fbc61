' Holds GridColumn handles for three grids: product tag items, product varieties and per-location
' stock movement. Each grid gets its own nested structure with only Shared properties, so each
' handle is one value for the whole program, not per Fields instance. The properties start as
' Nothing, so they must be assigned before any code reads them.
Imports CloudStreet.WinForms.Controls.Grids

Namespace Product.Details
Partial Public Class Fields

    ''' <summary>
    ''' Declared as a structure but never instantiated for data; it serves only as a named group of
    ''' shared column handles.
    ''' </summary>
    Friend Structure ProductTagItemGrid_Columns
        ''' <summary>
        ''' The six COLUMN_ names from here to COLUMN_ERRORTEXT appear in all three structures, so
        ''' code working on validity, change, deletion and error columns can use the same names for
        ''' each grid.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property ProductID As GridColumn
        Public Shared Property SortOrder As GridColumn
        Public Shared Property ProductTagID As GridColumn
        Public Shared Property DeleteButton As GridColumn

        ''' <summary>
        ''' Up and down button columns sit beside SortOrder and DeleteButton; only the tag and
        ''' variety grids declare them.
        ''' </summary>
        Public Shared Property COLUMN_SORTORDERUPBUTTON As GridColumn
        Public Shared Property COLUMN_SORTORDERDOWNBUTTON As GridColumn
    End Structure
    ''' <summary>
    ''' Same layout as the tag grid, with VarietyID in place of ProductTagID.
    ''' </summary>
    Friend Structure ProductVarietyGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property ProductID As GridColumn
        Public Shared Property SortOrder As GridColumn
        Public Shared Property VarietyID As GridColumn
        Public Shared Property DeleteButton As GridColumn

        Public Shared Property COLUMN_SORTORDERUPBUTTON As GridColumn
        Public Shared Property COLUMN_SORTORDERDOWNBUTTON As GridColumn
    End Structure

    ''' <summary>
    ''' Unlike the other two grids, this one has no SortOrder or up/down button columns and ends
    ''' with GridDropdownButton.
    ''' </summary>
    Friend Structure Movement_LocationStockGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property IsBonded As GridColumn
        Public Shared Property IsOurLocation As GridColumn
        Public Shared Property LocationID As GridColumn
        Public Shared Property ProductID As GridColumn
        Public Shared Property StockTypeID As GridColumn
        Public Shared Property ProductFullName As GridColumn
        Public Shared Property LocationName As GridColumn
        Public Shared Property StockTypeName As GridColumn
        Public Shared Property StockLocationName As GridColumn
        Public Shared Property CurrentStockQty As GridColumn
        Public Shared Property PendingSaleQty As GridColumn
        Public Shared Property NetStockQty As GridColumn
        Public Shared Property DaysSinceLastSale As GridColumn
        Public Shared Property SalesDays As GridColumn
        Public Shared Property GridDropdownButton As GridColumn
    End Structure

End Class
End Namespace
