' Gathers the string constants for this list: a filter-data key, the grid tab and grid control
' keys, and button identifiers whose values repeat their own names.
Namespace Action.List

Friend Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

#Region " Tabs "

    ''' <summary>
    ''' TAB_GRID and GRID share the value "Grid", so a comparison by value alone cannot tell them
    ''' apart.
    ''' </summary>
    Public Const TAB_GRID As String = "Grid"

#End Region

#Region " Controls "

    Public Const GRID As String = "Grid"

#End Region

#Region " Buttons "

    Public Const ADDCONTACTLOG_CLIENTBUTTON As String = "ADDCONTACTLOG_CLIENTBUTTON"
    Public Const ADDCONTACTLOG_SUPPLIERBUTTON As String = "ADDCONTACTLOG_SUPPLIERBUTTON"

    Public Const GRID_EDITCONTACTLOG_CLIENTBUTTON As String = "GRID_EDITCONTACTLOG_CLIENTBUTTON"
    Public Const GRID_EDITCONTACTLOG_SUPPLIERBUTTON As String = "GRID_EDITCONTACTLOG_SUPPLIERBUTTON"

    Public Const GRID_EDITCLIENTBUTTON As String = "GRID_EDITCLIENTBUTTON"
    Public Const GRID_EDITSUPPLIERBUTTON As String = "GRID_EDITSUPPLIERBUTTON"
#End Region

End Module

End Namespace
