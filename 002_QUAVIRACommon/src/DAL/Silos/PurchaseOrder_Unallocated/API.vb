Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Extensions
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Extensions
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.PurchaseOrder_Unallocated
''' <summary>
''' Fetches unallocated purchase orders for one supplier filter and caches each result set in memory
''' until its expiry time.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    REM Cache collection and name
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "PurchaseOrder_Unallocated"

    REM Encapsulated cache item reference guard clause
    REM This property must be referenced before any data reference in the concurrent API
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return (From item In CacheItemList Where item.CacheItemID = id).Any()
        End Get
    End Property

    REM Constructor requires database connection string
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    REM Named parameter function call with defaults
    Public Function [Get](Optional ByVal SupplierID As Nullable(Of Integer) = Nothing) As CacheItem
        REM Instantiate the default cache item
        Dim result As New CacheItem(SupplierID)
        result.ProcName = "usp_GetPurchaseOrder_Unallocated"
        result.RootName = "PurchaseOrder_Unallocated"
        result.RootDisplayName = "PurchaseOrder_Unallocated"
        Dim webUserName As String = Nothing
        REM Update Last Activity Date Time (to keep session open)
        RENNONOR.LastActivityDateTime = Date.Now
        ' The outer Finally hides the hour glass on every return path, including cache hits.
        Try
            REM Remove expired cache items
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso Date.Compare(taken.ExpiryDateTime, Date.Now) > 0 Then CacheItemList.Add(taken)
            Next
            REM Look for the most recent cache item with matching parameters
            For Each cached As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                If cached.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(cached.SupplierID, SupplierID) Then
                        result = cached
                        Exit For
                    End If
                Else
                    If Not GeneralHelpers.ExactMatch(cached.SupplierID, SupplierID) Then Continue For
                    result = cached
                    Exit For
                End If
            Next
            REM Retrieve the data from the data layer when not cached
            If result.MasterData Is Nothing Then
                ' Creation time in ticks becomes the id that CacheExists looks up.
                result.CacheItemID = Date.Now.Ticks
                result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrder_Unallocated)
                result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrder_Unallocated)
                result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrder_Unallocated)
                REM Instantiate base DB Objects
                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim dt As New DataTable
                Dim startTicks As Long = Date.Now.Ticks
                result.Parameters = result.SQLParameters
                Try
                    REM Show hour glass
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    REM Open the Connection (using passed credentials and connection string)
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    REM Initialise the command using the connection and set the procedure
                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                    REM Add the Parameters to the command
                    cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                    adapter.SelectCommand = cmd
                    ' BeginLoadData suspends notifications, index upkeep and constraints while
                    ' Fill loads; EndLoadData restores them.
                    dt.BeginLoadData()
                    adapter.Fill(dt)
                    dt.EndLoadData()
                    REM Cap the data at max rows
                    If dt.Rows.Count > result.MaxRows Then
                        result.IsMaxRows = True
                        dt = If(result.MaxRows.Value > 0, dt.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable, dt.Clone())
                    End If
                    result.MasterData = dt
                    ' Only a successful fill is cached, so after a failure the next call queries
                    ' again.
                    CacheItemList.Add(result)
                    REM Finalise the data object
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                Catch sqlEx As SqlException
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    If Not conn Is Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try
                ' A failed item is returned uncached and skips the max-rows handler.
                If Not result.Success Then Return result
            End If
            If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)
            Return result
        Finally
            REM Hide the hour glass after data build completes
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class
End Namespace
