' Single tab key "Main"; no button keys are declared here.
Namespace DBUserRoleSecurity.Editor
Module Constants

  Public Const TAB_MAIN As String = "Main"


End Module
End Namespace
