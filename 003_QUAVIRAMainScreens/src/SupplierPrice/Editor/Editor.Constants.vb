' Holds the single tab key, "Main", for the supplier price editor.
Namespace SupplierPrice.Editor

    Module Constants
        Public Const TAB_MAIN As String = "Main"
    End Module

End Namespace
