' A readable title string and one grid select button key.
Namespace Product.Selector
Module Constants

  Public Const SILO_TITLE As String = "Select Product Selection"
  Public Const GRID_SELECTBUTTON As String = "GRID_SELECTBUTTON"

End Module
End Namespace
