' Declares only the "Main" tab key for this editor namespace.
Namespace Contact_Supplier.Editor
Module Constants

  Public Const TAB_MAIN As String = "Main"


End Module
End Namespace
