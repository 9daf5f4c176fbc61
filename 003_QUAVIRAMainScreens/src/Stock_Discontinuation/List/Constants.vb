' Only filter data, grid tab and grid keys, with no button keys.
Namespace Stock_Discontinuation.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"
End Module
End Namespace
