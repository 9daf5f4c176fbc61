' Selector title plus select and add button keys; the select key has exactly the same value as in
' Client.Selector.
Namespace Client_WithAdd.Selector

Friend Module Constants
#Region " Forms"

    Public Const SILO_TITLE As String = "Select / Add Client Selection"

#End Region

#Region " Buttons "

    Public Const MAIN_ADDCLIENTBUTTON As String = "MAIN_ADDCLIENTBUTTON"
    Public Const GRID_SELECTBUTTON As String = "GRID_SELECTBUTTON"

#End Region

End Module

End Namespace
