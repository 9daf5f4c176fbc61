' String keys for the contact log list: a filter key, the grid tab and grid, and button keys whose
' values repeat their constant names.
Namespace ContactLog.List
Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    ''' <summary>
    ''' Shares the value "Grid" with TAB_GRID, so the two compare equal as strings.
    ''' </summary>
    Public Const GRID As String = "Grid"

    Public Const ADDCONTACTLOG_CLIENTBUTTON As String = "ADDCONTACTLOG_CLIENTBUTTON"
    Public Const ADDCONTACTLOG_SUPPLIERBUTTON As String = "ADDCONTACTLOG_SUPPLIERBUTTON"
    Public Const GRID_EDITCONTACTLOG_CLIENTBUTTON As String = "GRID_EDITCONTACTLOG_CLIENTBUTTON"
    Public Const GRID_EDITCONTACTLOG_SUPPLIERBUTTON As String = "GRID_EDITCONTACTLOG_SUPPLIERBUTTON"
    Public Const GRID_EDITCLIENTBUTTON As String = "GRID_EDITCLIENTBUTTON"
    Public Const GRID_EDITSUPPLIERBUTTON As String = "GRID_EDITSUPPLIERBUTTON"


End Module
End Namespace
