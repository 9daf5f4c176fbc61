' The "Main" tab key plus one main-tab password reset button key.
Namespace Login_Instance.Editor
Module Constants

  Public Const TAB_MAIN As String = "Main"

  Public Const MAIN_PASSWORDRESETBUTTON As String = "MAIN_PASSWORDRESETBUTTON"

End Module
End Namespace
