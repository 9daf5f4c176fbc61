' Serves stock return purchase order line rows from a stored procedure and keeps loaded results in
' an in-memory cache, one entry per set of request values. API.Get first drops expired entries,
' then looks for a cached entry it can reuse, and loads from the database only when none fits. On
' success it hands the chosen entry to CacheItem.ApplyLinq, so the caller gets a filtered copy and
' not the cached table. Order dates must match a cached entry exactly, while PurchaseOrderNo and
' SupplierID can be narrowed from a broader entry. Entries cut at the row limit are reused only
' when all four values match.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.PurchaseOrderLine_StockReturnList
    Public Class API

    ''' <summary>
    ''' Server, database and login used to open a connection on each cache miss.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared store of loaded entries; BlockingCollection lets several callers take and add items
    ''' without extra locking.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "PurchaseOrderLine_StockReturnList"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True when at least one cached item has this ID, so a duplicated ID also gives True.
        Return (From item In CacheItemList _
                Where (item.CacheItemID = id)).Any()
      End Get
    End Property


        ''' <summary>
        ''' On success the caller gets a new item from ApplyLinq, so the cached table is never
        ''' handed out directly.
        ''' </summary>
        Public Function [Get](Optional OrderFromDate As Date? = Nothing,
                              Optional OrderToDate As Date? = Nothing,
                              Optional PurchaseOrderNo As Integer? = Nothing,
                              Optional SupplierID As Integer? = Nothing) As _
                                Silos.PurchaseOrderLine_StockReturnList.CacheItem


      ' Starts as an unloaded entry for this request; if the search below finds nothing reusable,
      ' this same object is loaded and cached.
      Dim cacheEntry = New PurchaseOrderLine_StockReturnList.CacheItem(OrderFromDate,
                                                                       OrderToDate,
                                                                       PurchaseOrderNo,
                                                                       SupplierID)
      cacheEntry.ProcName = "usp_GetPurchaseOrderLine_StockReturnList"
      cacheEntry.RootName = "PurchaseOrderLine_StockReturnList"
      cacheEntry.RootDisplayName = "PurchaseOrderLine_StockReturnList"

      Dim webUserName As String = Nothing
      ' Updated on every call, whether it is a cache hit or a load.
      RENNONOR.LastActivityDateTime = Date.Now

      Try
        'Remove any expired cacheItems ---------------------------------
        For takeIndex = 1 To CacheItemList.Count
          Dim takenItem As CacheItem = Nothing
          If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then
            CacheItemList.Add(takenItem)
          End If
        Next

        'Look for cached values matching parameters --------------------
        For Each cachedItem In (From item In CacheItemList
                                Order By item.ExpiryDateTime Descending)
          ' A truncated entry lacks the rows beyond MaxRows, so filtering it could miss matches;
          ' it is reused only when all four values match.
          If cachedItem.IsMaxRows Then
            'either parms match or we can linq - but MaxRows precludes the latter
            If cachedItem.OrderFromDate.ExactMatch(OrderFromDate) _
              AndAlso cachedItem.OrderToDate.ExactMatch(OrderToDate) _
              AndAlso cachedItem.PurchaseOrderNo.ExactMatch(PurchaseOrderNo) _
              AndAlso cachedItem.SupplierID.ExactMatch(SupplierID) Then

              cacheEntry = cachedItem
              Exit For
            End If
          Else
            'either parms match or we can linq
            'OrderFromDate
            If Not cachedItem.OrderFromDate.ExactMatch(OrderFromDate) Then
              Continue For
            End If
            'OrderToDate
            If Not cachedItem.OrderToDate.ExactMatch(OrderToDate) Then
              Continue For
            End If
            'PurchaseOrderNo (filterable)
            If cachedItem.PurchaseOrderNo.HasValue AndAlso
              Not cachedItem.PurchaseOrderNo.ExactMatch(PurchaseOrderNo) Then

              Continue For
            End If
            'SupplierID (filterable)
            If cachedItem.SupplierID.HasValue AndAlso
              Not cachedItem.SupplierID.ExactMatch(SupplierID) Then

              Continue For
            End If

            cacheEntry = cachedItem
            Exit For
          End If
        Next

        ' With no reusable entry, cacheEntry is still the one built above, whose MasterData has
        ' not been set, so this branch loads it.
        If cacheEntry.MasterData Is Nothing Then
          ' The current tick count serves as the entry's ID.
          cacheEntry.CacheItemID = Date.Now.Ticks
          ' Timeout, expiry and row limit are looked up per stored procedure from the data layer.
          cacheEntry.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_StockReturnList)
          cacheEntry.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_StockReturnList)
          cacheEntry.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_StockReturnList)

          Dim conn As New Framework.Connection
          Dim adapter As New SqlDataAdapter
          Dim DT As New DataTable
          Dim startTicks As Long = Date.Now.Ticks
          cacheEntry.Parameters = cacheEntry.SQLParameters
          Try
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' A failed open is raised with the connection's error text, so it is reported through
            ' the general Catch below.
            If Not conn.OpenConn(_appDbCredentials.Server,
                                    _appDbCredentials.Database,
                                    _appDbCredentials.UserName,
                                    _appDbCredentials.Password) Then

              Throw New Exception(conn.ConnectionError)
            End If

            Dim cmd As New SqlCommand With {.Connection = conn.Conn,
                                        .CommandType = CommandType.StoredProcedure,
                                        .CommandTimeout = cacheEntry.QueryTimeout,
                                        .CommandText = cacheEntry.ProcName}
            cmd.Parameters.AddRange(cacheEntry.SQLParameters.ToArray)
            adapter.SelectCommand = cmd

            ' BeginLoadData suspends notifications, index upkeep and constraints during Fill, and
            ' EndLoadData restores them.
            DT.BeginLoadData()
            adapter.Fill(DT)
            DT.EndLoadData()
            Dim rowCount = DT.Rows.Count
            ' Example: with MaxRows 500 and 620 rows, the first 500 rows are kept and IsMaxRows is
            ' set. With MaxRows 0, Take yields nothing and CopyToDataTable throws on an empty
            ' sequence, so an empty Clone with the same columns is stored instead.
            If rowCount > cacheEntry.MaxRows Then
              cacheEntry.IsMaxRows = True
              DT = If(cacheEntry.MaxRows > 0, DT.AsEnumerable.Take(cacheEntry.MaxRows).CopyToDataTable, DT.Clone())
            End If
            cacheEntry.MasterData = DT

            ' An entry is added to the cache only after Fill finished, and before Finalise records
            ' the outcome.
            CacheItemList.Add(cacheEntry)

            cacheEntry.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

          Catch ex As SqlException
            cacheEntry.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
          Catch ex As Exception
            cacheEntry.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
          Finally
            ' Runs whether the load succeeded or failed, releasing the connection and the adapter.
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If
            conn.Dispose()
            adapter.Dispose()
          End Try

          ' A failed load is returned as is, without filtering and without the max-rows handler.
          If Not cacheEntry.Success Then
            Return cacheEntry
          End If
        End If

        ' Raised for cache hits as well as fresh loads, whenever the rows were cut at MaxRows.
        If cacheEntry.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(cacheEntry)
        End If

        ' The dates are not passed because they already match this entry; only the two filterable
        ' values narrow the rows.
        Return cacheEntry.ApplyLinq(PurchaseOrderNo,
                                    SupplierID)

      Finally
        ' Runs on every exit, including cache hits where the hourglass was never shown and the
        ' early return after a failed load.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    End Class

    Public Class CacheExpiry

    End Class

    ''' <summary>
    ''' One cached result of the stock return procedure, with the four request values it was loaded
    ''' for.
    ''' </summary>
    Public Class CacheItem

        Inherits Framework.CacheItem


        Public Property OrderFromDate As Date?
        Public Property OrderToDate As Date?
        Public Property PurchaseOrderNo As Integer?
        Public Property SupplierID As Integer?

        ''' <summary>
        ''' Builds a new list on each read, sending the two dates as SQL date and the two numbers as
        ''' int; each property is added whether or not it holds a value.
        ''' </summary>
        Public ReadOnly Property SQLParameters() _
          As List(Of SqlParameter)

            Get
                Dim parameters As New List(Of SqlParameter)

                parameters.Add(Helpers.ParameterHelper.CreateParameter("OrderFromDate", SqlDbType.Date, ParameterDirection.Input, OrderFromDate))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("OrderToDate", SqlDbType.Date, ParameterDirection.Input, OrderToDate))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("PurchaseOrderNo", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderNo))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
                Return parameters

            End Get

        End Property

        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)

            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get

        End Property

    Public Sub New()

    End Sub

    Public Sub New(OrderFromDate As Date?,
                   OrderToDate As Date?,
                   PurchaseOrderNo As Integer?,
                   SupplierID As Integer?)


      Me.OrderFromDate = OrderFromDate
      Me.OrderToDate = OrderToDate
      Me.PurchaseOrderNo = PurchaseOrderNo
      Me.SupplierID = SupplierID
    End Sub

    ''' <summary>
    ''' Returns a new item with the MasterData rows that match the given PurchaseOrderNo and
    ''' SupplierID; the order dates are carried over from this item because they are not filtered
    ''' here.
    ''' </summary>
    Public Function ApplyLinq(PurchaseOrderNo As Integer?,
                              SupplierID As Integer?) As CacheItem

      Dim newCacheItem = New CacheItem(Me.OrderFromDate,
                                       Me.OrderToDate,
                                       Me.PurchaseOrderNo,
                                       Me.SupplierID)

      newCacheItem.PurchaseOrderNo = PurchaseOrderNo
      newCacheItem.SupplierID = SupplierID

      newCacheItem.CacheItemID = Me.CacheItemID
      newCacheItem.CacheExpiryMins = Me.CacheExpiryMins
      newCacheItem.ExpiryDateTime = Me.ExpiryDateTime
      newCacheItem.ProcName = Me.ProcName
      newCacheItem.RootName = Me.RootName
      newCacheItem.RootDisplayName = Me.RootDisplayName
      newCacheItem.IsMaxRows = Me.IsMaxRows

      If LinqParameters IsNot Nothing AndAlso
       LinqParameters.Count > 0 Then

        Dim lCollection As IEnumerable(Of DataRow)

        Try
          With newCacheItem
            ' ToList runs the query inside the Try, so errors in reading rows, such as a missing
            ' column, are wrapped there. A filter left as Nothing passes every row. A row whose
            ' column is DBNull never matches a set filter.
            lCollection = From row As DataRow In Me.MasterData
                          Where If(.PurchaseOrderNo.HasValue, .PurchaseOrderNo.HasValue AndAlso row.Field(Of Integer?)(Fields.PURCHASEORDERNO) = .PurchaseOrderNo, True) _
                            AndAlso If(.SupplierID.HasValue, .SupplierID.HasValue AndAlso row.Field(Of Integer?)(Fields.SUPPLIERID) = .SupplierID, True)
                          Select row

          End With
            lCollection = lCollection.ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for PurchaseOrderLine_StockReturnList", ex)
        End Try

        ' Example: rows with PURCHASEORDERNO 40, 41 and 41, filtered by PurchaseOrderNo 41 and
        ' SupplierID Nothing, give two rows; PurchaseOrderNo 42 gives none, and the Else branch
        ' keeps only the columns.
        If lCollection IsNot Nothing AndAlso
          lCollection.Count > 0 Then

          newCacheItem.MasterData = lCollection.CopyToDataTable
        Else
          newCacheItem.MasterData = Me.MasterData.Clone
        End If
      Else
        ' Copy gives an independent table with both schema and rows.
        newCacheItem.MasterData = Me.MasterData.Copy
      End If

      Return newCacheItem
    End Function

    End Class

    ''' <summary>
    ''' Column names of the procedure's result; ApplyLinq filters on PURCHASEORDERNO and SUPPLIERID.
    ''' </summary>
    Public Module Fields

        Public DELIVERYQTY As String = "DELIVERYQTY"
        Public ITEMQTY As String = "ITEMQTY"
        Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
        Public PURCHASEORDERID As String = "PURCHASEORDERID"
        Public PURCHASEORDERLINEID As String = "PURCHASEORDERLINEID"
        Public PURCHASEORDERLINENO As String = "PURCHASEORDERLINENO"
        Public PURCHASEORDERNO As String = "PURCHASEORDERNO"
        Public RETURNQTY As String = "RETURNQTY"
        Public STOCKTYPENAME As String = "STOCKTYPENAME"
        Public SUPPLIERID As String = "SUPPLIERID"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

    End Module

End Namespace
