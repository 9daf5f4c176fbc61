' Holds the name, server, database and security web service URL describing one application
' instance.
Imports QUAVIRA.Main.Screens
Namespace Global.QUAVIRA.Main.Models

Public Class AppInstance
    Public Property AppInstanceName As String
    Public Property Database As String
    Public Property Server As String
    Public Property SecurityWebServiceURL As String
End Class
End Namespace
