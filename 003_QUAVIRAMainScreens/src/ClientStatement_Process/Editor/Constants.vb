' Declares just the main tab key for this processing editor.
Namespace ClientStatement_Process.Editor

Friend Module Constants

#Region " Tabs "
    Public Const TAB_MAIN As String = "Main"

#End Region

#Region " Controls "

#End Region

#Region " Buttons "

#End Region

End Module

End Namespace
