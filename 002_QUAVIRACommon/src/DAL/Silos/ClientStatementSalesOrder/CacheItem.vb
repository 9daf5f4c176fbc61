' Cache entry keyed by ClientStatementID for the ClientStatementSalesOrder silo. SQLParameters
' builds a fresh single-parameter list on each read, and LinqParameters copies it into another new
' list, so changing one returned list leaves later reads unaffected.
Namespace DAL.Silos.ClientStatementSalesOrder
Public Class CacheItem
  Inherits Framework.CacheItem
  Public Property ClientStatementID As Integer?

  Sub New()
  End Sub

  Sub New(ClientStatementID As Integer?)
    Me.ClientStatementID = ClientStatementID
  End Sub

  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim params As New List(Of SqlClient.SqlParameter)
      params.Add(Helpers.ParameterHelper.CreateParameter("ClientStatementID", SqlDbType.Int, ParameterDirection.Input, ClientStatementID))
      Return params
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim params As New List(Of SqlClient.SqlParameter)
      params.AddRange(SQLParameters)
      Return params
    End Get
  End Property

End Class
End Namespace
