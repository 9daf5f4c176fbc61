Namespace ClientPriceGroupPrice.Details

''' <summary>
''' Repeats constant names from the ClientDirectDebit.List module, and the separate namespaces keep
''' them apart.
''' </summary>
Friend Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

#Region " Tabs "

    ''' <summary>
    ''' This details module uses TAB_GRID rather than TAB_MAIN.
    ''' </summary>
    Public Const TAB_GRID As String = "Grid"

#End Region

#Region " Controls "

    Public Const GRID As String = "Grid"

#End Region

#Region " Buttons "

    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

    ''' <summary>
    ''' The ClientDirectDebit.List module has no delete key; it declares an edit button key instead.
    ''' </summary>
    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

#End Region

End Module

End Namespace
