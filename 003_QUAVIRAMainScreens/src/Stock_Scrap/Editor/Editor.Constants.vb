' Holds the single tab key, "Main", for the stock scrap editor.
Namespace Stock_Scrap.Editor

    Module Constants
        Public Const TAB_MAIN As String = "Main"
    End Module

End Namespace
