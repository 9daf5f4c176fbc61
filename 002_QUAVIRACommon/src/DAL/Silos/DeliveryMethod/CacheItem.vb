' Holds the cache entry for one delivery method, keyed by a nullable ID, and builds the stored
' procedure parameters from that ID.
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.DeliveryMethod

  Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region "Properties"

    Public Property DeliveryMethodID As Integer?

    ''' <summary>
    ''' A new list is built on each read, so callers can change it without affecting later reads.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of System.Data.SqlClient.SqlParameter)
      Get
        Dim parameters As New List(Of System.Data.SqlClient.SqlParameter)

        ' A single input parameter, DeliveryMethodID, of SQL type Int, carrying the current ID
        ' value.
        parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("DeliveryMethodID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, DeliveryMethodID))

        Return parameters
      End Get
    End Property

    ''' <summary>
    ''' The same parameters as SQLParameters, copied into a separate list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of System.Data.SqlClient.SqlParameter)
      Get
        Dim parameters As New List(Of System.Data.SqlClient.SqlParameter)

        parameters.AddRange(SQLParameters)

        Return parameters
      End Get
    End Property

#End Region

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Sets the key that SQLParameters sends to the database.
    ''' </summary>
    Public Sub New(DeliveryMethodID As Integer?)
      Me.DeliveryMethodID = DeliveryMethodID
    End Sub

  End Class

End Namespace
