' Serves bonded stock purchase summary rows for a set of optional filters, from an in-memory cache
' where possible and from usp_GetBondedStockPurchaseSummary otherwise. Each Get call evicts
' expired entries, then searches CacheItemList for an entry whose filters are the same as or
' broader than the request's. It queries the database only when nothing fits, then narrows the
' chosen data with ApplyLinq using the request's filters. So broader cached entries can serve
' narrower requests, but an entry cut short by the row limit is reused only for an exact repeat of
' its own request. The RENNONOR hourglass and max-rows callbacks wrap the query.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Imports System.Data.SqlClient
Imports System.Diagnostics.CodeAnalysis
Imports System.Collections.Concurrent

Namespace DAL.Silos.BondedStockPurchaseSummary

Public Class API

#Region " Fields "

    ''' <summary>
    ''' Read on every cache miss to open the connection; the constructor stores it as given.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region " Properties "

    ''' <summary>
    ''' Shared by every Get call on this instance; each entry holds the rows of one query together
    ''' with the filters it ran with.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "BondedStockPurchaseSummary"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Matches on CacheItemID, set to the tick count when Get queried, so only entries that
            ' reached the database can be found.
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

    ''' <summary>
    ''' The Boolean filters default to False, so an unset flag and an explicit False look the same
    ''' both to the cache matching and to ApplyLinq.
    ''' </summary>
    Public Function [Get](Optional DBSearchText As String = Nothing, Optional ColourID As Integer? = Nothing, Optional FilterRegionID As Integer? = Nothing, Optional FilterVarietyID As Integer? = Nothing, Optional IsBiodynamic As Boolean = Nothing, Optional IsFineWine As Boolean = Nothing, Optional IsOrganic As Boolean = Nothing, Optional IsSparkling As Boolean = Nothing, Optional LocationID As Integer? = Nothing, Optional ProducerID As Integer? = Nothing, Optional ProductCategoryID As Integer? = Nothing, Optional ProductID As Integer? = Nothing, Optional ProductSubCategoryID As Integer? = Nothing, Optional ProductTypeID As Integer? = Nothing, Optional PurchaseOrderNo As Integer? = Nothing, Optional SupplierID As Integer? = Nothing, Optional Vintage As Integer? = Nothing, Optional IsVegan As Boolean = Nothing, Optional IsVegetarian As Boolean = Nothing, Optional IsAgency As Boolean = Nothing, Optional IsVindies As Boolean = Nothing, Optional IsAgencyOrVindies As Boolean = Nothing, Optional IsNotAgencyAndNotVindies As Boolean = Nothing, Optional IsNonZeroStock As Boolean = Nothing) As CacheItem
        Dim resultItem As New CacheItem(DBSearchText, ColourID, FilterRegionID, FilterVarietyID, IsBiodynamic, IsFineWine, IsOrganic, IsSparkling, LocationID, ProducerID, ProductCategoryID, ProductID, ProductSubCategoryID, ProductTypeID, PurchaseOrderNo, SupplierID, Vintage, IsVegan, IsVegetarian, IsAgency, IsVindies, IsAgencyOrVindies, IsNotAgencyAndNotVindies, IsNonZeroStock)

        resultItem.ProcName = "usp_GetBondedStockPurchaseSummary"
        resultItem.RootName = "BondedStockPurchaseSummary"
        resultItem.RootDisplayName = "BondedStockPurchaseSummary"

        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

#Region " Evict Expired Data "

            ' The count is read once, so each entry present at the start is examined once; expired
            ' entries are simply not put back. The loop stops early if a take fails, for example
            ' when another caller has already emptied the collection.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If Not CacheItemList.TryTake(item) Then Exit For
                If item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
            Next

#End Region

#Region " Get Data "

            ' Latest-expiring entries come first, so the freshest fitting copy is chosen.
            For Each item As CacheItem In (From item1 As CacheItem In CacheItemList
                Order By item1.ExpiryDateTime Descending)

                ' A truncated entry lacks the rows beyond its limit, so it could not be narrowed
                ' into a complete answer for a different request. It is reused only when all 24
                ' filters pass ExactMatch.
                If item.IsMaxRows Then

                    If GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) AndAlso GeneralHelpers.ExactMatch(item.ColourID, ColourID) AndAlso GeneralHelpers.ExactMatch(item.FilterRegionID, FilterRegionID) AndAlso GeneralHelpers.ExactMatch(item.FilterVarietyID, FilterVarietyID) AndAlso GeneralHelpers.ExactMatch(item.IsBiodynamic, IsBiodynamic) AndAlso GeneralHelpers.ExactMatch(item.IsFineWine, IsFineWine) AndAlso GeneralHelpers.ExactMatch(item.IsOrganic, IsOrganic) AndAlso GeneralHelpers.ExactMatch(item.IsSparkling, IsSparkling) AndAlso GeneralHelpers.ExactMatch(item.LocationID, LocationID) AndAlso GeneralHelpers.ExactMatch(item.ProducerID, ProducerID) AndAlso GeneralHelpers.ExactMatch(item.ProductCategoryID, ProductCategoryID) AndAlso GeneralHelpers.ExactMatch(item.ProductID, ProductID) AndAlso GeneralHelpers.ExactMatch(item.ProductSubCategoryID, ProductSubCategoryID) AndAlso GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) AndAlso GeneralHelpers.ExactMatch(item.PurchaseOrderNo, PurchaseOrderNo) AndAlso GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) AndAlso GeneralHelpers.ExactMatch(item.Vintage, Vintage) AndAlso GeneralHelpers.ExactMatch(item.IsVegan, IsVegan) AndAlso GeneralHelpers.ExactMatch(item.IsVegetarian, IsVegetarian) AndAlso GeneralHelpers.ExactMatch(item.IsAgency, IsAgency) AndAlso GeneralHelpers.ExactMatch(item.IsVindies, IsVindies) AndAlso GeneralHelpers.ExactMatch(item.IsAgencyOrVindies, IsAgencyOrVindies) AndAlso GeneralHelpers.ExactMatch(item.IsNotAgencyAndNotVindies, IsNotAgencyAndNotVindies) AndAlso GeneralHelpers.ExactMatch(item.IsNonZeroStock, IsNonZeroStock) Then
                        resultItem = item

                        Exit For
                    End If

                    ' A truncated entry that differs in any filter is skipped outright and never
                    ' reaches the looser checks below.
                    Continue For
                End If

                ' The search text must be equal, not merely broader. VB string comparison treats
                ' Nothing and an empty string as equal here, so either one means no search text.
                If item.DBSearchText <> DBSearchText Then
                    Continue For
                End If

                ' The nullable ID filters below share one rule. An entry loaded without the filter
                ' fits any request, while one loaded with a value must pass ExactMatch against the
                ' request. For example, an entry loaded with no ColourID serves a request for
                ' ColourID 3, which ApplyLinq then narrows.
                If item.ColourID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.ColourID, ColourID) Then Continue For

                ' Region and variety must pass ExactMatch even when the cached entry has none.
                ' Unlike the other IDs, they are not passed to ApplyLinq, so broader cached data
                ' could not be narrowed on them.
                If Not GeneralHelpers.ExactMatch(item.FilterRegionID, FilterRegionID) Then
                    Continue For
                End If

                If Not GeneralHelpers.ExactMatch(item.FilterVarietyID, FilterVarietyID) Then
                    Continue For
                End If

                ' The flag filters follow a similar rule. An entry loaded with the flag False fits
                ' any request, while one loaded with it True fits only requests that also set it
                ' True. An entry loaded with IsOrganic False serves IsOrganic True; the reverse is
                ' skipped.
                If item.IsBiodynamic AndAlso (item.IsBiodynamic <> IsBiodynamic) Then
                    Continue For
                End If

                If item.IsFineWine AndAlso (item.IsFineWine <> IsFineWine) Then
                    Continue For
                End If

                If item.IsOrganic AndAlso (item.IsOrganic <> IsOrganic) Then
                    Continue For
                End If

                If item.IsSparkling AndAlso (item.IsSparkling <> IsSparkling) Then
                    Continue For
                End If

                If item.LocationID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.LocationID, LocationID) Then Continue For

                If item.ProducerID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.ProducerID, ProducerID) Then Continue For

                If item.ProductCategoryID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.ProductCategoryID, ProductCategoryID) Then Continue For

                If item.ProductID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.ProductID, ProductID) Then Continue For

                If item.ProductSubCategoryID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.ProductSubCategoryID, ProductSubCategoryID) Then Continue For

                If item.ProductTypeID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) Then Continue For

                If item.PurchaseOrderNo.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.PurchaseOrderNo, PurchaseOrderNo) Then Continue For

                If item.SupplierID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) Then Continue For

                If item.Vintage.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.Vintage, Vintage) Then Continue For

                If item.IsVegan AndAlso (item.IsVegan <> IsVegan) Then
                    Continue For
                End If

                If item.IsVegetarian AndAlso (item.IsVegetarian <> IsVegetarian) Then
                    Continue For
                End If

                If item.IsAgency AndAlso (item.IsAgency <> IsAgency) Then
                    Continue For
                End If

                If item.IsVindies AndAlso (item.IsVindies <> IsVindies) Then
                    Continue For
                End If

                If item.IsAgencyOrVindies AndAlso (item.IsAgencyOrVindies <> IsAgencyOrVindies) Then
                    Continue For
                End If

                If item.IsNotAgencyAndNotVindies AndAlso (item.IsNotAgencyAndNotVindies <> IsNotAgencyAndNotVindies) Then
                    Continue For
                End If

                If item.IsNonZeroStock AndAlso (item.IsNonZeroStock <> IsNonZeroStock) Then
                    Continue For
                End If

                ' Reached only when every filter the entry was loaded with is the same as or
                ' broader than the request's.
                resultItem = item

                Exit For
            Next

#End Region

#Region " Query DB "

            ' Reached when no entry fits. Timeout, expiry and row limit are fetched per query, so
            ' configuration changes apply on the next miss.
            If resultItem.MasterData Is Nothing Then
                ' This tick count becomes the ID that CacheExists looks up.
                resultItem.CacheItemID = DateTime.Now.Ticks
                resultItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetBondedStockPurchaseSummary)
                resultItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetBondedStockPurchaseSummary)
                resultItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetBondedStockPurchaseSummary)

                Dim conn As Connection = New Connection
                Dim cmd As SqlCommand
                Dim adapter As SqlDataAdapter = New SqlDataAdapter
                Dim sqlDT As DataTable = New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks

                resultItem.Parameters = resultItem.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open becomes an exception carrying ConnectionError, so it ends in
                    ' the general catch below.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = resultItem.QueryTimeout, .CommandText = resultItem.ProcName}

                    cmd.Parameters.AddRange(resultItem.SQLParameters.ToArray)

                    adapter.SelectCommand = cmd
                    sqlDT.BeginLoadData()
                    adapter.Fill(sqlDT)
                    sqlDT.EndLoadData()

                    Dim rowCount As Integer = sqlDT.Rows.Count

                    ' With no MaxRows value the comparison yields Nothing and no trimming occurs.
                    ' With a limit of 1000 and 1400 rows, IsMaxRows is set and the first 1000 rows
                    ' are kept, which also limits this entry to exact matches later.
                    If rowCount > resultItem.MaxRows Then
                        resultItem.IsMaxRows = True

                        sqlDT = (From sqlDR As DataRow
                                 In sqlDT.AsEnumerable
                                 Take resultItem.MaxRows.Value).CopyToDataTable
                    End If

                    resultItem.MasterData = sqlDT
                    ' Added only after a complete fill, so a failed query leaves no entry behind.
                    CacheItemList.Add(resultItem)
                    resultItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException
                    resultItem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception
                    resultItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

                Finally
                    ' The connection object is created before the Try, so it exists here even when
                    ' opening failed; it is closed and disposed on every outcome.
                    conn?.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()

                End Try

                ' Success is read after Finalise. A failed item returns here without reaching the
                ' max-rows handler or ApplyLinq.
                If Not resultItem.Success Then Return resultItem

            End If

#End Region

            ' Also fires on cache hits whenever the chosen entry was truncated.
            If resultItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(resultItem)

            ' Narrows the chosen data, which may have been loaded with broader filters, down to
            ' this request. The search text, region and variety were already fixed by the matching
            ' above.
            Return resultItem.ApplyLinq(ColourID, IsBiodynamic, IsFineWine, IsOrganic, IsSparkling, LocationID, ProducerID, ProductCategoryID, ProductID, ProductSubCategoryID, ProductTypeID, PurchaseOrderNo, SupplierID, Vintage, IsVegan, IsVegetarian, IsAgency, IsVindies, IsAgencyOrVindies, IsNotAgencyAndNotVindies, IsNonZeroStock)

        Finally
            ' Runs on every path, including cache hits where the show callback was never invoked.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

#End Region

End Class

End Namespace
