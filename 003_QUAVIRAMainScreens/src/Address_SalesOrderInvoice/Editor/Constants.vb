' Main tab and button keys; the values equal those in Address_SalesOrderDelivery.Editor, and only
' the namespace differs.
Namespace Address_SalesOrderInvoice.Editor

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
