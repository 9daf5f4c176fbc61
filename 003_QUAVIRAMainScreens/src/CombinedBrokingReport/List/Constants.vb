' Filter, tab and grid keys with a single export button, whose value is shared with the other list
' modules.
Namespace CombinedBrokingReport.List

Friend Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

#Region " Tabs "

    Public Const TAB_GRID As String = "Grid"

#End Region

#Region " Controls "

    Public Const GRID As String = "Grid"

#End Region

#Region " Buttons "

    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

#End Region

End Module

End Namespace
