' Holds the filter values for a purchase order list query, turns them into SQL parameters, and
' narrows rows that are already loaded in memory. A caller fills the fifteen filter properties,
' either one by one or through the full constructor, and reads SQLParameters for the database
' call. ApplyLinq builds a new item from a loaded one and reads rows from the inherited
' MasterData, so that table must be filled first. The new item keeps the date, status, related
' order and stock type filters, takes seven filters from its arguments, and holds only the
' matching rows. The Fields module supplies the column names the filter reads.
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework


Namespace DAL.Silos.PurchaseOrder_List

    ''' <summary>
    ''' Adds purchase order list filters to the inherited cache entry; a filter left as Nothing is
    ''' not applied when ApplyLinq narrows rows.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' The date bounds reach the database only as Date parameters; ApplyLinq never tests them
        ''' against rows, so a derived item keeps whatever range was loaded.
        ''' </summary>
        Public Property DeliveryFromDate As DateTime?
        Public Property DeliveryToDate As DateTime?
        Public Property OrderFromDate As DateTime?
        Public Property OrderToDate As DateTime?
        Public Property CurrencyID As Integer?
        Public Property DeliveryLocationID As Integer?
        Public Property PurchaseByUID As Integer?
        Public Property PurchaseOrderNo As Integer?
        Public Property SupplierID As Integer?
        ''' <summary>
        ''' FilterOrderStatusID, the two related purchase order filters and FilterStockTypeID are
        ''' also only sent as parameters; ApplyLinq carries them over unchanged from the source
        ''' item.
        ''' </summary>
        Public Property FilterOrderStatusID As Integer?
        Public Property RelatedSalesOrderNo As Integer?
        Public Property RelatedPurchaseOrderNo As Integer?
        Public Property RelatedPurchaseOrderLineID As Integer?
        Public Property FilterStockTypeID As Integer?
        ''' <summary>
        ''' Plain Boolean, not nullable: False means no check-in filter, and True keeps only rows
        ''' whose ISDELIVERYCHECKIN column is true.
        ''' </summary>
        Public Property IsDeliveryCheckIn As Boolean

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' A fresh list is built on every read, with fifteen inputs in a fixed order named
                ' after the properties; values go in as they are, Nothing included, so
                ' ParameterHelper decides how an unset filter reaches the database.
                Dim parameters As New List(Of SqlParameter)

                parameters.Add(ParameterHelper.CreateParameter("DeliveryFromDate", SqlDbType.Date, ParameterDirection.Input, DeliveryFromDate))
                parameters.Add(ParameterHelper.CreateParameter("DeliveryToDate", SqlDbType.Date, ParameterDirection.Input, DeliveryToDate))
                parameters.Add(ParameterHelper.CreateParameter("OrderFromDate", SqlDbType.Date, ParameterDirection.Input, OrderFromDate))
                parameters.Add(ParameterHelper.CreateParameter("OrderToDate", SqlDbType.Date, ParameterDirection.Input, OrderToDate))
                parameters.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
                parameters.Add(ParameterHelper.CreateParameter("DeliveryLocationID", SqlDbType.Int, ParameterDirection.Input, DeliveryLocationID))
                parameters.Add(ParameterHelper.CreateParameter("PurchaseByUID", SqlDbType.Int, ParameterDirection.Input, PurchaseByUID))
                parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderNo", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderNo))
                parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
                parameters.Add(ParameterHelper.CreateParameter("FilterOrderStatusID", SqlDbType.Int, ParameterDirection.Input, FilterOrderStatusID))
                parameters.Add(ParameterHelper.CreateParameter("RelatedSalesOrderNo", SqlDbType.Int, ParameterDirection.Input, RelatedSalesOrderNo))
                parameters.Add(ParameterHelper.CreateParameter("RelatedPurchaseOrderNo", SqlDbType.Int, ParameterDirection.Input, RelatedPurchaseOrderNo))
                parameters.Add(ParameterHelper.CreateParameter("RelatedPurchaseOrderLineID", SqlDbType.Int, ParameterDirection.Input, RelatedPurchaseOrderLineID))
                parameters.Add(ParameterHelper.CreateParameter("FilterStockTypeID", SqlDbType.Int, ParameterDirection.Input, FilterStockTypeID))
                ' Because the property cannot be Nothing, an explicit False is sent whenever the
                ' check-in filter is off.
                parameters.Add(ParameterHelper.CreateParameter("IsDeliveryCheckIn", SqlDbType.Bit, ParameterDirection.Input, IsDeliveryCheckIn))

                Return parameters

            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                ' The result is a new list holding the same parameter objects as SQLParameters;
                ' ApplyLinq uses its count to choose between filtering and a plain copy.
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Leaves every filter unset and IsDeliveryCheckIn False, so callers set properties
        ''' afterwards.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Sets all fifteen filters in one call; ApplyLinq uses it to clone the current filter
        ''' state before overriding part of it.
        ''' </summary>
        Public Sub New(DeliveryFromDate As DateTime?, DeliveryToDate As DateTime?, OrderFromDate As DateTime?, OrderToDate As DateTime?, CurrencyID As Integer?, DeliveryLocationID As Integer?, PurchaseByUID As Integer?, PurchaseOrderNo As Integer?, SupplierID As Integer?, FilterOrderStatusID As Integer?, RelatedSalesOrderNo As Integer?, RelatedPurchaseOrderNo As Integer?, RelatedPurchaseOrderLineID As Integer?, FilterStockTypeID As Integer?, IsDeliveryCheckIn As Boolean)
            Me.DeliveryFromDate = DeliveryFromDate
            Me.DeliveryToDate = DeliveryToDate
            Me.OrderFromDate = OrderFromDate
            Me.OrderToDate = OrderToDate
            Me.CurrencyID = CurrencyID
            Me.DeliveryLocationID = DeliveryLocationID
            Me.PurchaseByUID = PurchaseByUID
            Me.PurchaseOrderNo = PurchaseOrderNo
            Me.SupplierID = SupplierID
            Me.FilterOrderStatusID = FilterOrderStatusID
            Me.RelatedSalesOrderNo = RelatedSalesOrderNo
            Me.RelatedPurchaseOrderNo = RelatedPurchaseOrderNo
            Me.RelatedPurchaseOrderLineID = RelatedPurchaseOrderLineID
            Me.FilterStockTypeID = FilterStockTypeID
            Me.IsDeliveryCheckIn = IsDeliveryCheckIn
        End Sub

        ''' <summary>
        ''' Returns a new item rather than changing this one, so the loaded table stays intact for
        ''' later calls with other arguments.
        ''' </summary>
        Public Function ApplyLinq(CurrencyID As Integer?, DeliveryLocationID As Integer?, PurchaseByUID As Integer?, PurchaseOrderNo As Integer?, SupplierID As Integer?, RelatedSalesOrderNo As Integer?, IsDeliveryCheckIn As Boolean) As CacheItem

            ' Starting from a full copy keeps the filters that have no argument here, and the
            ' seven lines below then replace the rest, even with Nothing. For example, if this
            ' item has SupplierID 5 and the call passes Nothing, the new item has no supplier
            ' filter and keeps rows of every supplier.
            Dim itm As New CacheItem(Me.DeliveryFromDate, Me.DeliveryToDate, Me.OrderFromDate, Me.OrderToDate, Me.CurrencyID, Me.DeliveryLocationID, Me.PurchaseByUID, Me.PurchaseOrderNo, Me.SupplierID, Me.FilterOrderStatusID, Me.RelatedSalesOrderNo, Me.RelatedPurchaseOrderNo, Me.RelatedPurchaseOrderLineID, Me.FilterStockTypeID, Me.IsDeliveryCheckIn)
            itm.CurrencyID = CurrencyID
            itm.DeliveryLocationID = DeliveryLocationID
            itm.PurchaseByUID = PurchaseByUID
            itm.PurchaseOrderNo = PurchaseOrderNo
            itm.SupplierID = SupplierID
            itm.RelatedSalesOrderNo = RelatedSalesOrderNo
            itm.IsDeliveryCheckIn = IsDeliveryCheckIn
            ' Cache bookkeeping and procedure details come from the source so the derived item
            ' describes the same query; MasterData is set further down, not here.
            itm.CacheItemID = Me.CacheItemID
            itm.CacheExpiryMins = Me.CacheExpiryMins
            itm.ExpiryDateTime = Me.ExpiryDateTime
            itm.ProcName = Me.ProcName
            itm.RootName = Me.RootName
            itm.RootDisplayName = Me.RootDisplayName
            itm.IsMaxRows = Me.IsMaxRows


            ' When parameters exist the rows are filtered; otherwise the whole table is copied
            ' unfiltered.
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                ' Each set filter must equal the row's column, and an unset one passes every row.
                ' A null column gives a Nothing comparison, which the Where clause treats as
                ' false, so that row is dropped when its filter is set. With IsDeliveryCheckIn
                ' True, a null ISDELIVERYCHECKIN value makes Field(Of Boolean) throw, and the
                ' Catch below wraps that error.
                Dim dataRows As IEnumerable(Of DataRow)
                Try
                    ' ToList reads the rows inside this Try. Rows come from this item's
                    ' MasterData, not from itm.
                    dataRows = (From row In MasterData
                                Where (If(itm.CurrencyID.HasValue, itm.CurrencyID.HasValue AndAlso (row.Field(Of Integer?)(Fields.CURRENCYID) = itm.CurrencyID), True) _
                                    AndAlso If(itm.DeliveryLocationID.HasValue, itm.DeliveryLocationID.HasValue AndAlso (row.Field(Of Integer?)(Fields.DELIVERYLOCATIONID) = itm.DeliveryLocationID), True) _
                                    AndAlso If(itm.PurchaseByUID.HasValue, itm.PurchaseByUID.HasValue AndAlso (row.Field(Of Integer?)(Fields.PURCHASEBYUID) = itm.PurchaseByUID), True) _
                                    AndAlso If(itm.PurchaseOrderNo.HasValue, itm.PurchaseOrderNo.HasValue AndAlso (row.Field(Of Integer?)(Fields.PURCHASEORDERNO) = itm.PurchaseOrderNo), True) _
                                    AndAlso If(itm.SupplierID.HasValue, itm.SupplierID.HasValue AndAlso (row.Field(Of Integer?)(Fields.SUPPLIERID) = itm.SupplierID), True) _
                                    AndAlso If(itm.RelatedSalesOrderNo.HasValue, itm.RelatedSalesOrderNo.HasValue AndAlso (row.Field(Of Integer?)(Fields.RELATEDSALESORDERNO) = itm.RelatedSalesOrderNo), True) _
                                    AndAlso (Not itm.IsDeliveryCheckIn OrElse (itm.IsDeliveryCheckIn AndAlso row.Field(Of Boolean)(Fields.ISDELIVERYCHECKIN))))
                                Select row)
                    dataRows = dataRows.ToList()

                Catch ex As Exception
                    ' Any error from the query or from reading rows is rethrown with the silo
                    ' named in the message and the cause kept as InnerException.
                    Throw New Exception("Linq filtering exception for PurchaseOrder_List", ex)

                End Try

                ' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone
                ' instead gives an empty table with the same columns and no rows.
                If dataRows IsNot Nothing AndAlso dataRows.Count > 0 Then
                    itm.MasterData = dataRows.CopyToDataTable
                Else
                    itm.MasterData = MasterData.Clone
                End If
            Else
                ' Copy rather than the same reference, so later changes to either table do not
                ' reach the other.
                itm.MasterData = Me.MasterData.Copy
            End If

            Return itm

        End Function

    End Class

    ''' <summary>
    ''' Column names of the rows in MasterData; ApplyLinq looks columns up by these strings, so each
    ''' must match the result set's column name exactly or the row read fails.
    ''' </summary>
    Public Module Fields
        Public CURRENCYCODE As String = "CURRENCYCODE"
        Public CURRENCYID As String = "CURRENCYID"
        Public DELIVERYLOCATIONID As String = "DELIVERYLOCATIONID"
        Public DELIVERYLOCATIONNAME As String = "DELIVERYLOCATIONNAME"
        Public ORDERDATETIME As String = "ORDERDATETIME"
        Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"
        Public PURCHASEBYUID As String = "PURCHASEBYUID"
        Public PURCHASEORDERID As String = "PURCHASEORDERID"
        Public PURCHASEORDERNO As String = "PURCHASEORDERNO"
        Public PURCHASEORDERNOTEXT As String = "PURCHASEORDERNOTEXT"
        Public SCHEDULEDDELIVERYDATE As String = "SCHEDULEDDELIVERYDATE"
        Public STOCKTYPEID As String = "STOCKTYPEID"
        Public STOCKTYPENAME As String = "STOCKTYPENAME"
        Public SUPPLIERID As String = "SUPPLIERID"
        Public SUPPLIERNAME As String = "SUPPLIERNAME"
        Public TOTALINCCREDITEXCVAT As String = "TOTALINCCREDITEXCVAT"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
        Public FILTERORDERSTATUSID As String = "FILTERORDERSTATUSID"
        Public RELATEDSALESORDERNO As String = "RELATEDSALESORDERNO"
        Public RELATEDPURCHASEORDERNO As String = "RELATEDPURCHASEORDERNO"
        Public RELATEDPURCHASEORDERLINEID As String = "RELATEDPURCHASEORDERLINEID"
        Public TOTALUNALLOCATEDAMT As String = "TOTALUNALLOCATEDAMT"
        Public FILTERSTOCKTYPEID As String = "FILTERSTOCKTYPEID"
        Public CONFIRMEDDATETIME As String = "CONFIRMEDDATETIME"
        Public PURCHASEBYUSERINITIALS As String = "PURCHASEBYUSERINITIALS"
        Public ISDELIVERYCHECKIN As String = "ISDELIVERYCHECKIN"
    End Module

End Namespace
