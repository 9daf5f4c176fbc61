' Filter, grid tab and grid keys plus per-row keys for the PRODUCTSUBCATEGORY view and for delete.
Namespace ProductCategory.List
Module Constants

  Public Const FILTER_DATA As String = "FILTER_DATA"
  Public Const TAB_GRID As String = "Grid"
  Public Const GRID As String = "Grid"

  Public Const GRID_VIEWPRODUCTSUBCATEGORYBUTTON As String = "GRID_VIEWPRODUCTSUBCATEGORYBUTTON"
  Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

End Module
End Namespace
