' Serves client list queries from an in-memory cache and goes to the database only when no cached
' item can answer. Get builds a request item from its arguments, drops expired items from
' CacheItemList, then looks for a reusable item, latest expiry first. On a miss it runs the stored
' procedure, caps the rows at the configured maximum, stores the item and finalises it; failures
' are recorded on the item rather than thrown. The resulting item is then filtered in memory by
' ApplyLinq with the caller's arguments before being returned.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Client_List

Public Class API

    ''' <summary>
    ''' Server, database and login used to open the connection for each database fetch in Get.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared by every call on this instance; items stay here until a later Get finds them expired.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of Client_List.CacheItem)
    Friend Property CacheName As String = "Client_List"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In Me.CacheItemList
                    Where item.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Optional Boolean arguments defaulting to Nothing become False. Leaving one out is therefore
    ''' the same as passing False, which turns that filter off.
    ''' </summary>
    Public Function [Get](
        Optional DBSearchText As String = Nothing,
        Optional AccountManagerUID As Integer? = Nothing,
        Optional ClientID As Integer? = Nothing,
        Optional ClientPriceGroupID As Integer? = Nothing,
        Optional ClientTypeID As Integer? = Nothing,
        Optional IsActive As Boolean = Nothing,
        Optional IsNotAnonymous As Boolean = Nothing,
        Optional FilterDirectDebitScheduleTypeID As Integer? = Nothing,
        Optional IsNotWWAgency As Boolean = Nothing,
        Optional IsWWAgency As Boolean = Nothing,
        Optional IsWooCommerce As Boolean = Nothing,
        Optional IsNotWooCommerce As Boolean = Nothing) As CacheItem

        ' Starts as the request item with no MasterData. It is replaced when a cache hit is found,
        ' so MasterData still being Nothing later means there was no hit.
        Dim cacheItem = New CacheItem(DBSearchText, AccountManagerUID, ClientID, ClientPriceGroupID, ClientTypeID, IsActive, IsNotAnonymous, FilterDirectDebitScheduleTypeID, IsNotWWAgency, IsWWAgency, IsWooCommerce, IsNotWooCommerce)
        cacheItem.ProcName = "usp_GetClient_List"
        cacheItem.RootName = "Client_List"
        cacheItem.RootDisplayName = "Client_List"

        Dim logFileName As String = Nothing

        ' Records the time of this call on RENNONOR.
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            ' Walks a snapshot. Each pass takes one item off the collection and puts it back only
            ' if its expiry is still in the future, so expired items are dropped and live ones
            ' re-added.
            For Each cacheItemListItem In Me.CacheItemList.ToArray()
                Dim cacheItemRemoved As CacheItem = Nothing
                If Me.CacheItemList.TryTake(cacheItemRemoved) AndAlso
                    cacheItemRemoved.ExpiryDateTime > DateTime.Now Then
                    Me.CacheItemList.Add(cacheItemRemoved)
                End If
            Next

            ' Items expiring latest are tried first, so the freshest fitting item wins.
            For Each cacheItemListItem In (From item In Me.CacheItemList
                                           Order By item.ExpiryDateTime Descending)
                ' An item capped at MaxRows holds only part of its result, so it can serve only a
                ' request whose every argument matches it according to ExactMatch.
                If cacheItemListItem.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(cacheItemListItem.DBSearchText, DBSearchText) AndAlso
                        GeneralHelpers.ExactMatch(cacheItemListItem.AccountManagerUID, AccountManagerUID) AndAlso
                        GeneralHelpers.ExactMatch(cacheItemListItem.ClientID, ClientID) AndAlso
                        GeneralHelpers.ExactMatch(cacheItemListItem.ClientPriceGroupID, ClientPriceGroupID) AndAlso
                        GeneralHelpers.ExactMatch(cacheItemListItem.ClientTypeID, ClientTypeID) AndAlso
                        GeneralHelpers.ExactMatch(cacheItemListItem.IsActive, IsActive) AndAlso
                        GeneralHelpers.ExactMatch(cacheItemListItem.IsNotAnonymous, IsNotAnonymous) AndAlso
                        GeneralHelpers.ExactMatch(cacheItemListItem.FilterDirectDebitScheduleTypeID, FilterDirectDebitScheduleTypeID) AndAlso
                        GeneralHelpers.ExactMatch(cacheItemListItem.IsNotWWAgency, IsNotWWAgency) AndAlso
                        GeneralHelpers.ExactMatch(cacheItemListItem.IsWWAgency, IsWWAgency) AndAlso
                        GeneralHelpers.ExactMatch(cacheItemListItem.IsWooCommerce, IsWooCommerce) AndAlso
                        GeneralHelpers.ExactMatch(cacheItemListItem.IsNotWooCommerce, IsNotWooCommerce) Then
                        cacheItem = cacheItemListItem
                        Exit For
                    End If
                Else
                    ' Search text must match outright. VB string comparison treats Nothing and an
                    ' empty string as equal here.
                    If cacheItemListItem.DBSearchText <> DBSearchText Then
                        Continue For
                    End If
                    ' A complete item can serve a narrower request. Each filter set on the cached
                    ' item (non-Nothing or True) must equal the request. An unset one means the
                    ' item holds rows for every value, which ApplyLinq narrows later. For example,
                    ' an item cached with ClientID Nothing and IsActive False serves a request for
                    ' ClientID 5 with IsActive True.
                    If Not cacheItemListItem.AccountManagerUID Is Nothing AndAlso
                        Not GeneralHelpers.ExactMatch(cacheItemListItem.AccountManagerUID, AccountManagerUID) Then
                        Continue For
                    End If
                    If Not cacheItemListItem.ClientID Is Nothing AndAlso
                        Not GeneralHelpers.ExactMatch(cacheItemListItem.ClientID, ClientID) Then
                        Continue For
                    End If
                    If Not cacheItemListItem.ClientPriceGroupID Is Nothing AndAlso
                        Not GeneralHelpers.ExactMatch(cacheItemListItem.ClientPriceGroupID, ClientPriceGroupID) Then
                        Continue For
                    End If
                    If Not cacheItemListItem.ClientTypeID Is Nothing AndAlso
                        Not GeneralHelpers.ExactMatch(cacheItemListItem.ClientTypeID, ClientTypeID) Then
                        Continue For
                    End If
                    If cacheItemListItem.IsActive = True AndAlso
                        cacheItemListItem.IsActive <> IsActive Then
                        Continue For
                    End If
                    If cacheItemListItem.IsNotAnonymous = True AndAlso
                        cacheItemListItem.IsNotAnonymous <> IsNotAnonymous Then
                        Continue For
                    End If
                    ' The schedule type must match exactly even when unset, because it is not
                    ' passed to ApplyLinq and rows cached for another value could not be removed
                    ' afterwards.
                    If Not GeneralHelpers.ExactMatch(cacheItemListItem.FilterDirectDebitScheduleTypeID, FilterDirectDebitScheduleTypeID) Then
                        Continue For
                    End If
                    If cacheItemListItem.IsNotWWAgency = True AndAlso
                        cacheItemListItem.IsNotWWAgency <> IsNotWWAgency Then
                        Continue For
                    End If
                    If cacheItemListItem.IsWWAgency = True AndAlso
                        cacheItemListItem.IsWWAgency <> IsWWAgency Then
                        Continue For
                    End If
                    If cacheItemListItem.IsWooCommerce = True AndAlso
                        cacheItemListItem.IsWooCommerce <> IsWooCommerce Then
                        Continue For
                    End If
                    If cacheItemListItem.IsNotWooCommerce = True AndAlso
                        cacheItemListItem.IsNotWooCommerce <> IsNotWooCommerce Then
                        Continue For
                    End If
                    cacheItem = cacheItemListItem
                    Exit For
                End If
            Next

            ' Still no MasterData means no cached item fitted, so the data is fetched, and the
            ' current tick count becomes the item's ID.
            If cacheItem.MasterData Is Nothing Then
                cacheItem.CacheItemID = DateTime.Now.Ticks
                ' The timeout, expiry and row cap are looked up per stored procedure from
                ' RENNONOR.DataLayer.
                cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClient_List)
                cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClient_List)
                cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClient_List)

                Dim conn = New Framework.Connection
                Dim sqlCommand As SqlCommand
                Dim sqlDataAdapter = New SqlDataAdapter
                Dim dataTable = New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks

                cacheItem.Parameters = cacheItem.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open is turned into an exception carrying the connection's error
                    ' text, which the general Catch below records on the item.
                    If Not conn.OpenConn(
                        _appDbCredentials.Server,
                        _appDbCredentials.Database,
                        _appDbCredentials.UserName,
                        _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    sqlCommand = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheItem.QueryTimeout,
                        .CommandText = cacheItem.ProcName
                    }
                    sqlCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                    sqlDataAdapter.SelectCommand = sqlCommand
                    ' BeginLoadData suspends notifications, index maintenance and constraint
                    ' checks while Fill loads rows, and EndLoadData restores them.
                    dataTable.BeginLoadData()
                    sqlDataAdapter.Fill(dataTable)
                    dataTable.EndLoadData()

                    Dim rowCount = dataTable.Rows.Count
                    ' Rows past MaxRows are dropped and the item is marked, which limits its later
                    ' reuse to exact matches. For example, MaxRows 500 with 800 returned rows
                    ' keeps the first 500 and sets IsMaxRows True.
                    If rowCount > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        dataTable = (From row In dataTable
                                     Take cacheItem.MaxRows).CopyToDataTable()
                    End If

                    cacheItem.MasterData = dataTable

                    ' Only a fetch that gets this far is cached. When an exception occurs, the
                    ' item is finalised but never added.
                    Me.CacheItemList.Add(cacheItem)

                    cacheItem.Finalise(
                        logFileName,
                        startTicks,
                        Nothing,
                        Nothing,
                        Nothing,
                        False
                        )

                Catch sqlEx As SqlException
                    ' SqlException and other exceptions go to different Finalise arguments.
                    ' Neither is rethrown, so the caller learns of the failure from Success.
                    cacheItem.Finalise(
                        logFileName,
                        startTicks,
                        Nothing,
                        Nothing,
                        sqlEx,
                        False
                        )

                Catch ex As Exception
                    cacheItem.Finalise(
                        logFileName,
                        startTicks,
                        Nothing,
                        ex,
                        Nothing,
                        False
                        )
                Finally
                    ' The connection and adapter are closed and disposed on success and failure
                    ' alike.
                    If Not conn Is Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    sqlDataAdapter.Dispose()
                End Try

                ' A failed fetch is returned as it is, without the row cap handler or ApplyLinq.
                If Not cacheItem.Success Then
                    Return cacheItem
                End If
            End If

            ' Runs for a truncated item whether it was just fetched or taken from the cache.
            If cacheItem.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
            End If

            ' Applies the caller's filters in memory, which narrows a broader cached item down to
            ' this request. DBSearchText and FilterDirectDebitScheduleTypeID are not passed
            ' because the lookup already matched them exactly.
            Return cacheItem.ApplyLinq(
                AccountManagerUID,
                ClientID,
                ClientPriceGroupID,
                ClientTypeID,
                IsActive,
                IsNotAnonymous,
                IsNotWWAgency,
                IsWWAgency,
                IsWooCommerce,
                IsNotWooCommerce)

        Finally
            ' Runs on every return, including cache hits where ShowDALHourGlass was never invoked.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

End Namespace
