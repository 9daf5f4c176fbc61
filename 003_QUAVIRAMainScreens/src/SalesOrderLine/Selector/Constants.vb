' Supplies this selector's title text and its grid select button key.
Namespace SalesOrderLine.Selector
Module Constants
    Public Const SILO_TITLE As String = "Select Sales Order Line Selection"

    Public Const GRID_SELECTBUTTON As String = "GRID_SELECTBUTTON"
End Module
End Namespace
