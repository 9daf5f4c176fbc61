' Serves duty-detail rows for an optional purchase order line ID, from an in-memory cache when
' possible and from usp_GetBondedStockPurchaseDutyDetails otherwise. Each Get call first drops
' expired entries from CacheItemList. It then looks for a cached CacheItem whose ID passes
' ExactMatch against the request. Only when none is found does it open a connection with the
' credentials given to the constructor, fill a DataTable, trim it to the configured row limit and
' cache the result. The RENNONOR hourglass callbacks bracket the query, and a truncated result is
' reported through HandleDALIsMaxRows before it is returned.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Imports System.Data.SqlClient
Imports System.Diagnostics.CodeAnalysis
Imports System.Collections.Concurrent

Namespace DAL.Silos.BondedStockPurchaseDutyDetails

Public Class API

#Region " Fields "

    ''' <summary>
    ''' Read on every cache miss to open the connection; the constructor stores it as given, without
    ''' checks.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region " Properties "

    ''' <summary>
    ''' Shared by every Get call on this instance; an entry is added only after a complete fill and
    ''' removed only by the eviction pass in Get.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "BondedStockPurchaseDutyDetails"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Matches on CacheItemID, which Get sets to the tick count at query time, so only
            ' entries that reached the database can be found here.
            Return (From item As CacheItem
                        In CacheItemList
                        Where item.CacheItemID = id).Any()
        End Get
    End Property

#End Region

#Region " New "

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Get "

    Public Function [Get](Optional OriginalPurchaseOrderLineID As Integer? = Nothing) As CacheItem
        ' Starts as an unfilled item carrying the requested ID. It is replaced by a cached item on
        ' a hit; on a miss its MasterData stays Nothing, which triggers the query below.
        Dim resultItem As New CacheItem(OriginalPurchaseOrderLineID)

        resultItem.ProcName = "usp_GetBondedStockPurchaseDutyDetails"
        resultItem.RootName = "BondedStockPurchaseDutyDetails"
        resultItem.RootDisplayName = "BondedStockPurchaseDutyDetails"

        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

#Region " Evict Expired Data "

            ' The bound is read once, so each entry present at the start is taken once and put
            ' back only if not yet expired. With the default queue order, three entries cycle
            ' round exactly once. A failed take simply moves on to the next pass.
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

#End Region

#Region " Get Data "

            ' Latest-expiring entries are tried first, so the freshest copy wins when several
            ' match.
            For Each item As CacheItem In (From item1 As CacheItem In CacheItemList
                Order By item1.ExpiryDateTime Descending)

                ' Truncated or not, an entry is used only when its ID passes ExactMatch against
                ' the requested ID.
                If item.IsMaxRows Then

                    If GeneralHelpers.ExactMatch(item.OriginalPurchaseOrderLineID, OriginalPurchaseOrderLineID) Then
                        resultItem = item

                        Exit For
                    End If

                    Continue For
                End If

                If Not GeneralHelpers.ExactMatch(item.OriginalPurchaseOrderLineID, OriginalPurchaseOrderLineID) Then
                    Continue For
                End If

                resultItem = item

                Exit For
            Next

#End Region

#Region " Query DB "

            ' Reached on a cache miss. Timeout, expiry and row limit are looked up per procedure
            ' on each query, so changes to them take effect on the next miss.
            If resultItem.MasterData Is Nothing Then
                ' The tick count doubles as the ID that CacheExists searches for.
                resultItem.CacheItemID = DateTime.Now.Ticks
                resultItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetBondedStockPurchaseDutyDetails)
                resultItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetBondedStockPurchaseDutyDetails)
                resultItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetBondedStockPurchaseDutyDetails)

                Dim conn As Connection = New Connection
                Dim cmd As SqlCommand
                Dim adapter As SqlDataAdapter = New SqlDataAdapter
                Dim sqlDT As DataTable = New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks

                resultItem.Parameters = resultItem.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = resultItem.QueryTimeout, .CommandText = resultItem.ProcName}

                    cmd.Parameters.AddRange(resultItem.SQLParameters.ToArray)

                    adapter.SelectCommand = cmd
                    sqlDT.BeginLoadData()
                    adapter.Fill(sqlDT)
                    sqlDT.EndLoadData()

                    Dim rowCount As Integer = sqlDT.Rows.Count

                    ' MaxRows is nullable: with no value the comparison yields Nothing and no
                    ' trimming happens. With a limit of 500 and 620 rows, IsMaxRows is set and
                    ' only the first 500 rows are kept.
                    If rowCount > resultItem.MaxRows Then
                        resultItem.IsMaxRows = True

                        sqlDT = (From sqlDR As DataRow
                                 In sqlDT.AsEnumerable
                                 Take resultItem.MaxRows.Value).CopyToDataTable
                    End If

                    resultItem.MasterData = sqlDT
                    ' Added only after a complete fill, so a failed query never leaves an entry
                    ' behind.
                    CacheItemList.Add(resultItem)
                    resultItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException
                    resultItem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception
                    resultItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()

                End Try

                ' Success is read after Finalise; a failed item returns here, skipping the
                ' max-rows handler.
                If Not resultItem.Success Then Return resultItem

            End If

#End Region

            If resultItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(resultItem)

            Return resultItem

        Finally
            ' Runs on every path, cache hits included, so the hide callback can fire without a
            ' matching show.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

#End Region

End Class

End Namespace
