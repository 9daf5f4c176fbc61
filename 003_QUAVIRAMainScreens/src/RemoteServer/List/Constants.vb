' Tab, grid and two button keys for this list screen; it has no filter data key.
Namespace RemoteServer.List
Module Constants
    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"

    Public Const ADDREMOTESERVERBUTTON As String = "ADDREMOTESERVERBUTTON"

    Public Const GRID_EDITREMOTESERVERBUTTON As String = "GRID_EDITREMOTESERVERBUTTON"
End Module
End Namespace
