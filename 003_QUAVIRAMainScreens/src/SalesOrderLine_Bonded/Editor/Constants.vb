' Keys for this editor's main tab and one MAIN_-prefixed button.
Namespace SalesOrderLine_Bonded.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const MAIN_EDITPURCHASEORDERLINE_ROTATIONNOBUTTON As String = "MAIN_EDITPURCHASEORDERLINE_ROTATIONNOBUTTON"
End Module
End Namespace
