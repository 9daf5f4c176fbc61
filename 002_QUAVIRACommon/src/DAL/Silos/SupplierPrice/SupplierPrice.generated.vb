' Defines the cache key and the field name strings for SupplierPrice data. A CacheItem holds one
' nullable SupplierPriceID and builds from it the input parameter list sent to the database. The
' Fields module holds each field name as a string, so callers can refer to it without retyping it.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports System.Data

Namespace DAL.Silos.SupplierPrice

#Region "CacheItem"

    Public Class CacheItem
        Inherits QUAVIRA.Common.DAL.Framework.CacheItem

        Public Property SupplierPriceID As Integer?

        ''' <summary>
        ''' Builds a new list on every read from the current SupplierPriceID, so a caller can change
        ''' the returned list without changing the item; a Nothing ID is passed on unchanged to
        ''' CreateParameter.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("SupplierPriceID", SqlDbType.Int, ParameterDirection.Input, Me.SupplierPriceID))
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Copies SQLParameters into another new list, so it holds the same single SupplierPriceID
        ''' parameter in the same order.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)
                parameters.AddRange(Me.SQLParameters)
                Return parameters
            End Get
        End Property

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The argument has the same name as the property, so Me. is needed to set the property
        ''' rather than the argument.
        ''' </summary>
        Public Sub New(SupplierPriceID As Integer?)
            Me.SupplierPriceID = SupplierPriceID
        End Sub

    End Class

#End Region

#Region "Field Names"
    Public Module Fields
        Public BATCHPRICE As String = "BATCHPRICE"
        Public BATCHSIZE As String = "BATCHSIZE"
        Public CURRENCYCODE As String = "CURRENCYCODE"
        Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
        Public PRODUCTID As String = "PRODUCTID"
        Public PRODUCTVOLUME As String = "PRODUCTVOLUME"
        Public STOCKTYPEID As String = "STOCKTYPEID"
        Public SUPPLIERID As String = "SUPPLIERID"
        Public SUPPLIERPRICEID As String = "SUPPLIERPRICEID"
        Public SUPPLIERQUOTEID As String = "SUPPLIERQUOTEID"
    End Module
#End Region

End Namespace
