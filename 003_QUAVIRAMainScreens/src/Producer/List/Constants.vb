' Filter, grid tab and grid keys, an add button, and per-row edit and delete buttons.
Namespace Producer.List
Module Constants

  Public Const FILTER_DATA As String = "FILTER_DATA"
  Public Const TAB_GRID As String = "Grid"
  Public Const GRID As String = "Grid"

  Public Const ADDPRODUCERBUTTON As String = "ADDPRODUCERBUTTON"
  Public Const GRID_EDITPRODUCERBUTTON As String = "GRID_EDITPRODUCERBUTTON"
  Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

End Module
End Namespace
