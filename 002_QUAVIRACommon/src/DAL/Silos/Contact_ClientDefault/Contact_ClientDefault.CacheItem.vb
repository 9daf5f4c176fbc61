' Holds the single ClientID filter of a cached Contact_ClientDefault result and turns it into the
' one input parameter that the API's Get sends to its stored procedure.
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Contact_ClientDefault

Public Class CacheItem
  Inherits QUAVIRA.Common.DAL.Framework.CacheItem


  ''' <summary>
  ''' The API's cache lookup compares this value with ExactMatch, so a null filter reuses only a
  ''' null-filtered item.
  ''' </summary>
  Public Property ClientID As Integer?


  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim parameters As New List(Of SqlClient.SqlParameter)
      parameters.Add(CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
      Return parameters
    End Get
  End Property


  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim parameters As New List(Of SqlClient.SqlParameter)
      ' Each read builds a new list, so callers can change it without touching SQLParameters.
      parameters.AddRange(SQLParameters)
      Return parameters
    End Get
  End Property


  Public Sub New()
  End Sub

  Public Sub New(ByVal ClientID As Integer?)
    Me.ClientID = ClientID
  End Sub


End Class


Public Module Fields
  Public CLIENTID As String = "CLIENTID"
  Public CONTACTID As String = "CONTACTID"
End Module

End Namespace
