' Serves ProductItemCost_List rows through a per-instance in-memory cache. Get first removes
' expired items from CacheItemList, then looks for a cached item with a matching ProductID. It
' runs usp_GetProductItemCost_List only when no match is found. A fetched table is capped at
' MaxRows, stored in a new CacheItem, added to the list and passed to Finalise. The RENNONOR
' hourglass callbacks show during a query and hide on every exit. The CacheItem subclass supplies
' the ProductID parameter, and Fields names the result columns.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.ProductItemCost_List

    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' BlockingCollection allows concurrent Add and TryTake, so one API instance can be shared
        ''' across threads. The cache lives only as long as this instance.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of DAL.Silos.ProductItemCost_List.CacheItem)
        Friend Property CacheName As String

        ''' <summary>
        ''' Because this is the Default property, api(id) reads it directly.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                CacheExists = CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Sub New(appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials)
            Me.CacheItemList = New BlockingCollection(Of DAL.Silos.ProductItemCost_List.CacheItem)
            Me.CacheName = "ProductItemCost_List"
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get] _
                                    (Optional ProductID As Integer? = Nothing _
                             ) As CacheItem

            Dim cacheItem As CacheItem = New CacheItem(ProductID)
            cacheItem.ProcName = "usp_GetProductItemCost_List"
            cacheItem.RootName = "ProductItemCost_List"
            cacheItem.RootDisplayName = "ProductItemCost_List"

            ' Stays Nothing in this method and is passed as is to every Finalise call.
            Dim webUserName As String = Nothing

            ' Set on every call, including cache hits, before any database work.
            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try

                Dim evictNow As Date = Date.Now
                ' Expired items are removed by taking each item out and re-adding the unexpired
                ' ones. The loop is bounded by the count captured beforehand, so each item present
                ' at that moment is examined once. Example: three items with one expired gives
                ' three takes and two re-adds.
                If CacheItemList.Any(Function(cached) cached.ExpiryDateTime <= evictNow) Then
                    Dim evictCount As Integer = CacheItemList.Count
                    Dim taken As DAL.Silos.ProductItemCost_List.CacheItem = Nothing
                    For i As Integer = 1 To evictCount
                        If Not CacheItemList.TryTake(taken) Then Exit For
                        If taken.ExpiryDateTime > evictNow Then CacheItemList.Add(taken)
                    Next
                End If

                ' Ordering by ExpiryDateTime descending means that, when several cached items
                ' match, the one expiring latest is used.
                For Each item As DAL.Silos.ProductItemCost_List.CacheItem In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)
                    If item.IsMaxRows Then
                        If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.ProductID, ProductID) Then
                            cacheItem = item
                            Exit For
                        End If
                    Else
                        If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.ProductID, ProductID) Then
                            cacheItem = item
                            Exit For
                        Else
                            Continue For
                        End If
                    End If
                Next

                ' A cached item is added to the list only after its MasterData is set, so a hit
                ' skips this block; only the new item built at the top reaches it.
                If cacheItem.MasterData Is Nothing Then

                    ' Uses the current time in ticks as the item's ID, which is what CacheExists
                    ' compares against.
                    cacheItem.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry and row cap are all looked up from DataLayer settings keyed
                    ' by this procedure.
                    cacheItem.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProductItemCost_List)
                    cacheItem.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProductItemCost_List)
                    cacheItem.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProductItemCost_List)

                    Dim conn As Connection = New Connection
                    Dim cmd As SqlCommand
                    Dim adapter As SqlDataAdapter = New SqlDataAdapter
                    Dim dt As DataTable = New DataTable
                    Dim startTicks As Long = Date.Now.Ticks

                    ' Stores a parameter list on the item; the command below gets another list
                    ' built from the same ProductID.
                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try
                        ' The null-conditional call does nothing when no handler is set. The hide
                        ' call in the outer Finally runs whether or not this line was reached.
                        QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                        If conn.OpenConn(_appDbCredentials.Server,
                                         _appDbCredentials.Database,
                                         _appDbCredentials.UserName,
                                         _appDbCredentials.Password) = False Then
                            Throw (New Exception(conn.ConnectionError))
                        End If

                        cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheItem.QueryTimeout,
                            .CommandText = cacheItem.ProcName
                        }
                        cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd

                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()

                        Dim rowCount As Integer = dt.Rows.Count
                        ' The table is trimmed only when it has more rows than the cap. Example:
                        ' MaxRows 500 and 620 rows keeps the first 500 and sets IsMaxRows. With
                        ' MaxRows 0, any rows give an empty clone, because CopyToDataTable throws
                        ' on an empty sequence.
                        If rowCount > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            dt = If(cacheItem.MaxRows > 0, dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable, dt.Clone())
                        End If

                        cacheItem.MasterData = dt

                        ' The item is cached before Finalise runs, so it is already visible to
                        ' later Get calls.
                        Me.CacheItemList.Add(cacheItem)

                        cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlException
                        ' A SqlException goes into a different Finalise argument than any other
                        ' exception, so the two kinds are passed separately.
                        cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        cacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' Success is read after Finalise. An unsuccessful item is returned here
                    ' without the max-rows callback; the outer Finally still hides the hourglass.
                    If cacheItem.Success = False Then
                        Return cacheItem
                    End If
                End If

                ' Runs for fresh and cached items alike, so a cached capped result raises the
                ' max-rows callback again on every hit.
                If cacheItem.IsMaxRows Then
                    QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If

                [Get] = cacheItem
            Finally
                QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    Public Class CacheExpiry

    End Class

    ''' <summary>
    ''' ProductID is the only filter. It becomes the procedure's single parameter and is the value
    ''' Get matches cached items on.
    ''' </summary>
    Public Class CacheItem : Inherits QUAVIRA.Common.DAL.Framework.CacheItem
        Public Property ProductID As Integer?
        ''' <summary>
        ''' Built anew on every read, so it always reflects the current ProductID.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter(
                    "ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
                Return parameters
            End Get
        End Property
        ''' <summary>
        ''' Its own list, holding the same parameter objects as a fresh SQLParameters read.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property
        Public Sub New()
        End Sub
        Public Sub New(ProductID As Integer?)
            Me.ProductID = ProductID
        End Sub
    End Class

    ''' <summary>
    ''' Column names of the usp_GetProductItemCost_List result, used as keys for reading fields from
    ''' MasterData rows.
    ''' </summary>
    Public Module Fields
        Public BOTTLINGITEMCOST As String = "BOTTLINGITEMCOST"
        Public BOTTLINGMISCITEMCOST As String = "BOTTLINGMISCITEMCOST"
        Public BOTTLINGMULTIPLIER As String = "BOTTLINGMULTIPLIER"
        Public CALCQTY As String = "CALCQTY"
        Public EXCHANGERATE As String = "EXCHANGERATE"
        Public ITEMCOSTWEIGHTING As String = "ITEMCOSTWEIGHTING"
        Public ITEMDELIVERYCOST As String = "ITEMDELIVERYCOST"
        Public ITEMDELIVERYCOSTWEIGHTING As String = "ITEMDELIVERYCOSTWEIGHTING"
        Public ITEMDUTYCOST As String = "ITEMDUTYCOST"
        Public ITEMFULLCOST As String = "ITEMFULLCOST"
        Public ITEMFULLDELIVERYCOST As String = "ITEMFULLDELIVERYCOST"
        Public ITEMMOVEMENTQTY As String = "ITEMMOVEMENTQTY"
        Public ITEMNETQTY As String = "ITEMNETQTY"
        Public ITEMPURCHASEPRICE As String = "ITEMPURCHASEPRICE"
        Public ITEMPURCHASEQTY As String = "ITEMPURCHASEQTY"
        Public ITEMREDSCOST As String = "ITEMREDSCOST"
        Public ITEMRETURNQTY As String = "ITEMRETURNQTY"
        Public MOVEMENTDATETIME As String = "MOVEMENTDATETIME"
        Public PRODUCTID As String = "PRODUCTID"
        Public PRODUCTITEMCOSTID As String = "PRODUCTITEMCOSTID"
        Public PURCHASEORDERID As String = "PURCHASEORDERID"
        Public CURRENCYCODE As String = "CURRENCYCODE"
        Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"
        Public HASDELIVERYCOST As String = "HASDELIVERYCOST"
        Public PURCHASEORDERNO As String = "PURCHASEORDERNO"
        Public MAXDELIVERYORDERDATE As String = "MAXDELIVERYORDERDATE"
        Public MINDELIVERYORDERDATE As String = "MINDELIVERYORDERDATE"
        Public MAXDUTYONLYORDERDATE As String = "MAXDUTYONLYORDERDATE"
        Public MINDUTYONLYORDERDATE As String = "MINDUTYONLYORDERDATE"
        Public PURCHASEORDERLINEID As String = "PURCHASEORDERLINEID"
        Public HASDUTYCOST As String = "HASDUTYCOST"
        Public ITEMDUTYPRICECORRECTION As String = "ITEMDUTYPRICECORRECTION"
        Public ITEMPRICECORRECTION As String = "ITEMPRICECORRECTION"
    End Module

End Namespace
