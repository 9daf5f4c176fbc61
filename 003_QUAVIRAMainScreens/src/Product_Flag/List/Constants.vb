' Filter, grid tab and grid keys and a per-row product edit key.
Namespace Product_Flag.List
Module Constants

  Public Const FILTER_DATA As String = "FILTER_DATA"
  Public Const TAB_GRID As String = "Grid"
  Public Const GRID As String = "Grid"
  Public Const GRID_EDITPRODUCTBUTTON As String = "GRID_EDITPRODUCTBUTTON"

End Module
End Namespace
