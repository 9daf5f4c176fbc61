' String keys for the till reconciliation details: main and details tabs, plus delete and confirm
' button keys.
Namespace TillReconciliation.Details

    Module Constants
        Public Const TAB_MAIN As String = "Main"
        Public Const TAB_DETAILS As String = "Details"

        Public Const DELETEBUTTON As String = "DELETEBUTTON"

        Public Const CONFIRMTILLRECONCILIATIONBUTTON As String = "CONFIRMTILLRECONCILIATIONBUTTON"
    End Module

End Namespace
