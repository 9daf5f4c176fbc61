' Only tab and grid keys; no filter or button keys.
Namespace ClientType.List

Friend Module Constants

#Region " Tabs "

    Public Const TAB_GRID As String = "Grid"

#End Region

#Region " Controls "

    Public Const GRID As String = "Grid"

#End Region

End Module

End Namespace
