' Only the main tab key; the control and button regions are empty.
Namespace ClientPayment.Editor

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
