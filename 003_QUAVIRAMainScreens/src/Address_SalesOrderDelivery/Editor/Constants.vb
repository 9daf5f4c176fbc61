' Holds the main tab key and one button key, equal value for value to the other address editor
' modules.
Namespace Address_SalesOrderDelivery.Editor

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
