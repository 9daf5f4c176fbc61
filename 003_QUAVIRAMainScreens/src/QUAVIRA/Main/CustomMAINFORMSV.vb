Option Explicit On
Option Infer Off
Option Strict On
Imports QUAVIRA.Main.Screens
Imports QUAVIRA.Main.Models

Namespace Global.QUAVIRA.Main
''' <summary>
''' Holds one start-up routine that fills the application instance list used elsewhere.
''' </summary>
Public Module CustomMAINFORMSV

    ''' <summary>
    ''' Sets AppInstances to a new list holding one AppInstance, with its name, server, database and
    ''' security service URL filled in.
    ''' </summary>
    Public Sub InitialiseMAINFORMSV()
        ' Each call replaces the whole list with this single entry.
        AppInstances = New List(Of QUAVIRA.Main.Models.AppInstance) From {
            New QUAVIRA.Main.Models.AppInstance With {.AppInstanceName = "ObneRia", .Server = "sqlserver.example", .Database = "QUAVIRA", .SecurityWebServiceURL = "https://securityservice.example"}}

    End Sub
End Module
End Namespace
