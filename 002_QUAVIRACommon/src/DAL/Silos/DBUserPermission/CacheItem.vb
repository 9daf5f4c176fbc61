' Cache entry for DBUserPermission lookups: it adds a user name to Framework.CacheItem and turns
' it into the procedure's only parameter. API.Get matches cached entries on UserName and passes
' SQLParameters to the command.
Imports QUAVIRA.Common.DAL.Helpers


Namespace DAL.Silos.DBUserPermission
Public Class CacheItem
    Inherits Framework.CacheItem

#Region "Properties"

    Public Property UserName As String

    ''' <summary>
    ''' Builds a new list on each read, so each caller gets parameter objects that no other command
    ''' holds.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters = New List(Of SqlClient.SqlParameter)

            parameters.Add(ParameterHelper.CreateParameter("UserName", SqlDbType.VarChar, ParameterDirection.Input, UserName))
            Return parameters
        End Get

    End Property

    ''' <summary>
    ''' Has the same contents as SQLParameters, but in a separate list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters = New List(Of SqlClient.SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

#End Region

#Region "Constructors"

    Sub New()
    End Sub

    Sub New(UserName As String)
        Me.UserName = UserName
    End Sub

#End Region

End Class
End Namespace
