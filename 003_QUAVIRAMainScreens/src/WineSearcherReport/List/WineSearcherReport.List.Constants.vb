' String keys for the wine searcher report list: filter data, tab and grid keys, and one export
' button key.
Namespace WineSearcherReport.List

    Module Constants
        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    End Module

End Namespace
