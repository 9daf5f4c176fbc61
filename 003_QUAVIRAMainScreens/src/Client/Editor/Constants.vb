' Main tab key only; the other two regions are left empty.
Namespace Client.Editor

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
