' Filter, grid tab and grid keys, two unprefixed button keys, and a per-row delete key.
Namespace ProductPrice.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"
  Public Const TAB_GRID As String = "Grid"
  Public Const GRID As String = "Grid"

  Public Const EDITEXPORTPRICESBUTTON As String = "EDITEXPORTPRICESBUTTON"
  Public Const VIEWPRODUCTPRICEIMPORTBUTTON As String = "VIEWPRODUCTPRICEIMPORTBUTTON"
  Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

End Module
End Namespace
