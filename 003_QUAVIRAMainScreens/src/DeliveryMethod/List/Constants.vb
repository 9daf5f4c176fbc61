' Filter, grid tab and grid keys, an add button and a per-row edit button for delivery methods.
Namespace DeliveryMethod.List
Module Constants

  Public Const FILTER_DATA As String = "FILTER_DATA"
  Public Const TAB_GRID As String = "Grid"
  Public Const GRID As String = "Grid"
  Public Const ADDDELIVERYMETHODBUTTON As String = "ADDDELIVERYMETHODBUTTON"
  Public Const GRID_EDITDELIVERYMETHODBUTTON As String = "GRID_EDITDELIVERYMETHODBUTTON"

End Module
End Namespace
