' Reads delivery cost types through a stored procedure with no parameters and keeps the results in
' a per-instance in-memory cache. Get first drops expired entries, then reuses the live entry that
' expires last. Only when no entry is found does it open a connection, fill a DataTable, cap it at
' the configured row limit and add the new item to the cache. Timeouts, expiry minutes and row
' limits come from RENNONOR.DataLayer for this procedure. Errors raised during the query are
' recorded on the returned item through Finalise rather than thrown.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.DeliveryCostType

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DeliveryCostType"

        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Any()
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Starts from a blank item carrying the procedure and root names; if the cache search
        ''' below finds nothing, this blank item is the one that gets filled and cached.
        ''' </summary>
        Public Function [Get]() As CacheItem
            Dim _cacheItem As New CacheItem() With {
                .ProcName = "usp_GetDeliveryCostType",
                .RootName = "DeliveryCostType",
                .RootDisplayName = "DeliveryCostType"
            }

            Dim webUserName As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                Dim liveItems As New List(Of CacheItem)
                Dim takenItem As CacheItem = Nothing
                ' Every item is taken out and only those expiring after now are put back, so the
                ' search that follows sees live entries only.
                While CacheItemList.TryTake(takenItem)
                    If takenItem.ExpiryDateTime > DateTime.Now Then liveItems.Add(takenItem)
                End While
                For Each liveItem In liveItems
                    CacheItemList.Add(liveItem)
                Next
                ' With no parameters to match, any live entry fits, and ordering by expiry
                ' descending picks the one that expires last.
                For Each item In From x In CacheItemList Order By x.ExpiryDateTime Descending
                    _cacheItem = item
                    Exit For
                Next

                ' Items are added to the cache here only after MasterData is set, so a reused
                ' entry skips this block and the blank item enters it.
                If _cacheItem.MasterData Is Nothing Then
                    _cacheItem.CacheItemID = DateTime.Now.Ticks
                    _cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDeliveryCostType)
                    _cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDeliveryCostType)
                    _cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDeliveryCostType)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Long = DateTime.Now.Ticks
                    _cacheItem.Parameters = _cacheItem.SQLParameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If
                        cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = _cacheItem.QueryTimeout,
                            .CommandText = _cacheItem.ProcName
                        }
                        cmd.Parameters.AddRange(_cacheItem.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd
                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()
                        Dim rowCount As Integer = dt.Rows.Count
                        ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows becomes True
                        ' and only the first 500 rows are kept. If MaxRows were 0, Take returns no
                        ' rows and CopyToDataTable throws, which the general Catch records as a
                        ' failure.
                        If rowCount > _cacheItem.MaxRows Then
                            _cacheItem.IsMaxRows = True
                            dt = (From row In dt Take _cacheItem.MaxRows).CopyToDataTable
                        End If
                        _cacheItem.MasterData = dt
                        ' The item is cached only after its data is in place, so a failed query
                        ' leaves nothing cached and the next call queries again.
                        CacheItemList.Add(_cacheItem)
                        _cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlException
                        _cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        _cacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' A failed item is returned at once, skipping the max-rows callback; the outer
                    ' Finally still hides the hourglass.
                    If Not _cacheItem.Success Then
                        Return _cacheItem
                    End If
                End If
                If _cacheItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(_cacheItem)
                End If
                Return _cacheItem
            Finally
                ' This runs on every call, cache hits included, although the hourglass is only
                ' shown when the database is queried.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    Public Class CacheItem

        Inherits Framework.CacheItem

        ''' <summary>
        ''' The procedure takes no parameters, so this list is always empty and the command is sent
        ''' without any.
        ''' </summary>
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

    Public Module Fields
        Public DELIVERYCOSTTYPEID As String = "DELIVERYCOSTTYPEID"
        Public DELIVERYCOSTTYPENAME As String = "DELIVERYCOSTTYPENAME"
        Public ISBANDCOST As String = "ISBANDCOST"
        Public ISBATCHCOST As String = "ISBATCHCOST"
        Public ISFLATCOST As String = "ISFLATCOST"
        Public ISITEMCOST As String = "ISITEMCOST"
    End Module

End Namespace
