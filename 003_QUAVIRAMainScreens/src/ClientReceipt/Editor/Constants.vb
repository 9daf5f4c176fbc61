' Main tab key and one MAIN_-prefixed button key; there is no Controls region.
Namespace ClientReceipt.Editor

Friend Module Constants

#Region " Tabs "
    Public Const TAB_MAIN As String = "Main"

#End Region

#Region " Buttons "

    Public Const MAIN_EDITVOUCHERNOBUTTON As String = "MAIN_EDITVOUCHERNOBUTTON"

#End Region

End Module

End Namespace
