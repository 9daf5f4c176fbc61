' Serves product simple-list queries from a per-instance in-memory cache and calls
' usp_GetProduct_SimpleList only on a miss. Get purges expired items from CacheItemList, picks the
' latest-expiring item whose load parameters cover the request, loads and stores a new item if
' none fits, and returns a filtered copy made by CacheItem.ApplyLinq. Busy-indicator callbacks on
' RENNONOR wrap the work, and the hide callback runs on every exit.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.GeneralHelpers

Namespace DAL.Silos.Product_SimpleList
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Product_SimpleList"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True. IDs are
    ''' the load time in ticks.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item In CacheItemList
                    Where item.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Omitted Boolean arguments default to Nothing, which is False, so leaving out IsActive is the
    ''' same as passing False.
    ''' </summary>
    Public Function [Get](
            Optional ByVal IsActive As Boolean = Nothing,
            Optional ByVal IsNotSelection As Boolean = Nothing,
            Optional ByVal ProductTypeID As Integer? = Nothing,
            Optional ByVal SupplierID As Integer? = Nothing
        ) As CacheItem

        Dim cacheEntry = New CacheItem(IsActive, IsNotSelection, ProductTypeID, SupplierID) _
            With {
                .ProcName = "usp_GetProduct_SimpleList",
                .RootName = "Product_SimpleList",
                .RootDisplayName = "Product_SimpleList"
        }

        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            'expired Cache (based soely on expiration date, without considering LINQ). 
            'This prevents the cache from infinitely growing in size.
            Dim pending As Integer = CacheItemList.Count
            ' The count is taken before the loop so each item present at the start is examined
            ' once; re-added survivors are not revisited, and a failed TryTake means another
            ' caller emptied the list first.
            For i As Integer = 1 To pending
                Dim taken As CacheItem = Nothing
                If Not CacheItemList.TryTake(taken) Then Exit For
                If taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            'unexpired cache
            For Each dalCache As CacheItem In (From item In CacheItemList
                                               Order By item.ExpiryDateTime Descending)
                ' A max-rows item holds only its first MaxRows rows, so narrowing it could miss
                ' rows; it is reused only when all four parameters pass ExactMatch.
                If dalCache.IsMaxRows Then
                    If ExactMatch(dalCache.IsActive, IsActive) AndAlso ExactMatch(dalCache.IsNotSelection, IsNotSelection) AndAlso ExactMatch(dalCache.ProductTypeID, ProductTypeID) AndAlso ExactMatch(dalCache.SupplierID, SupplierID) Then
                        cacheEntry = dalCache
                        Exit For
                    End If
                ElseIf dalCache.IsActive = IsActive Then
                    ' A cached item loaded with IsNotSelection True is skipped for a False
                    ' request; one loaded with False is accepted for either value, leaving
                    ' ApplyLinq to keep only ISNOTSELECTION rows when True is asked.
                    If dalCache.IsNotSelection AndAlso dalCache.IsNotSelection <> IsNotSelection Then
                        Continue For
                    End If
                    ' An item loaded without a ProductTypeID serves any type, one loaded with a
                    ' type serves only that type. Example: cached (True, False, Nothing, Nothing)
                    ' and request (True, True, 3, Nothing) is reused if SupplierID passes
                    ' ExactMatch, and ApplyLinq keeps rows with ISNOTSELECTION true and
                    ' PRODUCTTYPEID 3.
                    If dalCache.ProductTypeID IsNot Nothing AndAlso Not ExactMatch(dalCache.ProductTypeID, ProductTypeID) Then
                        Continue For
                    End If
                    If Not ExactMatch(dalCache.SupplierID, SupplierID) Then
                        Continue For
                    End If
                    cacheEntry = dalCache
                    Exit For
                End If
            Next

            ' Items enter CacheItemList only after MasterData is set, so Nothing here means no
            ' cached item was chosen.
            If cacheEntry.MasterData Is Nothing Then

                cacheEntry.CacheItemID = DateTime.Now.Ticks
                cacheEntry.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProduct_SimpleList)
                cacheEntry.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProduct_SimpleList)
                cacheEntry.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProduct_SimpleList)

                Dim conn = New Connection
                Dim cmd As SqlCommand
                Dim adapter = New SqlDataAdapter
                Dim dt = New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks
                ' SQLParameters builds new SqlParameter objects on every read, so the set kept in
                ' Parameters and the set attached to the command are separate instances; a
                ' SqlParameter may belong to only one SqlParameterCollection.
                cacheEntry.Parameters = cacheEntry.SQLParameters
                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheEntry.QueryTimeout,
                        .CommandText = cacheEntry.ProcName
                    }
                    cmd.Parameters.AddRange(cacheEntry.SQLParameters.ToArray())

                    adapter.SelectCommand = cmd

                    dt.BeginLoadData()
                    adapter.Fill(dt)
                    dt.EndLoadData()

                    Dim count As Integer = dt.Rows.Count
                    ' Example: MaxRows 500 with 620 rows returned keeps the first 500 and sets
                    ' IsMaxRows; a MaxRows of 0 or less keeps only the schema.
                    If count > cacheEntry.MaxRows Then
                        cacheEntry.IsMaxRows = True
                        dt = If(CType(cacheEntry.MaxRows, Integer) > 0, dt.AsEnumerable().Take(CType(cacheEntry.MaxRows, Integer)).CopyToDataTable(), dt.Clone())
                    End If

                    cacheEntry.MasterData = dt

                    ' Only a successful fill reaches this line, so failed loads are never cached.
                    CacheItemList.Add(cacheEntry)

                    cacheEntry.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    cacheEntry.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    cacheEntry.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' A failed load is returned as is, with no filtering and no max-rows callback.
                If Not cacheEntry.Success Then
                    Return cacheEntry
                End If

            End If

            If cacheEntry.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(cacheEntry)
            End If

            Return cacheEntry.ApplyLinq(IsNotSelection, ProductTypeID)

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
