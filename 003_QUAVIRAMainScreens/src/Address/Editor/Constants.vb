' Holds the main tab key and a single button identifier; the Controls region declares nothing.
Namespace Address.Editor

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
