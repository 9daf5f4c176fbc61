' String keys for the supplier invoice list: filter data, tab and grid keys, add and export button
' keys, and one grid edit button key.
Namespace SupplierInvoice.List

    Module Constants
        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const ADDSUPPLIERINVOICEBUTTON As String = "ADDSUPPLIERINVOICEBUTTON"
        Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

        Public Const GRID_EDITSUPPLIERINVOICEBUTTON As String = "GRID_EDITSUPPLIERINVOICEBUTTON"
    End Module

End Namespace
