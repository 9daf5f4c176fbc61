' Returns the result of a parameterless server-edition stored procedure, cached in memory between
' calls. Get removes expired CacheItems and reuses the unexpired one with the latest expiry if
' there is one. Otherwise it runs the procedure with its configured timeout, cache lifetime and
' row limit, then stores the new item. Errors come back as an unsuccessful CacheItem rather than
' an exception, and a truncated result is passed to HandleDALIsMaxRows whether it was cached or
' fresh.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ServerEdition
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

Friend Property CacheName As String = "ServerEdition"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True. The ID
    ''' is set from Date.Now.Ticks.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
    End Get
    End Property


Public Function [Get]() As CacheItem

    Dim cacheItem As New CacheItem
    cacheItem.ProcName = "usp_System_GetServerEdition"
    cacheItem.RootName = "ServerEdition"
    cacheItem.RootDisplayName = "ServerEdition"

    Dim webUserName As String = Nothing
    RENNONOR.LastActivityDateTime = Date.Now

    Try

    ' Each of the Count items read at loop start is taken once and re-added at the back of the
    ' queue only if its expiry is still ahead.
    For i As Integer = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
    Next

    ' Takes the first item in order of latest expiry, with no other filter, since the query has no
    ' parameters.
    For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
        cacheItem = item
        Exit For
    Next

    ' Still Nothing only when nothing was reused, so this branch is the fetch path.
    If cacheItem.MasterData Is Nothing Then

        ' The tick count at fetch time becomes the ID that CacheExists looks up.
        cacheItem.CacheItemID = Date.Now.Ticks
        cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetServerEdition)
        cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetServerEdition)
        cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetServerEdition)

        Dim conn As New Connection

        Dim cmd As SqlCommand
        Dim adapter As New SqlDataAdapter

        Dim resultsTable As New DataTable


        Dim startTicks As Long = Date.Now.Ticks

        cacheItem.Parameters = cacheItem.SQLParameters

        Try

            ' Shown only on the fetch path, but the outer Finally hides it on every call.
            RENNONOR.ShowDALHourGlass?.Invoke()

            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                Throw New Exception(conn.ConnectionError)
            End If

            cmd = New SqlCommand
            cmd.Connection = conn.Conn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = cacheItem.QueryTimeout
            cmd.CommandText = cacheItem.ProcName


            cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

            adapter.SelectCommand = cmd
            resultsTable.BeginLoadData()
            adapter.Fill(resultsTable)
            resultsTable.EndLoadData()

            ' Rows beyond MaxRows are cut. If MaxRows is 0 and any rows come back, an empty table
            ' with the same columns is kept.
            If resultsTable.Rows.Count > cacheItem.MaxRows Then
                cacheItem.IsMaxRows = True
                resultsTable = If(cacheItem.MaxRows > 0, resultsTable.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable(), resultsTable.Clone())
            End If

            cacheItem.MasterData = resultsTable
            ' Added after the fill succeeds, so a failed fetch is never cached.
            CacheItemList.Add(cacheItem)

            cacheItem.Finalise(webUserName, startTicks)

        Catch ex As SqlException
            cacheItem.Finalise(webUserName, startTicks, sqlException:=ex)
        Catch ex As Exception
            cacheItem.Finalise(webUserName, startTicks, exception:=ex)
        Finally
            If conn IsNot Nothing Then
                conn.CloseConn()
            End If
            conn.Dispose()
            adapter.Dispose()
        End Try
        ' Failed fetches return here, skipping the max-rows handler.
        If Not cacheItem.Success Then
            Return cacheItem
        End If

    End If

    ' Also fires for reused items, since IsMaxRows is kept on the cached object.
    If cacheItem.IsMaxRows Then
        RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
    End If

    Return cacheItem

    Finally
        RENNONOR.HideDALHourGlass?.Invoke()
    End Try

End Function



End Class
End Namespace
