' Carries the single query input, a nullable SalesOrderID, on top of the shared
' Framework.CacheItem state. SQLParameters builds a new list on each read holding one Int input
' parameter named SalesOrderID, and LinqParameters returns a further list with the same contents,
' so the API's stored Parameters and the command's parameters come from separate lists.
Namespace DAL.Silos.SalesOrderLine_VCISList
Public Class CacheItem
    Inherits Framework.CacheItem
    Public Property SalesOrderID As Integer?
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As New List(Of SqlClient.SqlParameter)
            parameters.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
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
    Public Sub New(SalesOrderID As Integer?)
        Me.SalesOrderID = SalesOrderID
    End Sub
End Class
End Namespace
