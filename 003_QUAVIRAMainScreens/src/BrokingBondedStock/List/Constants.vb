' Keys for filter data, the grid tab and control, three header buttons for add, calculate and
' export, and one grid-row edit button.
Namespace BrokingBondedStock.List

Friend Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

#Region " Tabs "
    Public Const TAB_GRID As String = "Grid"

#End Region

#Region " Controls "
    Public Const GRID As String = "Grid"

#End Region

#Region " Buttons "
    Public Const ADDBROKINGBONDEDSTOCKBUTTON As String = "ADDBROKINGBONDEDSTOCKBUTTON"
    ''' <summary>
    ''' Of all the modules here, only this one declares CALCULATESTOCKBUTTON.
    ''' </summary>
    Public Const CALCULATESTOCKBUTTON As String = "CALCULATESTOCKBUTTON"
    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    Public Const GRID_EDITBROKINGBONDEDSTOCKBUTTON As String = "GRID_EDITBROKINGBONDEDSTOCKBUTTON"

#End Region

End Module

End Namespace
