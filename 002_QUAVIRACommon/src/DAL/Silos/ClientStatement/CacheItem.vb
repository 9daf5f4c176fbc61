' Cache entry for one ClientStatement lookup: it carries the ClientStatementID that Get matches on
' and turns it into the single ClientStatementID input parameter for usp_GetClientStatement.
Namespace DAL.Silos.ClientStatement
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
      Dim parameters As New List(Of SqlClient.SqlParameter)
      parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientStatementID", SqlDbType.Int, ParameterDirection.Input, ClientStatementID))
      Return parameters
    End Get
  End Property

  ''' <summary>
  ''' Copies the same parameters into another new list.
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
