' Describes a cached lookup of one producer, keyed by a nullable ProducerID that is sent to SQL as
' a single Int input parameter; Fields holds the column names of the result.
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.Producer

  Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    Public Property ProducerID() As Integer?

    ''' <summary>
    ''' Builds a new list on each read from the current ProducerID.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
      Get
        Dim parameters As New List(Of SqlClient.SqlParameter)
        parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProducerID", SqlDbType.Int, ParameterDirection.Input, ProducerID))
        Return parameters
      End Get
    End Property

    ''' <summary>
    ''' Holds the same parameters as SQLParameters, in a separate list.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
      Get
        Dim parameters As New List(Of SqlClient.SqlParameter)
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ProducerID As Integer?)
      MyBase.New()
      Me.ProducerID = ProducerID
    End Sub
  End Class

  Public Module Fields
    Public ISACTIVE As String = "ISACTIVE"
    Public PRODUCERID As String = "PRODUCERID"
    Public PRODUCERNAME As String = "PRODUCERNAME"
    Public NOTES As String = "NOTES"
  End Module
End Namespace
