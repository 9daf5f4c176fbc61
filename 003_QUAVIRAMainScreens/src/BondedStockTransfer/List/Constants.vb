' Filter, tab and grid keys only; the Buttons region declares nothing.
Namespace BondedStockTransfer.List

Friend Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

#Region " Tabs "

    Public Const TAB_GRID As String = "Grid"

#End Region

#Region " Controls "

    Public Const GRID As String = "Grid"

#End Region

#Region " Buttons "

#End Region

End Module

End Namespace
