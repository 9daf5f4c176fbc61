' Carries what a login collects: the instance, connection details, user name and password, plus
' flags for cancellation and full login.
Imports QUAVIRA.Main.Screens
Imports QUAVIRA.Common.Helpers

Namespace Global.QUAVIRA.Main.Models
Public Class LoginCredentials
    Public Property AppInstance As Integer?
    Public Property SecurityWebServiceURL As String
    Public Property Server As String
    Public Property Database As String
    Public Property Username() As String
        Get
            Return _username
        End Get
        Set(ByVal value As String)
            ' FullUsername is set only here, as RENNONOR.AppNamespace, an underscore and the
            ' value, so it stays Nothing until Username is assigned.
            _FullUsername = RENNONOR.AppNamespace + "_" + value
            _username = value
        End Set
    End Property
    Private _username As String
    Public Property Password As String
    Public Property Cancelled As Boolean
    Public Property IsFullLogin As Boolean
    Public ReadOnly Property FullUsername As String
End Class
End Namespace
