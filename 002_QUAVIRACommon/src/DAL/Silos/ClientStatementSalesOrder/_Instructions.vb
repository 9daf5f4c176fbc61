' Carries the nullable ClientStatementID that API.Get compares when searching the cache and sends
' as its only procedure parameter; everything else about the cached result is inherited from the
' framework CacheItem.
Namespace DAL.Silos.ClientStatementSalesOrder
''' <summary>
''' Creation date: 2022.04.02
''' </summary>
''' <remarks>Each property is a filted parameter for the proc and the entity is a transaction</remarks>
Partial Public Class CacheItem
    Inherits DAL.Framework.CacheItem
    Public Property ClientStatementID As Integer?

    Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)

            ' A new list on every read, with ClientStatementID as an Int input.
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientStatementID", SqlDbType.Int, ParameterDirection.Input, Me.ClientStatementID))
            Return parameters
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)

            ' Copies a fresh SQLParameters list into another new list, so callers never share it
            ' with that property.
            parameters.AddRange(Me.SQLParameters)
            Return parameters
        End Get
    End Property

    Public Sub New()
    End Sub
    Public Sub New(ClientStatementID As Integer?)
        Me.ClientStatementID = ClientStatementID
    End Sub
End Class

Public Class CacheExpiry
    Public Sub New()
    End Sub
End Class
End Namespace
