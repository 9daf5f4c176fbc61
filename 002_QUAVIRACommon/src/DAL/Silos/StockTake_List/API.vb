Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.GeneralHelpers

Namespace DAL.Silos.StockTake_List
Public Class API
#Region "Global Members"
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StockTake_List"

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property
#End Region

#Region "Get Functions"
    ''' <summary>
    ''' Returns a cached item with the same parameters when one has not expired, otherwise fills a
    ''' new one from usp_GetStockTake_List. Expired items are purged first. Errors are recorded on the item
    ''' through Finalise; the caller checks Success.
    ''' </summary>
    Public Function [Get]() As CacheItem

        Dim objCacheItem As New CacheItem
        With objCacheItem
            .ProcName = "usp_GetStockTake_List"
            .RootName = "StockTake_List"
            .RootDisplayName = "StockTake List"
        End With
        Dim webUserName As String = Nothing
        LastActivityDateTime = DateTime.Now
        Try

            'loop through cache items and remove originals > ExpiryMins
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'find if there is a cache item for this query
            For Each objItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                objCacheItem = objItem
                Exit For
            Next

            ' Cached items always hold MasterData, so Nothing here means the database is queried.
            If objCacheItem.MasterData Is Nothing Then
                objCacheItem.CacheItemID = DateTime.Now.Ticks
                objCacheItem.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStockTake_List)
                objCacheItem.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStockTake_List)
                objCacheItem.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStockTake_List)

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim Adapter As New SqlDataAdapter
                Dim dt As New DataTable
                Dim StartTicks As Long = DateTime.Now.Ticks

                objCacheItem.Parameters = objCacheItem.SQLParameters

                Try
                    ShowDALHourGlass?.Invoke()
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = objCacheItem.QueryTimeout,
                        .CommandText = objCacheItem.ProcName
                    }
                    cmd.Parameters.AddRange(objCacheItem.Parameters.ToArray)

                    Adapter.SelectCommand = cmd
                    dt.BeginLoadData()
                    Adapter.Fill(dt)
                    dt.EndLoadData()
                    If dt.Rows.Count > objCacheItem.MaxRows Then
                        objCacheItem.IsMaxRows = True
                        dt = If(objCacheItem.MaxRows.Value > 0, dt.AsEnumerable.Take(objCacheItem.MaxRows.Value).CopyToDataTable, dt.Clone())
                    End If
                    objCacheItem.MasterData = dt
                    CacheItemList.Add(objCacheItem)
                    objCacheItem.Finalise(webUserName, StartTicks)

                Catch ex As SqlException
                    objCacheItem.Finalise(webUserName, StartTicks, , , ex)
                Catch ex As Exception
                    objCacheItem.Finalise(webUserName, StartTicks, , ex)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    Adapter.Dispose()
                End Try

                If objCacheItem.Success = False Then Return objCacheItem

            End If

            If objCacheItem.IsMaxRows = True Then HandleDALIsMaxRows?.Invoke(objCacheItem)

            Return objCacheItem
        Finally
            HideDALHourGlass?.Invoke()
        End Try
    End Function
#End Region

End Class
End Namespace
