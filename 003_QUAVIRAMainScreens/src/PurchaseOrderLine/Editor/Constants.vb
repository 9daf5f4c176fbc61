' Holds the one tab key this editor screen's code refers to.
Namespace PurchaseOrderLine.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
