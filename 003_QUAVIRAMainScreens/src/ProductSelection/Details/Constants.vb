' Main tab and grid keys, an add button, and record-level and per-row delete keys.
Namespace ProductSelection.Details
Module Constants

  Public Const TAB_MAIN As String = "Main"
  Public Const GRID As String = "Grid"

  Public Const ADDPRODUCTSELECTIONBUTTON As String = "ADDPRODUCTSELECTIONBUTTON"

  Public Const DELETEBUTTON As String = "DELETEBUTTON"
  Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

End Module
End Namespace
