' String keys for the variety list: filter data, tab and grid keys, and one grid delete button
' key.
Namespace Variety.List

    Module Constants
        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"
    End Module

End Namespace
