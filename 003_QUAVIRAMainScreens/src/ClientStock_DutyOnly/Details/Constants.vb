' Keys for one tab with one grid and four row buttons that cover sales orders and order lines in
' bonded, duty and duty-paid forms. It declares no FILTER_DATA.
Namespace ClientStock_DutyOnly.Details

Friend Module Constants

#Region " Tabs "
    Public Const TAB_MAIN As String = "Main"

#End Region

#Region " Controls "

    Public Const GRID As String = "Grid"

#End Region

#Region " Buttons "

    Public Const GRID_EDITSALESORDERBUTTON As String = "GRID_EDITSALESORDERBUTTON"
    Public Const GRID_EDITSALESORDERLINE_BONDEDBUTTON As String = "GRID_EDITSALESORDERLINE_BONDEDBUTTON"
    Public Const GRID_EDITDUTYSALESORDERBUTTON As String = "GRID_EDITDUTYSALESORDERBUTTON"
    Public Const GRID_EDITSALESORDERLINE_DUTYPAIDBUTTON As String = "GRID_EDITSALESORDERLINE_DUTYPAIDBUTTON"

#End Region

End Module

End Namespace
