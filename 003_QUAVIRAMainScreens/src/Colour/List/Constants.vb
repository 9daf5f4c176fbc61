' Tab and grid keys plus a single grid-row delete button; no filter key.
Namespace Colour.List

Friend Module Constants
#Region " Tabs "

    Public Const TAB_GRID As String = "Grid"

#End Region

#Region " Controls "

    Public Const GRID As String = "Grid"

#End Region

#Region " Buttons "

    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

#End Region

End Module

End Namespace
