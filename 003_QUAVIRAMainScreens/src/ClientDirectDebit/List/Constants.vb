Namespace ClientDirectDebit.List

''' <summary>
''' Friend keeps these names inside this assembly, and as module members they can be used
''' unqualified within ClientDirectDebit.List.
''' </summary>
Friend Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

#Region " Tabs "

    Public Const TAB_GRID As String = "Grid"

#End Region

#Region " Controls "

    ''' <summary>
    ''' Same text as TAB_GRID, so the two values compare equal.
    ''' </summary>
    Public Const GRID As String = "Grid"

#End Region

#Region " Buttons "

    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

    ''' <summary>
    ''' ClientReceipt_Balance.List declares a separate constant with this same value.
    ''' </summary>
    Public Const GRID_EDITCLIENTRECEIPT_BALANCEBUTTON As String = "GRID_EDITCLIENTRECEIPT_BALANCEBUTTON"

#End Region

End Module

End Namespace
