' Extends the framework cache item with stored-procedure parameter lists for the RemoteServerType
' load. Both properties build a new list on each read, so changing a returned list leaves the item
' unchanged. SQLParameters is always empty, and LinqParameters copies it.
Imports QUAVIRA.Common.DAL.Framework
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.RemoteServerType
Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region "Class Properties"

    ''' <summary>
    ''' API.Get reads this twice, once for Parameters and once for the command.
    ''' </summary>
    Public ReadOnly Property SQLParameters As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
        Get
            Dim parameters As New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)


            Return parameters
        End Get
    End Property

    Public ReadOnly Property LinqParameters As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
        Get
            Dim parameters As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter) = New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)()
            parameters.AddRange(Me.SQLParameters)
            Return parameters
        End Get
    End Property

#End Region
End Class
End Namespace
