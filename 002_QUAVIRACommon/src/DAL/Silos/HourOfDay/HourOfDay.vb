' Loads hour-of-day rows from a stored procedure and keeps them in an in-memory cache, so repeat
' calls reuse the table until it expires. Get first drops expired entries, then takes the cached
' item with the latest expiry. Only when none is found does it open a connection with the stored
' credentials, fill a table, cap it at the row limit and add it to the cache. Activity time,
' hourglass and max-rows callbacks on RENNONOR are raised around the call.
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.HourOfDay

Public Class API

    ''' <summary>
    ''' Used only when Get opens a connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "HourOfDay"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Any()
        End Get
    End Property


    Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)

        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get]() As CacheItem

        ' Stays the result only when no cached item replaces it below. Its MasterData is still
        ' Nothing, which triggers the database load.
        Dim returnData As New CacheItem
        With returnData
            .ProcName = "usp_System_GetHourOfDay"
            .RootName = "HourOfDay"
            .RootDisplayName = "HourOfDay"
        End With
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try


            'Remove any expired cacheID's
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next


            ' Find cacheID    sort by expiry 
            For Each cachedItem In (From item As CacheItem In CacheItemList Order By item.ExpiryDateTime Descending)
                returnData = cachedItem
                Exit For
            Next


            'Create a new cacheID 
            If returnData.MasterData Is Nothing Then
                ' Current ticks become the ID that CacheExists later matches.
                returnData.CacheItemID = DateTime.Now.Ticks
                returnData.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetHourOfDay)
                returnData.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetHourOfDay)
                returnData.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetHourOfDay)

                Dim conn As New DAL.Framework.Connection

                Dim cmd As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable

                ' Start ticks are handed to every Finalise call below.
                Dim TimeSpan = DateTime.Now.Ticks
                returnData.Parameters = returnData.SQLParameters
                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' The open failure becomes a general exception, so it ends in the second
                    ' Catch.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = returnData.QueryTimeout,
                        .CommandText = returnData.ProcName
                    }

                    cmd.Parameters.AddRange(returnData.SQLParameters.ToArray)

                    adapter.SelectCommand = cmd
                    dt.BeginLoadData()
                    adapter.Fill(dt)
                    dt.EndLoadData()

                    Dim rowCnt = dt.Rows.Count

                    ' With 120 rows and MaxRows 100, the first 100 rows are kept. With MaxRows 0,
                    ' Clone gives an empty table with the same columns, because CopyToDataTable
                    ' cannot copy zero rows.
                    If rowCnt > returnData.MaxRows Then
                        returnData.IsMaxRows = True
                        dt = If(returnData.MaxRows.Value > 0, dt.AsEnumerable().Take(returnData.MaxRows.Value).CopyToDataTable(), dt.Clone())
                    End If

                    returnData.MasterData = dt

                    ' Only a filled table reaches the cache. Any exception before this line leaves
                    ' the cache unchanged.
                    CacheItemList.Add(returnData)

                    returnData.Finalise(webUserName, TimeSpan, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException

                    ' SQL errors go in a different Finalise argument from other exceptions.
                    returnData.Finalise(webUserName, TimeSpan, Nothing, Nothing, ex, False)

                Catch ex As Exception

                    returnData.Finalise(webUserName, TimeSpan, Nothing, ex, Nothing, False)


                Finally

                    conn?.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' A failed load returns here, skipping the max-rows handler.
                If Not returnData.Success Then
                    Return returnData
                End If

            End If
            ' Cached hits reach this too, so a truncated cached table raises the handler on every
            ' call.
            If returnData.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(returnData)
            End If

            Return returnData
        Finally

            ' Runs on every exit path, including the early return, even when the hourglass was
            ' never shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try


    End Function

End Class

Public Class CacheExpiry
End Class
End Namespace
