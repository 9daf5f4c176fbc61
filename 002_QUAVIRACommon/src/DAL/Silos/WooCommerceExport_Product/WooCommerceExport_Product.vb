' Reads the WooCommerce product export rows through a stored procedure that takes no parameters,
' and keeps the loaded tables in an in-memory cache held by each API instance. Get first drops
' expired entries, then returns the entry with the latest expiry if one is left. Otherwise it
' opens a connection with the credentials given to the constructor, fills a DataTable, caps it at
' the configured row limit, adds it to the cache and finalises it. The Refresh silo's CacheExpiry
' empties the list reached through RENNONOR.DataLayer.WooCommerceExport_Product, and after that
' the next Get queries the database again.
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient

Namespace DAL.Silos.WooCommerceExport_Product
''' <summary>
''' String fields whose values are exactly their own upper-case names; as module fields rather than
''' constants, they can be reassigned at run time.
''' </summary>
Public Module Fields
    Public PRODUCTID As String = "PRODUCTID"
    Public WOOCOMMERCEPRODUCTID As String = "WOOCOMMERCEPRODUCTID"
    Public DESCRIPTION As String = "DESCRIPTION"
    Public EXPORTPRODUCTID As String = "EXPORTPRODUCTID"
    Public ISADD As String = "ISADD"
    Public ISUPDATE As String = "ISUPDATE"
    Public NAME As String = "NAME"
    Public REGULARPRICE As String = "REGULARPRICE"
    Public SHORTDESCRIPTION As String = "SHORTDESCRIPTION"
    Public SKU As String = "SKU"
    Public STATUS As String = "STATUS"
    Public STOCKQUANTITY As String = "STOCKQUANTITY"
    Public TAXSTATUS As String = "TAXSTATUS"
    Public ISBONDED As String = "ISBONDED"
    Public ISREMOVE As String = "ISREMOVE"
    Public PREVNAME As String = "PREVNAME"
End Module

Public Class API
    ''' <summary>
    ''' Server, database, user name and password are read from here each time a cache miss opens a
    ''' connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Shared by Get and CacheExists; Get adds an item only after its table has been filled, so a
    ''' load that throws before that point leaves nothing in the cache.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "WooCommerceExport_Product"
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return (From item In CacheItemList Where item.CacheItemID = id).Any()
        End Get
    End Property
    ''' <summary>
    ''' On a cache hit the database is not touched; hit or miss, HandleDALIsMaxRows runs when the
    ''' returned item was truncated.
    ''' </summary>
    Public Function [Get]() As CacheItem
        Dim _Item As New CacheItem
        _Item.ProcName = "usp_GetWooCommerceExport_Product"
        _Item.RootName = "WooCommerceExport_Product"
        _Item.RootDisplayName = "WooCommerceExport_Product"
        Dim webUserName As String = Nothing
        ' Recorded on every call, whether or not the cache answers it.
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' Passes once through the list: each item is taken and put back only if it has not
            ' expired, so expired items drop out. BlockingCollection is backed by a
            ' ConcurrentQueue by default, so an item taken from the front returns at the back, and
            ' Count passes visit each item once.
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next
            '    Take the latest object matching the cache identifier
            For Each item In (From I In CacheItemList Order By I.ExpiryDateTime Descending)
                ' With no parameters every entry qualifies, so the one with the latest expiry
                ' wins; an empty list leaves the new item without MasterData, which is the miss
                ' case below.
                _Item = item
                Exit For
            Next

            '    If the required cache object does not exist then
            '    Create a new object
            If _Item.MasterData Is Nothing Then
                ' Ticks count 100-nanosecond intervals, so two misses in the same tick get the
                ' same ID.
                _Item.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry minutes and row cap all come from per-procedure settings in
                ' RENNONOR.DataLayer.
                _Item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetWooCommerceExport_Product)
                _Item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetWooCommerceExport_Product)
                _Item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetWooCommerceExport_Product)
                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim p_Table As New DataTable
                Dim startTicks = Date.Now.Ticks
                ' SQLParameters builds a new list on each read, so Parameters and the command
                ' below hold separate lists; for this procedure both are empty.
                _Item.Parameters = _Item.SQLParameters
                '    Get data
                Try
                    ' Shown only on a miss, but hidden by the outer Finally on every call.
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = _Item.QueryTimeout,
                            .CommandText = _Item.ProcName
                        }
                        cmd.Parameters.AddRange(_Item.SQLParameters.ToArray())
                        adapter.SelectCommand = cmd
                        p_Table.BeginLoadData()
                        adapter.Fill(p_Table)
                        p_Table.EndLoadData()
                        Dim rowCount As Integer = p_Table.Rows.Count
                        ' A Nothing cap never truncates. Example: MaxRows 1000 with 1500 rows
                        ' keeps 1000 and flags IsMaxRows; a cap of 0 keeps an empty table with
                        ' the same columns.
                        If rowCount > _Item.MaxRows Then
                            _Item.IsMaxRows = True
                            p_Table = If(_Item.MaxRows.Value > 0, p_Table.AsEnumerable.Take(_Item.MaxRows.Value).CopyToDataTable, p_Table.Clone())
                        End If
                        _Item.MasterData = p_Table
                        CacheItemList.Add(_Item)
                        ' Finalise runs with the item already in the cache, so the caller and
                        ' later cache hits share this same instance.
                        _Item.Finalise(webUserName, startTicks)
                    Else
                        ' A failed open becomes an exception so the general Catch below finalises
                        ' the item with the connection's error text.
                        Throw New Exception(conn.ConnectionError)
                    End If
                Catch sqlEx As SqlException
                    _Item.Finalise(webUserName, startTicks, , , sqlEx)
                Catch ex As Exception
                    _Item.Finalise(webUserName, startTicks, , ex)
                Finally
                    ' Runs on success and on failure, so the connection and adapter are released
                    ' even when Fill throws.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try
                '        If we failed to load data then return the results
                If Not _Item.Success Then
                    Return _Item
                End If
            End If
            If _Item.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(_Item)
            End If
            Return _Item
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class

Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            Return parameters
        End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property
    Public Sub New()
    End Sub
End Class

Public Class CacheExpiry
End Class
End Namespace
