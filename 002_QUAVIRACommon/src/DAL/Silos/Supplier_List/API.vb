' Serves supplier-list lookups from an in-memory cache and queries the database only when no
' cached result can answer the request. Get first drops expired entries, then searches the rest
' newest first for an entry that fits. On a miss it runs the stored procedure, trims oversized
' results, stores the entry in the shared collection and records the outcome through Finalise. A
' successful call ends in CacheItem.ApplyLinq, which returns a separate item narrowed to the
' requested filters rather than the cached object. Optional show and hide callbacks bracket the
' work.
Option Explicit On
Option Infer Off
Option Strict On
Imports System.Data.SqlClient
Imports System.Linq
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Supplier_List
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared by every Get call on this instance. Its default backing store is a first-in first-out
    ''' queue, which the expiry sweep relies on to visit each item once.
    ''' </summary>
    Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Supplier_List"

    Public Sub New(appDbCredentials As AppDBCredentials)
      Me._appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' The IDs compared here come from DateTime.Now.Ticks, which Get assigns when it loads an
        ' entry.
        Dim itemCount As Integer = CacheItemList.Where(Function(item) item.CacheItemID = id).Count()
        Return itemCount > 0
      End Get
    End Property

    Public Function [Get](Optional DBSearchText As String = Nothing, Optional IsActive As Boolean = False, Optional SupplierTypeID As Integer? = Nothing, Optional CurrencyID As Integer? = Nothing) As CacheItem

      Dim cacheEntry As New CacheItem(DBSearchText, IsActive, SupplierTypeID, CurrencyID)
      'Supplier_List
      cacheEntry.ProcName = "usp_GetSupplier_List"
      cacheEntry.RootName = "Supplier_List"
      cacheEntry.RootDisplayName = "Supplier_List"
      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now
      Try

        ' Takes Count items from the front and adds back only the unexpired ones at the back, so
        ' one pass visits each entry once and discards the rest. For example, 3 entries with one
        ' expired leave 2.
        For i As Integer = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next

        'Check that the cache item we want hasn't just been added by another user.
        For Each item As CacheItem In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)

          ' Candidates are checked newest expiry first. A truncated result lacks rows, so it can
          ' only serve a request whose filters are identical.
          If item.IsMaxRows Then

            If ExactMatch(item.DBSearchText, DBSearchText) _
                        AndAlso ExactMatch(item.IsActive, IsActive) _
                             AndAlso ExactMatch(item.SupplierTypeID, SupplierTypeID) _
                             AndAlso ExactMatch(item.CurrencyID, CurrencyID) Then
              cacheEntry = item
              Exit For
            End If

          Else

            ' A full result can serve a narrower request. The search text must be equal, but a
            ' cached IsActive of False or a Nothing type or currency accepts any requested value,
            ' and ApplyLinq filters the rows later. For example, cached ("ab", False, Nothing,
            ' Nothing) answers a request for ("ab", True, 3, Nothing).
            If item.DBSearchText = DBSearchText _
                        AndAlso (Not item.IsActive OrElse item.IsActive = IsActive) _
                             AndAlso (item.SupplierTypeID Is Nothing OrElse ExactMatch(item.SupplierTypeID, SupplierTypeID)) _
                             AndAlso (item.CurrencyID Is Nothing OrElse ExactMatch(item.CurrencyID, CurrencyID)) Then
              cacheEntry = item
              Exit For
            End If

          End If
        Next

        ' MasterData that is still Nothing means no cached entry matched, so the data is loaded
        ' from the database.
        If cacheEntry.MasterData Is Nothing Then

          ' Clock ticks act as the entry's ID, and CacheExists looks up that value.
          cacheEntry.CacheItemID = DateTime.Now.Ticks
          cacheEntry.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSupplier_List)
          cacheEntry.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSupplier_List)
          cacheEntry.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSupplier_List)

          Dim conn As New Connection()
          Dim Cmd As SqlCommand
          Dim adapter As New SqlDataAdapter()
          Dim dt As New DataTable
          Dim startTicks As Long = DateTime.Now.Ticks
          cacheEntry.Parameters = cacheEntry.SQLParameters

          Try

            RENNONOR.ShowDALHourGlass?.Invoke()

            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If

            Cmd = New SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = cacheEntry.QueryTimeout,
              .CommandText = cacheEntry.ProcName
            }
            Cmd.Parameters.AddRange(cacheEntry.SQLParameters.ToArray)
            adapter.SelectCommand = Cmd

            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()

            Dim totalRowsFound As Integer = dt.Rows.Count
            ' For example, with MaxRows 500 and 620 rows found, the first 500 are kept and the
            ' entry is marked truncated, which limits later reuse to exact matches.
            If totalRowsFound > cacheEntry.MaxRows Then
              cacheEntry.IsMaxRows = True
              dt = (From row In dt Take cacheEntry.MaxRows.Value).CopyToDataTable
            End If

            cacheEntry.MasterData = dt
            ' The entry is stored before Finalise runs and holds the rows as returned for this
            ' request's parameters.
            CacheItemList.Add(cacheEntry)

            cacheEntry.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

          Catch ex As SqlException
            ' SQL errors and other errors are passed to Finalise in separate arguments.
            cacheEntry.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
          Catch ex As Exception
            cacheEntry.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
          Finally
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If
            conn.Dispose()
            adapter.Dispose()
          End Try

          ' On failure the entry is returned without filtering, so the caller sees the outcome
          ' Finalise recorded.
          If Not cacheEntry.Success Then Return cacheEntry

        End If

        If cacheEntry.IsMaxRows Then
          RENNONOR.HandleDALIsMaxRows?.Invoke(cacheEntry)
        End If

        ' Filters by the requested values into a new item and leaves the cached rows as they were.
        cacheEntry = cacheEntry.ApplyLinq(IsActive, SupplierTypeID, CurrencyID)
        Return cacheEntry

      Finally
        ' Runs on every exit, including cache hits where the show callback was never invoked.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
