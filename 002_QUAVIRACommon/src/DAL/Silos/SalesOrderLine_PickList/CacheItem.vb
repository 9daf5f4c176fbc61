' Carries the single optional SalesOrderID filter for the pick list and turns it into the stored
' procedure's input parameter; API.Get builds one per request and caches it with the loaded rows.
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SalesOrderLine_PickList
Public Class CacheItem
    Inherits Framework.CacheItem
    Public Property SalesOrderID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)

            ' A Nothing SalesOrderID is still passed to CreateParameter, so the list always holds
            ' one entry.
            parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

            Return parameters
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)

            parameters.AddRange(SQLParameters)

            Return parameters
        End Get
    End Property

    Public Sub New()

    End Sub


    Public Sub New(
          ByVal SalesOrderID As Integer?
        )
        Me.SalesOrderID = SalesOrderID
    End Sub
End Class
End Namespace
