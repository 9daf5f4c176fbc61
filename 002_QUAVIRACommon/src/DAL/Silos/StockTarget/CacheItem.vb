' Holds a nullable stock target id as a cache key and turns it into SQL parameters for lookups.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.StockTarget
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property StockTargetID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockTargetID", SqlDbType.Int, ParameterDirection.Input, StockTargetID))
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Builds a new list holding everything SQLParameters returns, which is currently the single
    ''' integer input named StockTargetID. Each call to either property creates new lists.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)

            Return parameters
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal StockTargetID As Integer?)
        _StockTargetID = StockTargetID
    End Sub

End Class
End Namespace
