' Serves product data for a client from an in-memory cache and loads it from a stored procedure on
' a miss. Get first drops expired entries from the shared CacheItemList, then picks the newest
' entry whose IsActive and ClientID match. If none matches, it runs usp_GetProduct_ByClientID,
' caps the rows at MaxRows, stores the result and records the outcome through Finalise. The
' hourglass and truncated-result hooks are invoked through null-conditional calls, so callers
' without handlers are unaffected.
Option Explicit On
Option Strict On

Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework


Namespace DAL.Silos.Product_ByClientID


    Public Class API


        ''' <summary>
        ''' Used only on a cache miss, to open the database connection.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared by every Get call on this instance. BlockingCollection lets concurrent calls take
        ''' and add entries without extra locking.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "Product_ByClientID"

        ''' <summary>
        ''' Check whether specified cache exists or not
        ''' </summary>
        ''' <param name="id">ID of the cache we are checking the existence of</param>
        ''' <returns>Returns True if the cache DOES exist</returns>
        ''' <remarks></remarks>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                'Check whether specified cache exists
                Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        ''' <summary>
        ''' Default constructor
        ''' </summary>
        ''' <remarks>Requires AppDBCredentials class as a paramet</remarks>
        Public Sub New(appDbCredentials As AppDBCredentials)
            ' Stores the credentials; no connection is opened until Get misses the cache.
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns a CacheItem object which will potentially contain data read from the database
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function [Get](Optional ByVal IsActive As Boolean = False, Optional ByVal ClientID As Integer? = Nothing) As CacheItem
            ' Starts as a fresh item that carries the requested filters, and is replaced by a
            ' cached entry if one matches.
            Dim tempCacheItem = New CacheItem(IsActive, ClientID)
            tempCacheItem.ProcName = "usp_GetProduct_ByClientID"
            tempCacheItem.RootName = "Product_ByClientID"
            tempCacheItem.RootDisplayName = "Product_ByClientID"
            Dim webUserName As String = Nothing


            ' Records activity on every call, whether it is a hit or a miss.
            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now


            Try
                'First remove all expired caches
                Dim purgeCount As Integer = Me.CacheItemList.Count
                ' Takes each item once and puts back only the unexpired ones. BlockingCollection's
                ' default queue returns re-added items last, and bounding the loop by the starting
                ' count stops them from being taken again.
                For purgeIndex As Integer = 1 To purgeCount
                    Dim takenItem As CacheItem = Nothing
                    ' Stops early if another caller has emptied the collection in the meantime.
                    If Not Me.CacheItemList.TryTake(takenItem) Then Exit For
                    If takenItem.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(takenItem)
                Next


                'Now take the latest version of the specified cache
                For Each item In Me.CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)


                    'Note: Maxrows cache are checked FIRST
                    If item.IsMaxRows = True Then
                        ' An entry flagged IsMaxRows matches only when both IsActive and ClientID
                        ' pass ExactMatch.
                        If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.IsActive, IsActive) AndAlso QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                            tempCacheItem = item
                            Exit For
                        End If
                    Else
                        'Otherwise
                        'Make sure it matches the parameters we are interested in
                        If item.IsActive <> IsActive Then Continue For
                        ' A plain entry needs an equal IsActive and an ExactMatch on ClientID. The
                        ' first match in newest-expiry order wins.
                        If Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then Continue For
                        tempCacheItem = item
                        Exit For
                    End If
                Next


                ' This method gives each item its MasterData before storing it, so Nothing here
                ' means no cached entry was chosen and the database must be queried.
                If tempCacheItem.MasterData Is Nothing Then
                    ' Ticks are 100-nanosecond units. Two loads in the same tick get the same ID,
                    ' and CacheExists still reports True for it.
                    tempCacheItem.CacheItemID = DateTime.Now.Ticks
                    ' The timeout, the expiry minutes and the row cap all come from settings keyed
                    ' by the same procedure.
                    tempCacheItem.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProduct_ByClientID)
                    tempCacheItem.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProduct_ByClientID)
                    tempCacheItem.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProduct_ByClientID)


                    Dim connection As New Connection
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim SqlCommand As SqlClient.SqlCommand
                    Dim dt As New DataTable
                    ' Start time passed to Finalise for timing the load.
                    Dim startTicks As Long = DateTime.Now.Ticks
                    tempCacheItem.Parameters = tempCacheItem.SQLParameters


                    Try
                        'Show HOURGLASS here
                        QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()


                        If connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(connection.ConnectionError)


                        SqlCommand = New SqlClient.SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = tempCacheItem.QueryTimeout, .CommandText = tempCacheItem.ProcName}
                        SqlCommand.Parameters.AddRange(tempCacheItem.SQLParameters.ToArray)
                        adapter.SelectCommand = SqlCommand

                        ' BeginLoadData suspends constraint checks and index upkeep during Fill,
                        ' and EndLoadData restores them.
                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()


                        ' Example: with MaxRows 500 and 800 returned rows, the code sets IsMaxRows
                        ' and keeps the first 500 rows. MaxRows 0 gives an empty clone, because
                        ' CopyToDataTable throws on an empty sequence. A Nothing MaxRows means no
                        ' cap.
                        If tempCacheItem.MaxRows IsNot Nothing AndAlso dt.Rows.Count > tempCacheItem.MaxRows Then
                            tempCacheItem.IsMaxRows = True
                            dt = If(tempCacheItem.MaxRows.Value > 0, dt.AsEnumerable.Take(tempCacheItem.MaxRows.Value).CopyToDataTable, dt.Clone())
                        End If
                        tempCacheItem.MasterData = dt
                        ' Only a load that reaches this line is cached; a failed query is never
                        ' added to the list.
                        Me.CacheItemList.Add(tempCacheItem)


                        ' Reports the outcome. In the Catch blocks below, the SqlException and the
                        ' general exception go in different argument slots.
                        tempCacheItem.Finalise(webUserName, startTicks, , , , False)


                    Catch sqlEx As SqlClient.SqlException
                        tempCacheItem.Finalise(webUserName, startTicks, , , sqlEx, False)
                    Catch ex As Exception
                        tempCacheItem.Finalise(webUserName, startTicks, , ex, , False)
                    Finally
                        ' Closes and disposes the connection and adapter even when Fill throws.
                        If connection IsNot Nothing Then connection.CloseConn()
                        connection.Dispose()
                        adapter.Dispose()
                    End Try


                    ' A failed load returns at once and skips the max-rows handler.
                    If tempCacheItem.Success = False Then Return tempCacheItem
                End If


                'Show IsMaxRows here if appropriate
                If tempCacheItem.IsMaxRows Then QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(tempCacheItem)


                ' The outer Finally runs the hide hook on every return, including cache hits where
                ' no hourglass was shown.
                Return tempCacheItem


            Finally
                'Hide HOURGLASS here
                QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function


    End Class


End Namespace
