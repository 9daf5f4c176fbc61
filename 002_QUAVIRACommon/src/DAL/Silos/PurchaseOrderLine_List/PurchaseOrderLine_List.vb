' Defines the cache entry used by the purchase-order line list: it holds the PurchaseOrderID key
' and turns it into the procedure's single parameter. Every other member that API.Get uses on the
' item comes from the framework CacheItem. The Fields module names the result columns, so callers
' can read MasterData without repeating literal strings.
Imports System.Data
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Namespace DAL.Silos.PurchaseOrderLine_List
Public Class CacheExpiry

End Class
Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem
    Public Sub New()

        MyBase.New
    End Sub

    ''' <summary>
    ''' The base parameterless constructor runs implicitly before PurchaseOrderID is stored.
    ''' </summary>
    Public Sub New(
       PurchaseOrderID As Integer?
       )
        Me.PurchaseOrderID = PurchaseOrderID
    End Sub


    Public Property PurchaseOrderID As Integer?

    ''' <summary>
    ''' Builds a new list on every read, so each caller gets a separate set of parameters.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Holds the same single parameter as SQLParameters, copied into another new list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)

            parameters.AddRange(SQLParameters())

            Return parameters
        End Get
    End Property

End Class

''' <summary>
''' These are Public fields and not constants, so any code can reassign them at run time.
''' </summary>
Public Module Fields

    Public BATCHPRICE As String = "BATCHPRICE"
    Public BATCHQTY As String = "BATCHQTY"
    Public BATCHSIZE As String = "BATCHSIZE"
    Public DISPLAYEXTRAQTY As String = "DISPLAYEXTRAQTY"
    Public LINEPRICE As String = "LINEPRICE"
    Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
    Public PURCHASEORDERID As String = "PURCHASEORDERID"
    Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"

    Public CURRENCYCODE As String = "CURRENCYCODE"
    Public DELIVERYLOCATIONNAME As String = "DELIVERYLOCATIONNAME"
    Public EXTRAQTY As String = "EXTRAQTY"
    Public PURCHASEORDERLINEID As String = "PURCHASEORDERLINEID"
    Public SHORTNOTES As String = "SHORTNOTES"
    Public STOCKTYPENAME As String = "STOCKTYPENAME"
    Public SUPPLIERQUOTENAME As String = "SUPPLIERQUOTENAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

End Module
End Namespace
