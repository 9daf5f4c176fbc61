' Holds the single tab key, "Main", for the stock move editor.
Namespace Stock_Move.Editor

    Module Constants
        Public Const TAB_MAIN As String = "Main"
    End Module

End Namespace
