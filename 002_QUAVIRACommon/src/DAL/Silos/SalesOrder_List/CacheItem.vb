' Holds the search criteria for the SalesOrder_List stored procedure, turns them into SQL
' parameters, and can derive a narrower copy of an already loaded result by filtering its rows in
' memory. SQLParameters sends all 18 criteria to the procedure. ApplyLinq takes a populated item
' and copies its identity, expiry and procedure details into a new item. It then replaces twelve
' of the new item's criteria with the caller's values and filters the inherited MasterData rows
' with them. The date ranges and the two Filter IDs are copied unchanged from the source item, and
' the source item's own table is never reassigned.
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Data.SqlClient

Namespace DAL.Silos.SalesOrder_List
''' <summary>SQL Proc: SalesOrder_List </summary>
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    ''' <summary>
    ''' The four date bounds only reach the procedure through SQLParameters. ApplyLinq copies them
    ''' from the source item and does not filter rows on them.
    ''' </summary>
    Public Property DispatchFromDate As Date?
    Public Property DispatchToDate As Date?
    Public Property OrderFromDate As Date?
    Public Property OrderToDate As Date?
    ''' <summary>
    ''' For the nullable Integer criteria, Nothing means "no filter" when ApplyLinq runs. A value
    ''' keeps only rows whose column equals it.
    ''' </summary>
    Public Property AccountManagerUID As Integer?
    Public Property ClientID As Integer?
    Public Property ClientTypeID As Integer?
    ''' <summary>
    ''' These Boolean flags cannot be Nothing, so False is what stands for "no filter" in ApplyLinq.
    ''' SQLParameters still sends False to the procedure as a bit.
    ''' </summary>
    Public Property IsNotFullyDispatched As Boolean
    Public Property IsUnPaid As Boolean
    Public Property PaymentMethodID As Integer?
    Public Property SaleByUID As Integer?
    Public Property SalesOrderNo As Integer?
    Public Property StockTypeID As Integer?
    ''' <summary>
    ''' Like the dates, these two IDs are carried over unchanged by ApplyLinq and take no part in
    ''' the in-memory filter.
    ''' </summary>
    Public Property FilterOrderStatusID As Integer?
    Public Property FilterSaleLocationID As Integer?
    Public Property IsTilburyDispatch As Boolean
    Public Property WooCommerceNo As Integer?
    ''' <summary>
    ''' In ApplyLinq this matches the whole column value, ignoring case. It is not a partial or
    ''' prefix match.
    ''' </summary>
    Public Property ClientPORef As String

   ''' <summary>
   ''' Each read builds a fresh list with one input parameter per property, named after the property
   ''' and in declaration order. Each value is passed to ParameterHelper exactly as stored, Nothing
   ''' included.
   ''' </summary>
   Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)

            parameters.Add(ParameterHelper.CreateParameter("DispatchFromDate", SqlDbType.Date, ParameterDirection.Input, DispatchFromDate))
            parameters.Add(ParameterHelper.CreateParameter("DispatchToDate", SqlDbType.Date, ParameterDirection.Input, DispatchToDate))
            parameters.Add(ParameterHelper.CreateParameter("OrderFromDate", SqlDbType.Date, ParameterDirection.Input, OrderFromDate))
            parameters.Add(ParameterHelper.CreateParameter("OrderToDate", SqlDbType.Date, ParameterDirection.Input, OrderToDate))
            parameters.Add(ParameterHelper.CreateParameter("AccountManagerUID", SqlDbType.Int, ParameterDirection.Input, AccountManagerUID))
            parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            parameters.Add(ParameterHelper.CreateParameter("ClientTypeID", SqlDbType.Int, ParameterDirection.Input, ClientTypeID))
            parameters.Add(ParameterHelper.CreateParameter("IsNotFullyDispatched", SqlDbType.Bit, ParameterDirection.Input, IsNotFullyDispatched))
            parameters.Add(ParameterHelper.CreateParameter("IsUnPaid", SqlDbType.Bit, ParameterDirection.Input, IsUnPaid))
            parameters.Add(ParameterHelper.CreateParameter("PaymentMethodID", SqlDbType.Int, ParameterDirection.Input, PaymentMethodID))
            parameters.Add(ParameterHelper.CreateParameter("SaleByUID", SqlDbType.Int, ParameterDirection.Input, SaleByUID))
            parameters.Add(ParameterHelper.CreateParameter("SalesOrderNo", SqlDbType.Int, ParameterDirection.Input, SalesOrderNo))
            parameters.Add(ParameterHelper.CreateParameter("StockTypeID", SqlDbType.Int, ParameterDirection.Input, StockTypeID))
            parameters.Add(ParameterHelper.CreateParameter("FilterOrderStatusID", SqlDbType.Int, ParameterDirection.Input, FilterOrderStatusID))
            parameters.Add(ParameterHelper.CreateParameter("FilterSaleLocationID", SqlDbType.Int, ParameterDirection.Input, FilterSaleLocationID))
            parameters.Add(ParameterHelper.CreateParameter("IsTilburyDispatch", SqlDbType.Bit, ParameterDirection.Input, IsTilburyDispatch))
            parameters.Add(ParameterHelper.CreateParameter("WooCommerceNo", SqlDbType.Int, ParameterDirection.Input, WooCommerceNo))
            parameters.Add(ParameterHelper.CreateParameter("ClientPORef", SqlDbType.VarChar, ParameterDirection.Input, ClientPORef))

            Return parameters
        End Get
    End Property

   ''' <summary>
   ''' Each read rebuilds SQLParameters and copies the references into a new list. A caller that
   ''' changes this list does not affect later reads.
   ''' </summary>
   Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Leaves every nullable criterion as Nothing and every flag as False, so no criterion narrows
    ''' anything until it is set.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' All arguments are positional and several share a type, so swapping two Integer? arguments
    ''' here or in ApplyLinq's call would still compile. The values would then land in the wrong
    ''' criteria.
    ''' </summary>
    Sub New(DispatchFromDate As Date?, DispatchToDate As Date?, OrderFromDate As Date?, OrderToDate As Date?, AccountManagerUID As Integer?, ClientID As Integer?, ClientTypeID As Integer?, IsNotFullyDispatched As Boolean, IsUnPaid As Boolean, PaymentMethodID As Integer?, SaleByUID As Integer?, SalesOrderNo As Integer?, StockTypeID As Integer?, FilterOrderStatusID As Integer?, FilterSaleLocationID As Integer?, IsTilburyDispatch As Boolean, WooCommerceNo As Integer?, ClientPORef As String)
        Me.DispatchFromDate = DispatchFromDate
        Me.DispatchToDate = DispatchToDate
        Me.OrderFromDate = OrderFromDate
        Me.OrderToDate = OrderToDate
        Me.AccountManagerUID = AccountManagerUID
        Me.ClientID = ClientID
        Me.ClientTypeID = ClientTypeID
        Me.IsNotFullyDispatched = IsNotFullyDispatched
        Me.IsUnPaid = IsUnPaid
        Me.PaymentMethodID = PaymentMethodID
        Me.SaleByUID = SaleByUID
        Me.SalesOrderNo = SalesOrderNo
        Me.StockTypeID = StockTypeID
        Me.FilterOrderStatusID = FilterOrderStatusID
        Me.FilterSaleLocationID = FilterSaleLocationID
        Me.IsTilburyDispatch = IsTilburyDispatch
        Me.WooCommerceNo = WooCommerceNo
        Me.ClientPORef = ClientPORef

    End Sub

    ''' <summary>
    ''' This returns a new copy of the cache, filtered on the linq parameters.
    ''' For parameters set to null they will be ignored.
    ''' </summary>
    Public Function ApplyLinq(AccountManagerUID As Integer?, ClientID As Integer?, ClientTypeID As Integer?, IsNotFullyDispatched As Boolean, IsUnPaid As Boolean, PaymentMethodID As Integer?, SaleByUID As Integer?, SalesOrderNo As Integer?, StockTypeID As Integer?, IsTilburyDispatch As Boolean, WooCommerceNo As Integer?, ClientPORef As String) As CacheItem

        'Create a new copy of the cache.
        Dim cacheitem As New CacheItem(DispatchFromDate, DispatchToDate, OrderFromDate, OrderToDate, Me.AccountManagerUID, Me.ClientID, Me.ClientTypeID, Me.IsNotFullyDispatched, Me.IsUnPaid, Me.PaymentMethodID, Me.SaleByUID, Me.SalesOrderNo, Me.StockTypeID, FilterOrderStatusID, FilterSaleLocationID, Me.IsTilburyDispatch, Me.WooCommerceNo, Me.ClientPORef)

        'Apply linq filter parameters
        'Note: These variables are exposed in the Linq parameters partial CacheItems.
        'Use these variables when appling the Linq filter below:
        cacheitem.AccountManagerUID = AccountManagerUID
        ' These overwrite the values copied from this item, so the returned item records the
        ' filter actually applied. A caller passing Nothing therefore clears a criterion rather
        ' than inheriting the source's value.
        cacheitem.ClientID = ClientID
        cacheitem.ClientTypeID = ClientTypeID
        cacheitem.IsNotFullyDispatched = IsNotFullyDispatched
        cacheitem.IsUnPaid = IsUnPaid
        cacheitem.PaymentMethodID = PaymentMethodID
        cacheitem.SaleByUID = SaleByUID
        cacheitem.SalesOrderNo = SalesOrderNo
        cacheitem.StockTypeID = StockTypeID
        cacheitem.IsTilburyDispatch = IsTilburyDispatch
        cacheitem.WooCommerceNo = WooCommerceNo
        cacheitem.ClientPORef = ClientPORef

        ' The copy keeps the source's ID and expiry values, so both items report the same cache
        ' identity and lifetime.
        cacheitem.CacheItemID = Me.CacheItemID
        cacheitem.CacheExpiryMins = Me.CacheExpiryMins
        cacheitem.ExpiryDateTime = Me.ExpiryDateTime

        'These fields may have already changed from the orginal proc to impact on the column name. E.g When col moved to @CommonCriteria.
        'Therefore we need to link them to the new cache.
        cacheitem.ProcName = Me.ProcName
        cacheitem.RootName = Me.RootName
        cacheitem.RootDisplayName = Me.RootDisplayName
        cacheitem.IsMaxRows = Me.IsMaxRows

        'Filter on linq parameters
        If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
            ' Declared outside the Try so the rows can be used after the filtering block.
            Dim results As IEnumerable(Of DataRow)

            Try

                ' LINQ query, run by ToList inside this Try. A Boolean flag set to False means
                ' "no filter", not "match False rows". A set Integer? filter drops rows whose
                ' column is null, because the lifted comparison gives Nothing and Where treats
                ' that as False. When a Boolean flag is True, its column is read as a
                ' non-nullable Boolean, so a null in that column makes Field throw. ClientPORef
                ' matches the whole value, ignoring case, and a null column counts as "". So a
                ' filter of "" keeps only rows whose ref is null or empty.
                results = From row In MasterData
                     Where (cacheitem.AccountManagerUID Is Nothing OrElse (cacheitem.AccountManagerUID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.ACCOUNTMANAGERUID) = cacheitem.AccountManagerUID)) AndAlso
                             (cacheitem.ClientID Is Nothing OrElse (cacheitem.ClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = cacheitem.ClientID)) AndAlso
                             (cacheitem.ClientTypeID Is Nothing OrElse (cacheitem.ClientTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTTYPEID) = cacheitem.ClientTypeID)) AndAlso
                             (cacheitem.IsNotFullyDispatched = False OrElse (cacheitem.IsNotFullyDispatched = True AndAlso row.Field(Of Boolean)(Fields.ISNOTFULLYDISPATCHED) = cacheitem.IsNotFullyDispatched)) AndAlso
                             (cacheitem.IsUnPaid = False OrElse (cacheitem.IsUnPaid = True AndAlso row.Field(Of Boolean)(Fields.ISUNPAID) = cacheitem.IsUnPaid)) AndAlso
                             (cacheitem.PaymentMethodID Is Nothing OrElse (cacheitem.PaymentMethodID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.PAYMENTMETHODID) = cacheitem.PaymentMethodID)) AndAlso
                             (cacheitem.SaleByUID Is Nothing OrElse (cacheitem.SaleByUID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.SALEBYUID) = cacheitem.SaleByUID)) AndAlso
                             (cacheitem.SalesOrderNo Is Nothing OrElse (cacheitem.SalesOrderNo IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.SALESORDERNO) = cacheitem.SalesOrderNo)) AndAlso
                             (cacheitem.StockTypeID Is Nothing OrElse (cacheitem.StockTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.STOCKTYPEID) = cacheitem.StockTypeID)) AndAlso
                             (cacheitem.IsTilburyDispatch = False OrElse (cacheitem.IsTilburyDispatch = True AndAlso row.Field(Of Boolean)(Fields.ISTILBURYDISPATCH) = cacheitem.IsTilburyDispatch)) AndAlso
                             (cacheitem.WooCommerceNo Is Nothing OrElse (cacheitem.WooCommerceNo IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.WOOCOMMERCENO) = cacheitem.WooCommerceNo)) AndAlso
                             ((cacheitem.ClientPORef Is Nothing) OrElse ((cacheitem.ClientPORef IsNot Nothing) AndAlso If(row.Field(Of String)(Fields.CLIENTPOREF), "").ToUpper = cacheitem.ClientPORef.ToUpper))
             Select row
                ' Holding the rows in a List means the Count check further down reads a stored
                ' count instead of running the whole Where clause again.
                results = results.ToList()

            Catch ex As Exception
                ' Any failure, such as a null in a Boolean column, is rethrown with the procedure
                ' name. The original error is kept as InnerException.
                Throw New Exception("Linq filtering exception for SalesOrder_List", ex)
            End Try

            ' CopyToDataTable throws when given no rows, so an empty result must take the other
            ' branch.
            If Not results Is Nothing AndAlso results.Count > 0 Then
                ' Builds a new table with the source rows' schema and copies their values, so the
                ' source MasterData is not changed.
                cacheitem.MasterData = results.CopyToDataTable()
            Else
                ' An empty result still yields a non-null table with the same columns and no rows.
                ' Callers can bind to it without a null check.
                cacheitem.MasterData = MasterData.Clone 'Get the same columns
            End If

        Else
            ' Copy brings both schema and rows, so the new item gets its own table rather than
            ' sharing the source's.
            cacheitem.MasterData = MasterData.Copy
        End If

        ' The source item's MasterData and criteria are not changed by this call. Only the
        ' returned copy carries the filtered rows.
        Return cacheitem

    End Function

End Class
End Namespace
