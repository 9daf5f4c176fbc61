' Only the "Main" tab key for this login editor.
Namespace Login_Full.Editor
Module Constants

  Public Const TAB_MAIN As String = "Main"

End Module
End Namespace
