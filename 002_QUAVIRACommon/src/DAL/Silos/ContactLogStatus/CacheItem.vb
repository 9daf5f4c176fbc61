' Holds one cached contact log status result. Its parameter lists are always empty, so the status
' procedure runs unfiltered and nothing narrows the rows afterwards.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.ContactLogStatus
    Public Class CacheItem
        Inherits QUAVIRA.Common.DAL.Framework.CacheItem

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Copies the empty SQL list, so this is empty too.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

    End Class
End Namespace
