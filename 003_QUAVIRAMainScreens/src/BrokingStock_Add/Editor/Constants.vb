' Only the main tab key; the Controls and Buttons regions are empty.
Namespace BrokingStock_Add.Editor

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
