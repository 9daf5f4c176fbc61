' Filter, grid tab and grid keys, an export button and one grid edit button, each value mirroring
' its name.
Namespace DBUserRoleSecurity.List
Module Constants

  Public Const FILTER_DATA As String = "FILTER_DATA"
  Public Const TAB_GRID As String = "Grid"
  Public Const GRID As String = "Grid"

  Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

  Public Const GRID_EDITDBUSERROLESECURITYBUTTON As String = "GRID_EDITDBUSERROLESECURITYBUTTON"

End Module
End Namespace
