' Filter, grid tab and grid keys plus four grid button keys: edit, autocomplete and two
' DBSCHEDULEJOB actions.
Namespace EventLog.List
Module Constants

  Public Const FILTER_DATA As String = "FILTER_DATA"
  Public Const TAB_GRID As String = "Grid"
  Public Const GRID As String = "Grid"

  Public Const GRID_EDITEVENTLOGBUTTON As String = "GRID_EDITEVENTLOGBUTTON"
  Public Const GRID_AUTOCOMPLETEBUTTON As String = "GRID_AUTOCOMPLETEBUTTON"

  ''' <summary>
  ''' Both DBSCHEDULEJOB keys keep the GRID_ prefix of the other row buttons.
  ''' </summary>
  Public Const GRID_DBSCHEDULEJOB_CLEARBLOCKEDUNTILDATETIMEBUTTON As String = "GRID_DBSCHEDULEJOB_CLEARBLOCKEDUNTILDATETIMEBUTTON"
  Public Const GRID_DBSCHEDULEJOB_RESETBUTTON As String = "GRID_DBSCHEDULEJOB_RESETBUTTON"

End Module
End Namespace
