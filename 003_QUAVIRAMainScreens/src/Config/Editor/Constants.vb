' Declares only the main tab key for this editor.
Namespace Config.Editor
Friend Module Constants

#Region " Tabs "
    Public Const TAB_MAIN As String = "Main"
#End Region

End Module

End Namespace
