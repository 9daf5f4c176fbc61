' Holds the single tab key used by this editor screen's code.
Namespace PurchaseOrder.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
