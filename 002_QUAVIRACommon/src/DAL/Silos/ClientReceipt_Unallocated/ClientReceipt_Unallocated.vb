' Holds the nullable ClientID that API.Get uses both as its cache key and as the single
' stored-procedure parameter; the rest of the cached state comes from the inherited CacheItem.
Namespace DAL.Silos.ClientReceipt_Unallocated
''' <summary>
''' Creation date: 2022.02.28
''' </summary>
''' <remarks>Each property is a filted parameter for the proc and the entity is a transaction</remarks>
Public Class CacheItem
    Inherits DAL.Framework.CacheItem
    Public Property ClientID As Integer?

    Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)

            ' Built fresh on every read, with ClientID as the only Int input parameter.
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, Me.ClientID))
            Return parameters
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)

            ' A new list holding another fresh read of SQLParameters, so it never shares a list
            ' with that property.
            parameters.AddRange(Me.SQLParameters)
            Return parameters
        End Get
    End Property

    Public Sub New()
    End Sub
    Public Sub New(ClientID As Integer?)
        Me.ClientID = ClientID
    End Sub
End Class

Public Class CacheExpiry
    Public Sub New()
    End Sub
End Class
End Namespace
