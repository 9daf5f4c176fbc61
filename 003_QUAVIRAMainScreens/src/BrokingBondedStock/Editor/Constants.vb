' Main tab key plus one button key; the button's MAIN_ prefix is the TAB_MAIN value in upper case.
Namespace BrokingBondedStock.Editor

Friend Module Constants

#Region " Tabs "
    Public Const TAB_MAIN As String = "Main"

#End Region

#Region " Controls "

#End Region

#Region " Buttons "

    Public Const MAIN_EDITSALESORDERLINE_ROTATIONNOBUTTON As String = "MAIN_EDITSALESORDERLINE_ROTATIONNOBUTTON"

#End Region

End Module

End Namespace
