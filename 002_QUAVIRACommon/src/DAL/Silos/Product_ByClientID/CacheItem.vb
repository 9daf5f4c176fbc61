' Holds the two filter values of a product lookup, an active flag and an optional client ID, on
' top of the shared cache item. It turns them into input parameters for a stored procedure, and
' the Fields module names the columns of the returned rows.
Namespace DAL.Silos.Product_ByClientID
  Public Class CacheItem
    Inherits DAL.Framework.CacheItem
    Public Property IsActive As Boolean
    Public Property ClientID As Nullable(Of Integer)
    ''' <summary>
    ''' Builds a new list on every read, so a caller that changes the returned list does not affect
    ''' later reads.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim parameters As New List(Of SqlClient.SqlParameter)
        parameters.Add(Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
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
      'Parameterless constructor required for generic initialisation in API
    End Sub

    Public Sub New(ByVal IsActive As Boolean, ByVal ClientID As Nullable(Of Integer))
      Me.IsActive = IsActive
      Me.ClientID = ClientID
    End Sub
  End Class

  Public Module Fields
    Public PRODUCTID As String = "PRODUCTID"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public ISACTIVE As String = "ISACTIVE"
    Public CLIENTID As String = "CLIENTID"
  End Module
End Namespace
