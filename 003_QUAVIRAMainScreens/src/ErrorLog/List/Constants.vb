' Filter, grid tab and grid keys plus one per-row edit button key.
Namespace ErrorLog.List
Module Constants

  Public Const FILTER_DATA As String = "FILTER_DATA"
  Public Const TAB_GRID As String = "Grid"
  Public Const GRID As String = "Grid"

  Public Const GRID_EDITERRORLOGBUTTON As String = "GRID_EDITERRORLOGBUTTON"

End Module
End Namespace
