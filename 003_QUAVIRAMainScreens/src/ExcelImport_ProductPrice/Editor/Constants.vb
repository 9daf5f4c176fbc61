' Only the "Main" tab key for the ExcelImport_ProductPrice editor.
Namespace ExcelImport_ProductPrice.Editor
Module Constants

  Public Const TAB_MAIN As String = "Main"


End Module
End Namespace
