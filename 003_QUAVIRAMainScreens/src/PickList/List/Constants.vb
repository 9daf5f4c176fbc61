' Filter, grid tab and grid keys, add and export buttons, and a per-row edit button for the
' PickList list.
Namespace PickList.List
Module Constants

  Public Const FILTER_DATA As String = "FILTER_DATA"
  Public Const TAB_GRID As String = "Grid"
  Public Const GRID As String = "Grid"

  Public Const ADDPICKLISTBUTTON As String = "ADDPICKLISTBUTTON"
  Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
  Public Const GRID_EDITPICKLISTBUTTON As String = "GRID_EDITPICKLISTBUTTON"

End Module
End Namespace
