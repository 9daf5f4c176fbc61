' Keys for filter data, the grid tab and control, calculate and export buttons, and two grid-row
' edit buttons.
Namespace ClientReceipt_Balance.List

Friend Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

#Region " Tabs "

    Public Const TAB_GRID As String = "Grid"

#End Region

#Region " Controls "

    Public Const GRID As String = "Grid"

#End Region

#Region " Buttons "

    Public Const CALCBALANCEBUTTON As String = "CALCBALANCEBUTTON"
    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

    Public Const GRID_EDITCLIENTBUTTON As String = "GRID_EDITCLIENTBUTTON"
    ''' <summary>
    ''' Its _BALANCE suffix matches the ClientReceipt_Balance namespace by name.
    ''' </summary>
    Public Const GRID_EDITCLIENTRECEIPT_BALANCEBUTTON As String = "GRID_EDITCLIENTRECEIPT_BALANCEBUTTON"

#End Region

End Module

End Namespace
