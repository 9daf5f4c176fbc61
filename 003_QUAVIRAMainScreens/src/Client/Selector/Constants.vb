' Holds a selector window title and the grid's select button key.
Namespace Client.Selector

Friend Module Constants

#Region " Forms"

    Public Const SILO_TITLE As String = "Select Client Selection"

#End Region

#Region " Buttons "

    Public Const GRID_SELECTBUTTON As String = "GRID_SELECTBUTTON"

#End Region

End Module

End Namespace
