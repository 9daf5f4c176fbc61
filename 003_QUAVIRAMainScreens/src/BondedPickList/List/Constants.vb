' String constants for the filter data, the grid tab and grid control, and one add button and one
' grid-row edit button.
Namespace BondedPickList.List

Friend Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

#Region " Tabs "

    Public Const TAB_GRID As String = "Grid"

#End Region

#Region " Controls "

    Public Const GRID As String = "Grid"

#End Region

#Region " Buttons "

    Public Const ADDBONDEDPICKLISTBUTTON As String = "ADDBONDEDPICKLISTBUTTON"
    Public Const GRID_EDITBONDEDPICKLISTBUTTON As String = "GRID_EDITBONDEDPICKLISTBUTTON"

#End Region


End Module

End Namespace
