' Grid tab and grid keys, both the string "Grid"; nothing else.
Namespace ExciseCode.List
Module Constants

  Public Const TAB_GRID As String = "Grid"
  Public Const GRID As String = "Grid"

End Module
End Namespace
