' Carries the single ClientID argument and fetched data for one cached client balance lookup,
' inheriting storage, expiry and result fields from the framework cache item. SQLParameters turns
' ClientID into the stored-procedure argument list, and LinqParameters returns another list with
' the same entries.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Data.SqlClient

Namespace DAL.Silos.ClientReceipt_Balance
Public Class CacheItem
  Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region "Constructors"

  Public Sub New(ClientID As Integer?)
    MyBase.New()
    Me.ClientID = ClientID
  End Sub

  Public Sub New()
    MyBase.New()
  End Sub

#End Region

  ' Properties held for parameters
  Public Property ClientID As Integer?

  Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      ' Each read builds a new list, so callers may change it freely.
      Dim parameters As New List(Of SqlParameter)
      parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, Me.ClientID))
      Return parameters
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim parameters As New List(Of SqlParameter)
      parameters.AddRange(Me.SQLParameters)
      Return parameters
    End Get
  End Property

End Class
End Namespace
