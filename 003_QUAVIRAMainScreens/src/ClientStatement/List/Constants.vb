' Keys for filter data, the grid tab and control, four header buttons for adding, generating,
' processing and exporting, and one grid-row edit button.
Namespace ClientStatement.List

Friend Module Constants

    Public Const FILTER_DATA As String = "FILTER_DATA"

#Region " Tabs "

    Public Const TAB_GRID As String = "Grid"

#End Region

#Region " Controls "

    Public Const GRID As String = "Grid"

#End Region

#Region " Buttons "

    Public Const ADDCLIENTSTATEMENTBUTTON As String = "ADDCLIENTSTATEMENTBUTTON"
    Public Const GENERATEALLSTATEMENTSBUTTON As String = "GENERATEALLSTATEMENTSBUTTON"
    ''' <summary>
    ''' The _PROCESS suffix matches the ClientStatement_Process namespace by name.
    ''' </summary>
    Public Const ADDCLIENTSTATEMENT_PROCESSBUTTON As String = "ADDCLIENTSTATEMENT_PROCESSBUTTON"
    Public Const EXPORTCLIENTSTATEMENTLISTBUTTON As String = "EXPORTCLIENTSTATEMENTLISTBUTTON"

    Public Const GRID_EDITCLIENTSTATEMENTBUTTON As String = "GRID_EDITCLIENTSTATEMENTBUTTON"

#End Region

End Module

End Namespace
