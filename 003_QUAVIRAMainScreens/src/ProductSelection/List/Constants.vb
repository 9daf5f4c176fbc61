' Filter, main tab and grid keys, an add button, and per-row view and edit keys; there is no
' TAB_GRID here.
Namespace ProductSelection.List
Module Constants

  Public Const FILTER_DATA As String = "FILTER_DATA"
  Public Const TAB_MAIN As String = "Main"
  Public Const GRID As String = "Grid"

  Public Const ADDPRODUCTSELECTIONBUTTON As String = "ADDPRODUCTSELECTIONBUTTON"

  Public Const GRID_VIEWPRODUCTPRICEBUTTON As String = "GRID_VIEWPRODUCTPRICEBUTTON"
  Public Const GRID_EDITPRODUCTSELECTIONBUTTON As String = "GRID_EDITPRODUCTSELECTIONBUTTON"


End Module
End Namespace
