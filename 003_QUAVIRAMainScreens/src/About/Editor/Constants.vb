' Holds the key string for the single main tab.
Namespace About.Editor

Friend Module Constants

#Region " Tabs "
    Public Const TAB_MAIN As String = "Main"
#End Region

End Module

End Namespace
