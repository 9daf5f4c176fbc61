' Grid tab, grid and per-row delete keys, without a filter key.
Namespace ProductTag.List
Module Constants

  Public Const TAB_GRID As String = "Grid"
  Public Const GRID As String = "Grid"

  Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

End Module
End Namespace
