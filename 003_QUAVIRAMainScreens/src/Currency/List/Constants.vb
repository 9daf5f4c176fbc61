' Grid tab, grid and row delete button keys; the first two share "Grid".
Namespace Currency.List
Module Constants

  Public Const TAB_GRID As String = "Grid"
  Public Const GRID As String = "Grid"
  Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

End Module
End Namespace
