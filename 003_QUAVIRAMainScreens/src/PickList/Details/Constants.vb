' Filter, three tab keys and one grid key, confirm and discard button keys, and a stock movement
' view key; there is no TAB_GRID.
Namespace PickList.Details
Module Constants

  Public Const FILTER_DATA As String = "FILTER_DATA"
  Public Const TAB_MAIN As String = "Main"
  Public Const TAB_NOTES As String = "Notes"
  Public Const TAB_PICKLISTITEMREPORT As String = "PickListItemReport"
  Public Const GRID As String = "Grid"

  Public Const CONFIRMPICKLISTBUTTON As String = "CONFIRMPICKLISTBUTTON"
  Public Const DISCARDPICKLISTBUTTON As String = "DISCARDPICKLISTBUTTON"

  ''' <summary>
  ''' This key has no GRID_ or tab prefix, unlike the per-row keys elsewhere.
  ''' </summary>
  Public Const VIEWSTOCK_MOVEMENTBUTTON As String = "VIEWSTOCK_MOVEMENTBUTTON"

End Module
End Namespace
