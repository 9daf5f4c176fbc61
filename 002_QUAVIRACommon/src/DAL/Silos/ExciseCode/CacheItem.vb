' Adds two parameter-list properties to the framework cache item. SQLParameters adds nothing, so
' both return empty lists.
Namespace DAL.Silos.ExciseCode

Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)

            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Copies SQLParameters into a list of its own. Changing the returned list leaves SQLParameters
    ''' untouched.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)

            parameters.AddRange(SQLParameters)

            Return parameters

        End Get
    End Property


End Class
End Namespace
