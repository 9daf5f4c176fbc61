' Wraps an optional client ID as a cache key and exposes it as a single-element SqlParameter list
' for parameterised calls that are filtered by client. A null ClientID still yields one parameter,
' built from Nothing.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Client
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Property ClientID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)

                parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))

                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Returns a fresh list that holds the SQLParameters entries, so callers can add to it
        ''' without changing a shared list.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)

                parameters.AddRange(SQLParameters)

                Return parameters
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ClientID As Integer?)
            Me.ClientID = ClientID
        End Sub

    End Class
End Namespace
