' Keys for the DBUser list: filter, grid tab and grid, add and export buttons, and per-row
' password reset and edit buttons.
Namespace DBUser.List
Module Constants

  Public Const FILTER_DATA As String = "FILTER_DATA"
  Public Const TAB_GRID As String = "Grid"
  Public Const GRID As String = "Grid"

  Public Const ADDDBUSERBUTTON As String = "ADDDBUSERBUTTON"
  Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

  Public Const GRID_RESETPASSWORDBUTTON As String = "GRID_RESETPASSWORDBUTTON"
  Public Const GRID_EDITDBUSERBUTTON As String = "GRID_EDITDBUSERBUTTON"

End Module
End Namespace
