' Holds the filter values for the sales-order dispatch list query and turns them into
' stored-procedure parameters. SQLParameters sends all nine values to the database. ApplyLinq
' builds a new item from one that is already loaded by re-filtering its MasterData rows in memory
' on five of those values. The new item keeps its source's date range, dispatch location and
' sale-location filter unchanged, and only the other five values narrow the rows.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers


Namespace DAL.Silos.SalesOrder_DispatchList


Public Class CacheItem
Inherits Framework.CacheItem

''' <summary>
''' For the nullable filters from here to DeliveryMethodID, Nothing means unset; in ApplyLinq a
''' Nothing filter lets every row through.
''' </summary>
Public Property ScheduledFromDate As Date?
Public Property ScheduledToDate As Date?
Public Property ClientID As Integer?
Public Property DeliveryLocationID As Integer?
Public Property DispatchLocationID As Integer?
''' <summary>
''' This is not nullable, so it defaults to False. In ApplyLinq, False means no checkout filtering
''' rather than only rows that are not checked out.
''' </summary>
Public Property IsDispatchCheckout As Boolean
Public Property SalesOrderNo As Integer?
Public Property FilterSaleLocationID As Integer?
Public Property DeliveryMethodID As Integer?

''' <summary>
''' Builds a new list on each read, with one input parameter per filter in declaration order; the
''' names must match the stored procedure's parameter names.
''' </summary>
Public ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
        Dim parameters As New List(Of SqlParameter)
        parameters.Add(ParameterHelper.CreateParameter("ScheduledFromDate", SqlDbType.Date, ParameterDirection.Input, ScheduledFromDate))
        parameters.Add(ParameterHelper.CreateParameter("ScheduledToDate", SqlDbType.Date, ParameterDirection.Input, ScheduledToDate))
        parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
        parameters.Add(ParameterHelper.CreateParameter("DeliveryLocationID", SqlDbType.Int, ParameterDirection.Input, DeliveryLocationID))
        parameters.Add(ParameterHelper.CreateParameter("DispatchLocationID", SqlDbType.Int, ParameterDirection.Input, DispatchLocationID))
        parameters.Add(ParameterHelper.CreateParameter("IsDispatchCheckout", SqlDbType.Bit, ParameterDirection.Input, IsDispatchCheckout))
        parameters.Add(ParameterHelper.CreateParameter("SalesOrderNo", SqlDbType.Int, ParameterDirection.Input, SalesOrderNo))
        parameters.Add(ParameterHelper.CreateParameter("FilterSaleLocationID", SqlDbType.Int, ParameterDirection.Input, FilterSaleLocationID))
        parameters.Add(ParameterHelper.CreateParameter("DeliveryMethodID", SqlDbType.Int, ParameterDirection.Input, DeliveryMethodID))
        Return parameters
    End Get
End Property

''' <summary>
''' Holds the same nine entries as SQLParameters, copied into a separate list.
''' </summary>
Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
        Dim parameters As New List(Of SqlParameter)
        parameters.AddRange(SQLParameters)
        Return parameters
    End Get
End Property

''' <summary>
''' Leaves every nullable filter as Nothing and IsDispatchCheckout False.
''' </summary>
Public Sub New()
End Sub

Public Sub New(ScheduledFromDate As Date?, ScheduledToDate As Date?, ClientID As Integer?, DeliveryLocationID As Integer?, DispatchLocationID As Integer?, IsDispatchCheckout As Boolean, SalesOrderNo As Integer?, FilterSaleLocationID As Integer?, DeliveryMethodID As Integer?)
    Me.ScheduledFromDate = ScheduledFromDate
    Me.ScheduledToDate = ScheduledToDate
    Me.ClientID = ClientID
    Me.DeliveryLocationID = DeliveryLocationID
    Me.DispatchLocationID = DispatchLocationID
    Me.IsDispatchCheckout = IsDispatchCheckout
    Me.SalesOrderNo = SalesOrderNo
    Me.FilterSaleLocationID = FilterSaleLocationID
    Me.DeliveryMethodID = DeliveryMethodID
End Sub

''' <summary>
''' Returns a new item rather than changing this one. The constructor copies the current filters,
''' then the initializer replaces the five given as arguments and copies the base-class cache
''' metadata. Example: ClientID 5, IsDispatchCheckout True and the rest Nothing keeps only rows with
''' CLIENTID 5 and ISDISPATCHCHECKOUT true, whatever their delivery location, order number or
''' method.
''' </summary>
Public Function ApplyLinq(ByVal ClientID As Integer?, DeliveryLocationID As Integer?, IsDispatchCheckout As Boolean, SalesOrderNo As Integer?, DeliveryMethodID As Integer?) As CacheItem

    Dim cachedItem As New CacheItem(ScheduledFromDate, ScheduledToDate, Me.ClientID, Me.DeliveryLocationID, DispatchLocationID, Me.IsDispatchCheckout, Me.SalesOrderNo, FilterSaleLocationID, Me.DeliveryMethodID) With
    {
        .ClientID = ClientID,
        .DeliveryLocationID = DeliveryLocationID,
        .IsDispatchCheckout = IsDispatchCheckout,
        .SalesOrderNo = SalesOrderNo,
        .DeliveryMethodID = DeliveryMethodID,
        .CacheItemID = CacheItemID,
        .CacheExpiryMins = CacheExpiryMins,
        .ExpiryDateTime = ExpiryDateTime,
        .ProcName = ProcName,
        .RootName = RootName,
        .RootDisplayName = RootDisplayName,
        .IsMaxRows = IsMaxRows
    }

    If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        Dim rows As IEnumerable(Of DataRow)
        Try
            ' Each clause passes when its filter is Nothing (for the checkout flag, False);
            ' otherwise the row's column must equal it. Field(Of Boolean) fails on a null checkout
            ' column, and that error is wrapped below.
            rows = From row In MasterData.AsEnumerable
                   Where (cachedItem.ClientID Is Nothing OrElse (cachedItem.ClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = cachedItem.ClientID)) AndAlso
                         (cachedItem.DeliveryLocationID Is Nothing OrElse (cachedItem.DeliveryLocationID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.DELIVERYLOCATIONID) = cachedItem.DeliveryLocationID)) AndAlso
                         (Not cachedItem.IsDispatchCheckout OrElse (cachedItem.IsDispatchCheckout AndAlso row.Field(Of Boolean)(Fields.ISDISPATCHCHECKOUT))) AndAlso
                         (cachedItem.SalesOrderNo Is Nothing OrElse (cachedItem.SalesOrderNo IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.SALESORDERNO) = cachedItem.SalesOrderNo)) AndAlso
                         (cachedItem.DeliveryMethodID Is Nothing OrElse (cachedItem.DeliveryMethodID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.DELIVERYMETHODID) = cachedItem.DeliveryMethodID))
                   Select row
            ' Forces the deferred query to run here, inside the Try, so cast or column errors are
            ' caught and wrapped instead of surfacing later.
            rows = rows.ToList()
        Catch ex As Exception
            Throw New Exception("Linq filtering exception for SalesOrder_DispatchList", ex)
        End Try
        ' CopyToDataTable throws on an empty sequence, so when nothing matches, the source schema
        ' is cloned to give an empty table with the same columns.
        If rows IsNot Nothing AndAlso rows.Count > 0 Then
            cachedItem.MasterData = rows.CopyToDataTable
        Else
            cachedItem.MasterData = MasterData.Clone
        End If
    Else
        ' Copy duplicates schema and rows, so the new item does not share a DataTable with its
        ' source.
        cachedItem.MasterData = MasterData.Copy
    End If
    Return cachedItem

End Function

End Class


End Namespace
