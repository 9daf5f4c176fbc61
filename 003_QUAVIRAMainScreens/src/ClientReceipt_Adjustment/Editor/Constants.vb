' Only the main tab key; the Buttons region is empty.
Namespace ClientReceipt_Adjustment.Editor

Friend Module Constants

#Region " Tabs "
    Public Const TAB_MAIN As String = "Main"

#End Region

#Region " Buttons "

#End Region

End Module

End Namespace
