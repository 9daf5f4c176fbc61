' Filter, grid tab and grid keys, plus add and per-row edit button keys for locations.
Namespace Location.List
Module Constants

  Public Const FILTER_DATA As String = "FILTER_DATA"
  Public Const TAB_GRID As String = "Grid"
  Public Const GRID As String = "Grid"

  Public Const ADDLOCATIONBUTTON As String = "ADDLOCATIONBUTTON"
  Public Const GRID_EDITLOCATIONBUTTON As String = "GRID_EDITLOCATIONBUTTON"

End Module
End Namespace
