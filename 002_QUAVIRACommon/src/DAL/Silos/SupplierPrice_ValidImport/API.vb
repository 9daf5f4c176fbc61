Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace DAL.Silos.SupplierPrice_ValidImport
''' <summary>
''' Loads the rows of usp_GetSupplierPrice_ValidImport and keeps them in CacheItemList, reusing the
''' newest unexpired entry instead of querying again.
''' </summary>
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Cleared as a whole by SupplierPrice_Update.CacheExpiry after supplier prices are saved, so
    ''' the next Get reloads from the database.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SupplierPrice_ValidImport"
    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Dim cacheItems = CacheItemList.Where(Function(item) item.CacheItemID = id)

            Dim itemCount As Integer = cacheItems.Count

            If itemCount > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get]() As CacheItem
        Dim ci As New CacheItem With {.ProcName = "usp_GetSupplierPrice_ValidImport",
                                      .RootName = "SupplierPrice_ValidImport",
                                      .RootDisplayName = "SupplierPrice_ValidImport"}
        Dim webUserName As String = Nothing

        ' Updated on every call, whether the data comes from the cache or the database.
        LastActivityDateTime = Date.Now

        Try
            ' Flush out any old cache entries
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Find the most recent cache entry
            For Each cacheItemToKeep As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' The newest cached item replaces the blank one; with an empty cache, ci keeps a
                ' Nothing MasterData and the query runs.
                ci = cacheItemToKeep
                Exit For
            Next

            ' Check to see if the data is already cached 
            If ci.MasterData Is Nothing Then
                ' Create a unique ID for this data
                ci.CacheItemID = Date.Now.Ticks

                ' Set the Query timeout
                ci.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSupplierPrice_ValidImport)
                ' Set Sliding expiry
                ci.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSupplierPrice_ValidImport)
                ' Set max records
                ci.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSupplierPrice_ValidImport)

                ' Get new data
                Dim conn As Connection = New Connection
                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim dt As New DataTable
                ' Start time in ticks, passed to Finalise on every outcome.
                Dim startTicks As Long = Date.Now.Ticks

                ' Set the parameters
                ci.Parameters = ci.SQLParameters

                Try
                    ' Show the hour-glass
                    ShowDALHourGlass?.Invoke()

                    ' Open the connection
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)

                    ' Set up the command to do the lookup
                    cmd = New SqlCommand With {.Connection = conn.Conn,
                                               .CommandType = System.Data.CommandType.StoredProcedure,
                                               .CommandTimeout = ci.QueryTimeout,
                                               .CommandText = ci.ProcName}
                    ' SQLParameters builds a new list on each read, so this command never shares
                    ' parameter objects with another command.
                    cmd.Parameters.AddRange(ci.SQLParameters.ToArray)

                    ' Pass the command to the data adapter 
                    adapter.SelectCommand = cmd

                    ' run the Fill command
                    dt.BeginLoadData()
                    adapter.Fill(dt)
                    dt.EndLoadData()

                    ' Check for Max rows
                    Dim rowCount As Integer = dt.Rows.Count
                    ' With MaxRows Nothing the comparison is Nothing, which If treats as False, so
                    ' nothing is trimmed. With 1200 rows and MaxRows 1000, the first 1000 are kept
                    ' and IsMaxRows is set.
                    If rowCount > ci.MaxRows Then
                        ci.IsMaxRows = True
                        dt = If(ci.MaxRows.Value > 0, dt.AsEnumerable.Take(ci.MaxRows.Value).CopyToDataTable, dt.Clone())
                    End If

                    ' Set the cache data
                    ci.MasterData = dt

                    ' Add this to the cache
                    CacheItemList.Add(ci)

                    ' Reached only after a successful fill, so a failed query never leaves an
                    ' entry in the cache.
                    ci.Finalise(webUserName, startTicks)

                Catch ex As SqlException

                    ' SQL errors go in their own Finalise argument, separate from other
                    ' exceptions.
                    ci.Finalise(webUserName, startTicks, , , ex)

                Catch ex As Exception

                    ci.Finalise(webUserName, startTicks, , ex, , False)

                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' A failed load returns here, before the max-rows handler runs.
                If ci.Success = False Then Return ci
            End If
            ' Also true for a truncated item served from the cache, so the handler runs on every
            ' call that returns it.
            If ci.IsMaxRows Then
                HandleDALIsMaxRows?.Invoke(ci)
            End If
            Return ci
        Finally
            ' Runs on every path, including early returns and cache hits where the hour-glass was
            ' never shown.
            HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class

End Namespace
