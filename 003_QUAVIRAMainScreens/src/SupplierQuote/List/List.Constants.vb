' String keys for the supplier quote list: filter data, tab and grid keys, one add button key, and
' grid button keys for viewing supplier prices and editing a quote.
Namespace SupplierQuote.List

    Module Constants
        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const ADDSUPPLIERQUOTEBUTTON As String = "ADDSUPPLIERQUOTEBUTTON"

        Public Const GRID_VIEWSUPPLIERPRICEBUTTON As String = "GRID_VIEWSUPPLIERPRICEBUTTON"
        Public Const GRID_EDITSUPPLIERQUOTEBUTTON As String = "GRID_EDITSUPPLIERQUOTEBUTTON"
    End Module

End Namespace
