' Holds the single main tab key and no control or button keys.
Namespace BrokingStock_Remove.Editor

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
