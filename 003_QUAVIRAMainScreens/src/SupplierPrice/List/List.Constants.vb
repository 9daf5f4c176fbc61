' String keys for the supplier price list: filter data, tab and grid keys, three toolbar button
' keys and a grid delete button key.
Namespace SupplierPrice.List

    Module Constants
        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const ADDSUPPLIERQUOTEBUTTON As String = "ADDSUPPLIERQUOTEBUTTON"
        Public Const EDITEXPORTPRICESBUTTON As String = "EDITEXPORTPRICESBUTTON"
        Public Const VIEWSUPPLIERPRICEIMPORTBUTTON As String = "VIEWSUPPLIERPRICEIMPORTBUTTON"

        Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"
    End Module

End Namespace
