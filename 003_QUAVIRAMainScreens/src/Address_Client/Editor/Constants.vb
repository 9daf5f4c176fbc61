' Repeats the other address editors' tab and button keys inside its own namespace, so the
' identical names do not collide.
Namespace Address_Client.Editor

Friend Module Constants

#Region " Tabs "
    Public Const TAB_MAIN As String = "Main"

#End Region

#Region " Controls "

#End Region

#Region " Buttons "

    Public Const MAIN_EXTPOSTCODEMAPBUTTON As String = "MAIN_EXTPOSTCODEMAPBUTTON"

#End Region

End Module

End Namespace
