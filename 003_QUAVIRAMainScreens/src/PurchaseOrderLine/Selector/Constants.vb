' Gives this selector its title text and its grid select button key.
Namespace PurchaseOrderLine.Selector
Module Constants
    Public Const SILO_TITLE As String = "Select Purchase Order Line Selection"

    Public Const GRID_SELECTBUTTON As String = "GRID_SELECTBUTTON"
End Module
End Namespace
