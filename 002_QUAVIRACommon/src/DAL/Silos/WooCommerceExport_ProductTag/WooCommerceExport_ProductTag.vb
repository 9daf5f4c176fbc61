' Reads WooCommerce product tag export rows for an optional export product ID through a stored
' procedure and caches the loaded tables per API instance. Get drops expired entries, then looks,
' newest expiry first, for a cached entry whose ExportProductID matches the requested one by
' GeneralHelpers.ExactMatch. Only on a miss does it query the database, cap the rows, add the item
' to the cache and finalise it. CacheItem holds the ID and turns it into the single
' ExportProductID parameter, so the cache key and the query argument come from the same value. The
' Refresh silo's CacheExpiry empties this list, forcing the next Get to reload.
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient

Namespace DAL.Silos.WooCommerceExport_ProductTag
''' <summary>
''' Values equal their own field names.
''' </summary>
Public Module Fields
    Public EXPORTPRODUCTID As String = "EXPORTPRODUCTID"
    Public WOOCOMMERCETAGID As String = "WOOCOMMERCETAGID"
End Module

Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Holds items for different ExportProductID values side by side; the ID match in Get keeps one
    ''' ID's rows from being returned for another.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "WooCommerceExport_ProductTag"
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return (From item In CacheItemList Where item.CacheItemID = id).Any()
        End Get
    End Property
    ''' <summary>
    ''' Nothing is sent on as the parameter value and compared through ExactMatch like any other ID,
    ''' so what ExactMatch counts as equal decides which cached item is reused.
    ''' </summary>
    Public Function [Get](Optional ExportProductID As Integer? = Nothing) As CacheItem
        Dim _Item As New CacheItem(ExportProductID)
        _Item.ProcName = "usp_GetWooCommerceExport_ProductTag"
        _Item.RootName = "WooCommerceExport_ProductTag"
        _Item.RootDisplayName = "WooCommerceExport_ProductTag"
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            ' One pass that takes each item and re-adds it only if it has not expired, dropping
            ' the rest.
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next
            '    Take the latest object matching the cache identifier
            For Each item In (From I In CacheItemList Order By I.ExpiryDateTime Descending)
                ' Both branches end by taking the newest item whose ID passes ExactMatch and
                ' skipping the others, whether or not that item was truncated.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.ExportProductID, ExportProductID) Then
                        _Item = item
                        Exit For
                    End If
                Else
                    If Not GeneralHelpers.ExactMatch(item.ExportProductID, ExportProductID) Then
                        Continue For
                    End If
                    _Item = item
                    Exit For
                End If
            Next

            '    If the required cache object does not exist then
            '    Create a new object
            If _Item.MasterData Is Nothing Then
                ' IDs are clock ticks of 100 ns, so two items built within one tick share an ID, and
                ' CacheExists still reports True for it.
                _Item.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry minutes and row cap come from per-procedure settings.
                _Item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetWooCommerceExport_ProductTag)
                _Item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetWooCommerceExport_ProductTag)
                _Item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetWooCommerceExport_ProductTag)
                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim p_Table As New DataTable
                Dim startTicks = Date.Now.Ticks
                ' Each read of SQLParameters creates a new SqlParameter, so the object stored here
                ' is not the one added to the command; ADO.NET refuses a SqlParameter that already
                ' belongs to another SqlParameterCollection.
                _Item.Parameters = _Item.SQLParameters
                '    Get data
                Try
                    ' Shown only on a miss; the outer Finally hides it on every call.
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
                        ' With MaxRows Nothing the comparison gives Nothing, which If treats as
                        ' false, so nothing is cut. Example: a cap of 500 with 800 rows keeps the
                        ' first 500 in the order the procedure returned them and sets IsMaxRows.
                        If rowCount > _Item.MaxRows Then
                            _Item.IsMaxRows = True
                            ' A cap of 0 keeps an empty table with the same columns.
                            p_Table = If(_Item.MaxRows.Value > 0, p_Table.AsEnumerable.Take(_Item.MaxRows.Value).CopyToDataTable, p_Table.Clone())
                        End If
                        _Item.MasterData = p_Table
                        ' Added before Finalise, so later hits return this same instance.
                        CacheItemList.Add(_Item)
                        _Item.Finalise(webUserName, startTicks)
                    Else
                        ' Turns a failed open into an exception that the general Catch finalises
                        ' with the connection's error text.
                        Throw New Exception(conn.ConnectionError)
                    End If
                Catch sqlEx As SqlException
                    _Item.Finalise(webUserName, startTicks, , , sqlEx)
                Catch ex As Exception
                    _Item.Finalise(webUserName, startTicks, , ex)
                Finally
                    ' Runs on every outcome, releasing the connection and adapter even when Fill
                    ' throws.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try
                '        If we failed to load data then return the results
                If Not _Item.Success Then
                    Return _Item
                End If
            End If
            ' Also fires on a cache hit whose stored item was truncated, so the handler runs each
            ' time such an item is returned.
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
    ''' <summary>
    ''' Serves both as the key compared in Get and as the value sent to the procedure.
    ''' </summary>
    Public Property ExportProductID As Integer?
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            ' The value goes to CreateParameter as is, Nothing included; how Nothing reaches the
            ' database is up to that helper.
            parameters.Add(Helpers.ParameterHelper.CreateParameter("ExportProductID", SqlDbType.Int, ParameterDirection.Input, ExportProductID))
            Return parameters
        End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            ' Builds its parameters through SQLParameters, so it never shares SqlParameter objects
            ' with Parameters or a command.
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property
    Public Sub New()
    End Sub
    Public Sub New(ExportProductID As Integer?)
        Me.ExportProductID = ExportProductID
    End Sub
End Class

Public Class CacheExpiry
End Class
End Namespace
