' Same two keys as the client editor, under the supplier namespace.
Namespace ContactLog_Supplier.Editor
Module Constants

  Public Const TAB_MAIN As String = "Main"

  Public Const MAIN_COMPLETECONTACTLOGBUTTON As String = "MAIN_COMPLETECONTACTLOGBUTTON"

End Module
End Namespace
