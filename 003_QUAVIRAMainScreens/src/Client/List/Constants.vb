' Keys for filter data, the grid tab and control, add and export buttons, and grid-row edit and
' view buttons.
Namespace Client.List

Friend Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

#Region " Views & Tabs "

    ''' <summary>
    ''' The region is titled Views &amp; Tabs but declares only this one tab key.
    ''' </summary>
    Public Const TAB_GRID As String = "Grid"

#End Region

#Region " Controls "

    Public Const GRID As String = "Grid"

#End Region

#Region " Buttons "

    Public Const ADDCLIENTBUTTON As String = "ADDCLIENTBUTTON"
    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

    Public Const GRID_EDITCLIENTBUTTON As String = "GRID_EDITCLIENTBUTTON"

    Public Const GRID_VIEWSALESORDERBUTTON As String = "GRID_VIEWSALESORDERBUTTON"
    Public Const GRID_VIEWSALESORDERLINE_SALESANALYSISBUTTON As String = "GRID_VIEWSALESORDERLINE_SALESANALYSISBUTTON"

#End Region

End Module

End Namespace
