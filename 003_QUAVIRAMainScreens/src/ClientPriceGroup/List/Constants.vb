' Keys for filter data, the grid tab and control, an add button, and three grid-row buttons for
' delete and edit.
Namespace ClientPriceGroup.List

Friend Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

#Region " Tabs "

    Public Const TAB_GRID As String = "Grid"

#End Region

#Region " Controls "

    Public Const GRID As String = "Grid"

#End Region

#Region " Buttons "

    Public Const ADDCLIENTPRICEGROUPBUTTON As String = "ADDCLIENTPRICEGROUPBUTTON"

    Public Const GRID_DELETECLIENTPRICEGROUPBUTTON As String = "GRID_DELETECLIENTPRICEGROUPBUTTON"
    Public Const GRID_EDITCLIENTPRICEGROUPBUTTON As String = "GRID_EDITCLIENTPRICEGROUPBUTTON"
    ''' <summary>
    ''' This row button has the same value as GRID_EDITCLIENTBUTTON in Client.List.
    ''' </summary>
    Public Const GRID_EDITCLIENTBUTTON As String = "GRID_EDITCLIENTBUTTON"

#End Region

End Module

End Namespace
