' String keys for the till reconciliation list: filter data, tab and grid keys, and toolbar and
' grid button keys.
Namespace TillReconciliation.List

    Module Constants
        Public Const FILTER_DATA As String = "FILTER_DATA"
        Public Const TAB_GRID As String = "Grid"
        Public Const GRID As String = "Grid"

        ''' <summary>
        ''' This key has a different value from GRID_EDITTILLRECONCILIATIONBUTTON, so the two stay
        ''' separate keys.
        ''' </summary>
        Public Const EDITTILLRECONCILIATIONBUTTON As String = "EDITTILLRECONCILIATIONBUTTON"
        Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

        Public Const GRID_EDITTILLRECONCILIATIONBUTTON As String = "GRID_EDITTILLRECONCILIATIONBUTTON"
    End Module

End Namespace
