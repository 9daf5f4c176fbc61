' Supplies this selector's title text and its grid select button key.
Namespace PurchaseOrder.Selector
Module Constants
    Public Const SILO_TITLE As String = "Select Purchase Order Selection"

    Public Const GRID_SELECTBUTTON As String = "GRID_SELECTBUTTON"
End Module
End Namespace
