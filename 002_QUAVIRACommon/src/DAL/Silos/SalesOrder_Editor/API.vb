Imports System.Collections.Concurrent
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports System.Data.SqlClient
Imports QUAVIRA.Common.WebSocket


Namespace DAL.Silos.SalesOrder_Editor

''' <summary>
''' Loads one sales order for editing and keeps each loaded result in a shared list until its expiry
''' time passes.
''' </summary>
Public Class API

Private ReadOnly _appDbCredentials As AppDBCredentials

Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
End Sub

Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
Friend Property CacheName As String = "SalesOrder_Editor"

''' <summary>
''' True when at least one cached item has this ID, so a duplicated ID also gives True.
''' </summary>
Default Public Overloads ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
    End Get
End Property

''' <summary>
''' Returns a cached item when one matches SalesOrderID, otherwise runs the procedure and caches the
''' result. A cache hit returns the shared instance held in CacheItemList, not a copy.
''' </summary>
Public Function [Get](Optional ByVal SalesOrderID As Integer? = Nothing) As CacheItem

    Dim cacheItem As New CacheItem(SalesOrderID) With
        {
            .ProcName = "usp_GetSalesOrder_Editor",
            .RootName = "SalesOrder_Editor",
            .RootDisplayName = "SalesOrder_Editor"
        }
    Dim webUserName As String = Nothing
    RENNONOR.LastActivityDateTime = DateTime.Now
    Try
        'loop through the cache items and remove expired items from the BlockingCollection
        For i As Integer = 1 To CacheItemList.Count
            Dim taken As CacheItem = Nothing
            If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next
        'loop through the cache items and take the first one that matches the supplied
        'optional parameters.  If max rows is set then the parameters value much match
        'exactly but if max rows is not defined then the cache item just have to contain
        'the parameters values as null is the equivalent of all values
        For Each item In From i In CacheItemList Order By i.ExpiryDateTime Descending
            If item.IsMaxRows Then
                If GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then
                    cacheItem = item
                    Exit For
                End If
            Else
                If Not GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then Continue For
                cacheItem = item : Exit For
            End If
        Next

        ' Items are added to the list only after MasterData is set, so this block runs only when
        ' nothing matched.
        If cacheItem.MasterData Is Nothing Then
            ' Ticks are 100 ns units, so two loads within the same tick get the same ID.
            cacheItem.CacheItemID = Date.Now.Ticks
            ' The same key sets the timeout, the expiry and the row limit.
            cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrder_Editor)
            cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrder_Editor)
            cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrder_Editor)
            Dim conn As New Connection, Cmd As SqlCommand, adapter As New SqlDataAdapter, Dt As New DataTable
            ' Taken before the connection opens, so the timing passed to Finalise includes connect
            ' time.
            Dim startTicks As Long = Date.Now.Ticks
            cacheItem.Parameters = cacheItem.SQLParameters
            Try
                RENNONOR.ShowDALHourGlass?.Invoke()

                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                Cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
                ' SQLParameters builds new SqlParameter objects on every read, because one already
                ' held in cacheItem.Parameters cannot join a second collection.
                Cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                adapter.SelectCommand = Cmd
                ' Suspends notifications, index upkeep and constraint checks while the table
                ' fills.
                Dt.BeginLoadData()
                adapter.Fill(Dt)
                Dt.EndLoadData()
                'get the max row and remove the extra rows add the realised data to the master data
                If Dt.Rows.Count > cacheItem.MaxRows Then
                    cacheItem.IsMaxRows = True
                    ' For example, with MaxRows 500 and 742 rows returned, the first 500 are kept
                    ' and IsMaxRows is set.
                    Dt = If(cacheItem.MaxRows.Value > 0, Dt.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable, Dt.Clone())
                End If
                cacheItem.MasterData = Dt
                ' Added only after a successful fill, so a failed query never enters the cache.
                CacheItemList.Add(cacheItem)
                cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
            Catch ex As SqlClient.SqlException
                cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                cacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
            Finally
                conn?.CloseConn() : conn?.Dispose()
                adapter?.Dispose()
            End Try
            If Not cacheItem.Success Then Return cacheItem
        End If

        If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
        Return cacheItem
    Finally
        RENNONOR.HideDALHourGlass?.Invoke()
    End Try

End Function

End Class

End Namespace
