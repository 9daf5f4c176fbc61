' Grid tab and grid keys with per-row PRODUCTCATEGORY view and delete keys.
Namespace ProductType.List
Module Constants

  Public Const TAB_GRID As String = "Grid"
  Public Const GRID As String = "Grid"

  Public Const GRID_VIEWPRODUCTCATEGORYBUTTON As String = "GRID_VIEWPRODUCTCATEGORYBUTTON"
  Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

End Module
End Namespace
