' Title text and grid select button key for this selector screen.
Namespace SalesOrderLine_RotationNo.Selector
Module Constants
    Public Const SILO_TITLE As String = "Select Broking Rotation No Selection"

    Public Const GRID_SELECTBUTTON As String = "GRID_SELECTBUTTON"
End Module
End Namespace
