' Describes a cached delivery-band-cost query keyed by an optional DeliveryMethodID, and the cache
' clearing that follows changes to that data. CacheItem turns its DeliveryMethodID into the single
' input parameter of its query, and LinqParameters returns a new list holding the same parameters.
' CacheExpiry empties the shared DeliveryBandCost, DeliveryMethod and DeliveryMethod_List cache
' lists, so later reads cannot reuse entries cached before the change.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.DeliveryBandCost

    Public Class CacheItem

        Inherits Framework.CacheItem

        Public Property DeliveryMethodID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)

                ' Each read builds a new list with a new CreateParameter call, and the parameter
                ' is added whether or not DeliveryMethodID has a value.
                parameters.Add(ParameterHelper.CreateParameter("DeliveryMethodID", SqlDbType.Int, ParameterDirection.Input, DeliveryMethodID))

                Return parameters
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)

                parameters.AddRange(SQLParameters)

                Return parameters
            End Get
        End Property

        Public Sub New()
        End Sub
        Public Sub New(DeliveryMethodID As Integer?)
            Me.DeliveryMethodID = DeliveryMethodID
        End Sub
    End Class

    Public Class CacheExpiry

        ''' <summary>
        ''' Save and delete clear the same three lists, and each Clear empties a list outright
        ''' rather than dropping only expired items.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            RENNONOR.DataLayer.DeliveryBandCost.CacheItemList.Clear()
            RENNONOR.DataLayer.DeliveryMethod.CacheItemList.Clear()
            RENNONOR.DataLayer.DeliveryMethod_List.CacheItemList.Clear()
        End Sub

        Public Shared Sub ExpireDeleteRelatedCache()
            RENNONOR.DataLayer.DeliveryBandCost.CacheItemList.Clear()
            RENNONOR.DataLayer.DeliveryMethod.CacheItemList.Clear()
            RENNONOR.DataLayer.DeliveryMethod_List.CacheItemList.Clear()
        End Sub
    End Class

    Public Module Fields
        Public BANDCOST As String = "BANDCOST"
        Public DELIVERYBANDCOSTID As String = "DELIVERYBANDCOSTID"
        Public DELIVERYMETHODID As String = "DELIVERYMETHODID"
        Public MAXITEMQTY As String = "MAXITEMQTY"
    End Module

End Namespace
