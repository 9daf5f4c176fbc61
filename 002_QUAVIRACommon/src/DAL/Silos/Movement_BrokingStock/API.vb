' Serves Movement_BrokingStock rows through an in-memory cache of stored-procedure results,
' loading from the database only when no cached result can answer the request. Get first drops
' expired entries from the cache, then searches the remaining entries, latest expiry first, for
' one whose filters cover the request. On a miss it runs usp_GetMovement_BrokingStock with the
' three filters, cuts the rows to MaxRows when there are more, and caches the result. In both
' cases the chosen item goes through CacheItem.ApplyLinq, which returns a new filtered table, so
' callers never receive the cached table itself. RENNONOR hooks show and hide an hourglass and are
' told about truncated results.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Movement_BrokingStock
Public Class API

    ''' <summary>
    ''' Holds every cached result for this API instance; Get empties and refills it on each call to
    ''' remove expired entries.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Movement_BrokingStock"

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' This is the default property, so api(id) checks by CacheItemID, which is set from the clock
    ''' ticks when a result is loaded.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property


    ''' <summary>
    ''' A filter left as Nothing means no restriction on that column.
    ''' </summary>
    Public Function [Get](Optional ClientID As Integer? = Nothing, Optional LocationID As Integer? = Nothing, Optional ProductID As Integer? = Nothing) As CacheItem

        ' Starts as a new item carrying the request's filters; a cache hit replaces it, and a
        ' MasterData of Nothing afterwards means no cached item matched.
        Dim cacheResult As New CacheItem(ClientID, LocationID, ProductID)
            cacheResult.ProcName = "usp_GetMovement_BrokingStock"
            cacheResult.RootName = "Movement_BrokingStock"
            cacheResult.RootDisplayName = "Movement_BrokingStock"
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try

            'Clean cache entries that have expired through time
            Dim cleanNow As Date = Date.Now
            Dim takenItem As CacheItem = Nothing
            Dim liveItems As New List(Of CacheItem)
            ' Takes out every item and puts back only those whose ExpiryDateTime is later than
            ' now, so an item expiring at exactly this moment is dropped.
            While CacheItemList.TryTake(takenItem)
                If takenItem.ExpiryDateTime > cleanNow Then liveItems.Add(takenItem)
            End While
            For Each liveItem As CacheItem In liveItems
                CacheItemList.Add(liveItem)
            Next

            'Find cached items (within time) starting from most recent
            For Each cachedItem As CacheItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                ' A truncated result holds only the first MaxRows rows for its own filters, so a
                ' narrower request could be missing rows that were cut off.
                If cachedItem.IsMaxRows Then
                    'maxrows was used in cache gen
                    'This result only qualifies for re-use where the filters are the same (or both nothing)
                    If GeneralHelpers.ExactMatch(cachedItem.ClientID, ClientID) AndAlso
                       GeneralHelpers.ExactMatch(cachedItem.LocationID, LocationID) AndAlso
                       GeneralHelpers.ExactMatch(cachedItem.ProductID, ProductID) Then
                        cacheResult = cachedItem
                        Exit For
                    End If
                Else
                    ' No maxrows used in cache gen, so use this resultset if it contains the filters used for this request.
                    If cachedItem.ClientID.HasValue AndAlso Not GeneralHelpers.ExactMatch(cachedItem.ClientID, ClientID) Then _
                        Continue For
                    ' Example: a full cached result for ClientID 5 with no other filters answers
                    ' ClientID 5 with ProductID 9, because ApplyLinq then narrows it to product 9;
                    ' a request for ClientID 7 skips it.
                    If cachedItem.LocationID.HasValue AndAlso Not GeneralHelpers.ExactMatch(cachedItem.LocationID, LocationID) Then _
                        Continue For
                    If cachedItem.ProductID.HasValue AndAlso Not GeneralHelpers.ExactMatch(cachedItem.ProductID, ProductID) Then _
                        Continue For

                    cacheResult = cachedItem
                    Exit For
                End If
            Next

            If cacheResult.MasterData Is Nothing Then
                Dim MasterData As DataTable

                'Data not available in cache, so get from DB
                cacheResult.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry minutes and row limit are looked up for this procedure through
                ' RENNONOR.DataLayer.
                cacheResult.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement_BrokingStock)
                cacheResult.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement_BrokingStock)
                cacheResult.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement_BrokingStock)

                Dim conn As New Connection()
                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter

                MasterData = New DataTable
                Dim startTicks As Long = Date.Now.Ticks
                ' SQLParameters builds a new list on every read, so the list recorded here and the
                ' list added to the command are separate lists.
                cacheResult.Parameters = cacheResult.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open is thrown here and recorded through Finalise by the general
                    ' Catch.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    cmd = New SqlCommand() With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheResult.QueryTimeout,
                        .CommandText = cacheResult.ProcName
                    }

                    cmd.Parameters.AddRange(cacheResult.SQLParameters.ToArray)
                    adapter.SelectCommand = cmd
                    MasterData.BeginLoadData()
                    adapter.Fill(MasterData)
                    MasterData.EndLoadData()


                    Dim actualNumRows As Integer = MasterData.Rows.Count

                    ' Example: with MaxRows 1000 and 1500 rows returned, IsMaxRows becomes True
                    ' and only the first 1000 rows are kept.
                    If actualNumRows > cacheResult.MaxRows Then
                        cacheResult.IsMaxRows = True
                        MasterData = (From row In MasterData.AsEnumerable Take cacheResult.MaxRows).CopyToDataTable
                    End If

                    cacheResult.MasterData = MasterData
                    ' The result is cached only after the fill succeeds, so a failed load never
                    ' enters the cache.
                    CacheItemList.Add(cacheResult)
                    cacheResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch sqlex As SqlException
                    cacheResult.Finalise(webUserName, startTicks, Nothing, Nothing, sqlex, False)
                Catch ex As Exception
                    cacheResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Runs whether or not the fill succeeded.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try
                ' On failure the unfiltered request item is returned so the caller can read its
                ' error state.
                If Not cacheResult.Success Then
                    Return cacheResult
                End If
            End If
            ' Truncated results trigger the handler on fresh loads and on cache hits alike.
            If cacheResult.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheResult)
            ' Narrows the rows to exactly the requested filters and labels the returned item with
            ' those filters.
            Return cacheResult.ApplyLinq(ClientID, LocationID, ProductID)
        Finally
            ' Runs on every path, including cache hits where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class

End Namespace
