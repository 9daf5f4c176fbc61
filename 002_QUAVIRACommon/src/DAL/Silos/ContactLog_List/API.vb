' Serves ContactLog_List queries from an in-memory cache and falls back to the
' usp_GetContactLog_List stored procedure when no cached result can serve the request. Get first
' sweeps out expired entries, then looks for a reusable entry, newest expiry first. On a miss it
' loads rows with every filter sent to SQL, truncates them to the configured row limit, caches the
' result and finalises it. In both cases ApplyLinq narrows the entry's rows to the requested ID
' filters, so callers get a filtered copy rather than the cached table.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers.GeneralHelpers

Namespace DAL.Silos.ContactLog_List
Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials

  ''' <summary>
  ''' Shared cache of loaded results; entries leave it only through the expiry sweep at the start of
  ''' Get.
  ''' </summary>
  Friend Property CacheItemList As BlockingCollection(Of CacheItem)

  Friend Property CacheName As String

  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True when at least one cached item has this ID, so a duplicated ID also gives True.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
    End Get
  End Property


  Public Sub New(appDbCredentials As AppDBCredentials)
    CacheItemList = New BlockingCollection(Of CacheItem)

    CacheName = "ContactLog_List"

    _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get](Optional AddedDateFrom As Date? = Nothing, Optional AddedDateTo As Date? = Nothing, Optional DBSearchText As String = Nothing, Optional AccountManagerUID As Integer? = Nothing, Optional ActionByUID As Integer? = Nothing, Optional AddedByUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing, Optional ContactLogStatusID As Integer? = Nothing, Optional SupplierID As Integer? = Nothing) As CacheItem

    Dim CacheItem As New CacheItem(AddedDateFrom, AddedDateTo, DBSearchText, AccountManagerUID, ActionByUID, AddedByUID, ClientID, ContactLogStatusID, SupplierID)
    CacheItem.ProcName = "usp_GetContactLog_List"
    CacheItem.RootName = "ContactLog_List"
    CacheItem.RootDisplayName = "ContactLog_List"

    Dim webUserName As String = Nothing

    QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

    Try
      ' TryTake's argument is an out parameter, so each pass removes whatever item is at the head
      ' of the underlying queue, not the loop variable. Running it once per snapshot item cycles
      ' each entry through once and re-adds only those not yet expired.
      For Each CacheItemToClean In CacheItemList.ToArray()
        If CacheItemList.TryTake(CacheItemToClean) AndAlso CacheItemToClean.ExpiryDateTime > Date.Now Then
          CacheItemList.Add(CacheItemToClean)
        End If
      Next

      For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
        ' A truncated entry lacks the rows beyond the limit, so it can only serve a request whose
        ' nine filters all match exactly.
        If cachedItem.IsMaxRows Then
          If _
            ExactMatch(cachedItem.AddedDateFrom, AddedDateFrom) AndAlso
            ExactMatch(cachedItem.AddedDateTo, AddedDateTo) AndAlso
            ExactMatch(cachedItem.DBSearchText, DBSearchText) AndAlso
            ExactMatch(cachedItem.AccountManagerUID, AccountManagerUID) AndAlso
            ExactMatch(cachedItem.ActionByUID, ActionByUID) AndAlso
            ExactMatch(cachedItem.AddedByUID, AddedByUID) AndAlso
            ExactMatch(cachedItem.ClientID, ClientID) AndAlso
            ExactMatch(cachedItem.ContactLogStatusID, ContactLogStatusID) AndAlso
            ExactMatch(cachedItem.SupplierID, SupplierID) _
          Then
            CacheItem = cachedItem
            Exit For
          End If
        Else
          ' A full entry with matching dates and search text can serve any request that is at
          ' least as narrow, because an ID filter left empty on the entry covers every value. For
          ' example, an entry with ClientID Nothing serves a request for ClientID 5, and ApplyLinq
          ' then keeps only client 5's rows.
          If ExactMatch(cachedItem.AddedDateFrom, AddedDateFrom) Then
            If ExactMatch(cachedItem.AddedDateTo, AddedDateTo) Then
              ' Plain = on strings treats Nothing and an empty string as equal in VB.
              If cachedItem.DBSearchText = DBSearchText Then
                If Not cachedItem.AccountManagerUID.HasValue OrElse ExactMatch(cachedItem.AccountManagerUID, AccountManagerUID) Then
                  If Not cachedItem.ActionByUID.HasValue OrElse ExactMatch(cachedItem.ActionByUID, ActionByUID) Then
                    If Not cachedItem.AddedByUID.HasValue OrElse ExactMatch(cachedItem.AddedByUID, AddedByUID) Then
                      If Not cachedItem.ClientID.HasValue OrElse ExactMatch(cachedItem.ClientID, ClientID) Then
                        If Not cachedItem.ContactLogStatusID.HasValue OrElse ExactMatch(cachedItem.ContactLogStatusID, ContactLogStatusID) Then
                          If Not cachedItem.SupplierID.HasValue OrElse ExactMatch(cachedItem.SupplierID, SupplierID) Then
                            CacheItem = cachedItem
                            Exit For
                          End If
                        End If
                      End If
                    End If
                  End If
                End If
              End If
            End If
          End If
        End If
      Next

      ' MasterData is still Nothing only when no cached entry was picked, so this branch is the
      ' cache miss.
      If CacheItem.MasterData Is Nothing Then
        CacheItem.CacheItemID = Date.Now.Ticks

        CacheItem.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetContactLog_List)
        CacheItem.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetContactLog_List)
        CacheItem.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetContactLog_List)

        Dim conn As New Connection
        Dim cmd As SqlCommand
        Dim adapter As New SqlDataAdapter
        Dim dt As New DataTable
        Dim startTicks As Long = Date.Now.Ticks

        CacheItem.Parameters = CacheItem.SQLParameters

        Try
          QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

          If conn.OpenConn(
            _appDbCredentials.Server,
            _appDbCredentials.Database,
            _appDbCredentials.UserName,
            _appDbCredentials.Password
            ) = False Then
            Throw New Exception(conn.ConnectionError)
          End If

          cmd = New SqlCommand() With
            {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = CacheItem.QueryTimeout,
              .CommandText = CacheItem.ProcName
            }

          ' SQLParameters builds new parameter objects on each read, so these are not the ones
          ' stored in Parameters above; an SqlParameter can belong to only one command's
          ' collection.
          cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)

          adapter.SelectCommand = cmd

          dt.BeginLoadData()
          adapter.Fill(dt)
          dt.EndLoadData()

          ' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept and the entry
          ' is flagged. With MaxRows 0, any row triggers truncation to an empty clone, because
          ' CopyToDataTable throws on an empty sequence.
          If dt.Rows.Count > CacheItem.MaxRows Then
            CacheItem.IsMaxRows = True
            dt = If(CacheItem.MaxRows > 0, dt.AsEnumerable.Take(CacheItem.MaxRows).CopyToDataTable(), dt.Clone())
          End If

          CacheItem.MasterData = dt

          CacheItemList.Add(CacheItem)

          CacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          CacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
        Catch ex As Exception
          CacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
        Finally
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
          adapter.Dispose()
        End Try

        ' A failed load is returned as it is, without the in-memory filtering.
        If Not CacheItem.Success Then Return CacheItem
      End If

      If CacheItem.IsMaxRows Then
        QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)
      End If

      ' The cached entry is not handed out; ApplyLinq returns a new item with its own table.
      Return CacheItem.ApplyLinq(
          AccountManagerUID, ActionByUID, AddedByUID, ClientID, ContactLogStatusID, SupplierID
        )

    Finally
      ' Runs on every return path, including cache hits where the show hook was never invoked.
      QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

End Class
End Namespace
