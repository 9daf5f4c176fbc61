' Serves client price list lookups from an in-memory cache and falls back to the
' usp_GetClientPrice_List stored procedure on a miss. Get first drops expired items from the
' shared CacheItemList, then looks for a cached result whose query covers the request; a miss runs
' the procedure, trims oversized results to the configured row limit and caches them. Either way,
' the chosen item is narrowed in memory by ApplyLinq before it is returned. RENNONOR supplies
' per-procedure settings, the activity timestamp and hourglass and max-rows callbacks.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports System.Data.SqlClient
Namespace DAL.Silos.ClientPrice_List
    ''' <summary>
    ''' Each instance keeps its own cache list, so cached results are shared only by callers that
    ''' use the same API object.
    ''' </summary>
    Public Class API
        ''' <summary>
        ''' Database credentials given to every connection opened by Get.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Items are added only after MasterData has been filled, so any item found here already
        ''' holds data; Get reads and rebuilds this list on every call.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ClientPrice_List"
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Any()
            End Get
        End Property
        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        
        ''' <summary>
        ''' Each filter is optional; Nothing or False means the caller did not restrict on it.
        ''' </summary>
        Public Function [Get](
            Optional DBSearchText As String = Nothing, 
            Optional AccountManagerUID As Integer? = Nothing, 
            Optional ClientID As Integer? = Nothing, 
            Optional IsBiodynamic As Boolean = False, 
            Optional IsFineWine As Boolean = False, 
            Optional IsOrganic As Boolean = False, 
            Optional IsSparkling As Boolean = False, 
            Optional ProducerID As Integer? = Nothing, 
            Optional ProductCategoryID As Integer? = Nothing, 
            Optional ProductID As Integer? = Nothing, 
            Optional ProductSubCategoryID As Integer? = Nothing, 
            Optional ProductTypeID As Integer? = Nothing, 
            Optional SupplierID As Integer? = Nothing, 
            Optional IsAgency As Boolean = False, 
            Optional IsVegan As Boolean = False, 
            Optional IsVegetarian As Boolean = False, 
            Optional IsVindies As Boolean = False, 
            Optional IsAgencyOrVindies As Boolean = False, 
            Optional IsNotAgencyAndNotVindies As Boolean = False, 
            Optional ClientPriceGroupID As Integer? = Nothing, 
            Optional MaxProductStrength As Decimal? = Nothing, 
            Optional MinProductStrength As Decimal? = Nothing
            ) As CacheItem
            ' The request is captured as a CacheItem; on a cache miss this same object is queried,
            ' cached and returned.
            Dim result As New CacheItem(
                DBSearchText, 
                AccountManagerUID, 
                ClientID, 
                IsBiodynamic, 
                IsFineWine, 
                IsOrganic, 
                IsSparkling, 
                ProducerID, 
                ProductCategoryID, 
                ProductID, 
                ProductSubCategoryID, 
                ProductTypeID, 
                SupplierID, 
                IsAgency, 
                IsVegan, 
                IsVegetarian, 
                IsVindies, 
                IsAgencyOrVindies, 
                IsNotAgencyAndNotVindies, 
                ClientPriceGroupID, 
                MaxProductStrength, 
                MinProductStrength)
            ' ProcName becomes the command text for the stored procedure call.
            With result
                .ProcName = "usp_GetClientPrice_List"
                .RootName = "ClientPrice_List"
                .RootDisplayName = "ClientPrice_List"
            End With
            ' Passed to every Finalise call as the user name; no value is assigned here.
            Dim webUserName As String = Nothing

            ' Records activity on every call, whether or not the cache is hit.
            RENNONOR.LastActivityDateTime = Now()
            Try
                
                Dim cacheItemDisposable As CacheItem
                ' The loop runs once per item counted at the start. Each pass takes one item and
                ' re-adds it only if it has not expired, so an item with ExpiryDateTime at or
                ' before now is dropped.
                For pending As Integer = CacheItemList.Count To 1 Step -1
                    If CacheItemList.TryTake(cacheItemDisposable) AndAlso Not cacheItemDisposable.ExpiryDateTime <= Date.Now Then
                        CacheItemList.Add(cacheItemDisposable)
                    End If
                Next

                ' Candidates are tried in descending expiry order, so when several match, the one
                ' that expires last is used.
                For Each item As CacheItem In (
                        From cached In CacheItemList 
                        Order By cached.ExpiryDateTime Descending
                        )
                    'if no put in MaxRows then only get those returns based on DBSearchText that were
                    If item.IsMaxRows Then
                        ' A truncated result is missing rows, so it cannot be narrowed to serve a
                        ' different request; it is reused only when every filter passes
                        ' ExactMatch.
                        If item.DBSearchText.ExactMatch(DBSearchText) AndAlso _
                            item.AccountManagerUID.ExactMatch(AccountManagerUID) AndAlso _
                            item.ClientID.ExactMatch(ClientID) AndAlso _
                            item.IsBiodynamic.ExactMatch(IsBiodynamic) AndAlso _
                            item.IsFineWine.ExactMatch(IsFineWine) AndAlso _
                            item.IsOrganic.ExactMatch(IsOrganic) AndAlso _
                            item.IsSparkling.ExactMatch(IsSparkling) AndAlso _
                            item.ProducerID.ExactMatch(ProducerID) AndAlso _
                            item.ProductCategoryID.ExactMatch(ProductCategoryID) AndAlso _
                            item.ProductID.ExactMatch(ProductID) AndAlso _
                            item.ProductSubCategoryID.ExactMatch(ProductSubCategoryID) AndAlso _
                            item.ProductTypeID.ExactMatch(ProductTypeID) AndAlso _
                            item.SupplierID.ExactMatch(SupplierID) AndAlso _
                            item.IsAgency.ExactMatch(IsAgency) AndAlso _
                            item.IsVegan.ExactMatch(IsVegan) AndAlso _
                            item.IsVegetarian.ExactMatch(IsVegetarian) AndAlso _
                            item.IsVindies.ExactMatch(IsVindies) AndAlso _
                            item.IsAgencyOrVindies.ExactMatch(IsAgencyOrVindies) AndAlso _
                            item.IsNotAgencyAndNotVindies.ExactMatch(IsNotAgencyAndNotVindies) AndAlso _
                            item.ClientPriceGroupID.ExactMatch(ClientPriceGroupID) AndAlso _
                            item.MaxProductStrength.ExactMatch(MaxProductStrength) AndAlso _
                            item.MinProductStrength.ExactMatch(MinProductStrength) Then
                            result = item
                            Exit For
                        End If
                    Else
                        ' An untruncated result can serve any request that narrows it. The search
                        ' text must be equal, and each filter the cached query set must match,
                        ' while filters it left unset act as wildcards that ApplyLinq applies
                        ' later.
                        If item.DBSearchText = DBSearchText Then
                            ' Example: a cached ClientID of 42 rejects a request whose ClientID
                            ' fails ExactMatch against 42, while a cached ClientID of Nothing
                            ' accepts any requested ClientID.
                            If item.AccountManagerUID IsNot Nothing AndAlso Not item.AccountManagerUID.ExactMatch(AccountManagerUID) Then
                                Continue For
                            End If
                            If item.ClientID IsNot Nothing AndAlso Not item.ClientID.ExactMatch(ClientID) Then
                                Continue For
                            End If
                            ' Flag rule: a cached True needs a requested True, while a cached
                            ' False accepts either value, because the cached rows include both.
                            If item.IsBiodynamic AndAlso Not item.IsBiodynamic = IsBiodynamic Then
                                Continue For
                            End If
                            If item.IsFineWine AndAlso Not item.IsFineWine = IsFineWine Then
                                Continue For
                            End If
                            If item.IsOrganic AndAlso Not item.IsOrganic = IsOrganic Then
                                Continue For
                            End If
                            If item.IsSparkling AndAlso Not item.IsSparkling = IsSparkling Then
                                Continue For
                            End If
                            If item.ProducerID IsNot Nothing AndAlso Not item.ProducerID.ExactMatch(ProducerID) Then
                                Continue For
                            End If
                            If item.ProductCategoryID IsNot Nothing AndAlso Not item.ProductCategoryID.ExactMatch(ProductCategoryID) Then
                                Continue For
                            End If
                            If item.ProductID IsNot Nothing AndAlso Not item.ProductID.ExactMatch(ProductID) Then
                                Continue For
                            End If
                            If item.ProductSubCategoryID IsNot Nothing AndAlso Not item.ProductSubCategoryID.ExactMatch(ProductSubCategoryID) Then
                                Continue For
                            End If
                            If item.ProductTypeID IsNot Nothing AndAlso Not item.ProductTypeID.ExactMatch(ProductTypeID) Then
                                Continue For
                            End If
                            ' Unlike most filters, SupplierID is checked even when the cached
                            ' value is Nothing, and it is not passed to ApplyLinq, so the cache
                            ' cannot narrow it afterwards.
                            If Not item.SupplierID.ExactMatch(SupplierID) Then
                                Continue For
                            End If
                            If item.IsAgency AndAlso Not item.IsAgency = IsAgency Then
                                Continue For
                            End If
                            If item.IsVegan AndAlso Not item.IsVegan = IsVegan Then
                                Continue For
                            End If
                            If item.IsVegetarian AndAlso Not item.IsVegetarian = IsVegetarian Then
                                Continue For
                            End If
                            If item.IsVindies AndAlso Not item.IsVindies = IsVindies Then
                                Continue For
                            End If
                            If item.IsAgencyOrVindies AndAlso Not item.IsAgencyOrVindies = IsAgencyOrVindies Then
                                Continue For
                            End If
                            If item.IsNotAgencyAndNotVindies AndAlso Not item.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies Then
                                Continue For
                            End If
                            If item.ClientPriceGroupID IsNot Nothing AndAlso Not item.ClientPriceGroupID.ExactMatch(ClientPriceGroupID) Then
                                Continue For
                            End If
                            ' Product strength bounds also use an unconditional check and are not
                            ' reapplied by ApplyLinq, so they must match the cached query.
                            If Not item.MaxProductStrength.ExactMatch(MaxProductStrength) Then
                                Continue For
                            End If
                            If Not item.MinProductStrength.ExactMatch(MinProductStrength) Then
                                Continue For
                            End If
                            ' The cached item replaces the new request item; its MasterData is
                            ' already set, so the database block below is skipped.
                            result = item
                            Exit For
                        End If
                    End If
                Next
                ' MasterData is still empty only when no cached item matched, so the database is
                ' queried.
                If result.MasterData Is Nothing Then
                    ' The tick count at creation becomes the item's ID, which the CacheExists
                    ' indexer searches for.
                    result.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry minutes and row limit all come from per-procedure settings
                    ' held by RENNONOR.DataLayer.
                    result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientPrice_List)
                    result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientPrice_List)
                    result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientPrice_List)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim sqlDataTable As New DataTable
                    Dim startTicks As Long = Date.Now.Ticks
                    result.Parameters = result.SQLParameters
                    Try
                        ' The hourglass is shown only when the database is queried, but it is
                        ' hidden in the outer Finally on every exit.
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        ' A failed open becomes an exception, which the general Catch below passes
                        ' to Finalise.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        Else
                            cmd = New SqlClient.SqlCommand
                            With cmd
                                .Connection = conn.Conn
                                .CommandType = CommandType.StoredProcedure
                                .CommandTimeout = result.QueryTimeout
                                .CommandText = result.ProcName
                                .Parameters.AddRange(result.SQLParameters.ToArray)
                            End With
                            adapter.SelectCommand = cmd
                            With sqlDataTable
                                ' BeginLoadData suspends notifications, index upkeep and
                                ' constraints while Fill loads rows; EndLoadData restores them.
                                .BeginLoadData()
                                adapter.Fill(sqlDataTable)
                                .EndLoadData()

                                ' Example: with MaxRows 500 and 812 rows returned, the first 500
                                ' are kept and IsMaxRows is set. A limit of zero or less keeps
                                ' only the schema, because CopyToDataTable throws on an empty
                                ' sequence. If MaxRows is Nothing, the comparison is not True and
                                ' no rows are trimmed.
                                If sqlDataTable.Rows.Count > result.MaxRows Then
                                    result.IsMaxRows = True
                                    sqlDataTable = If(result.MaxRows.Value > 0, sqlDataTable.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable, sqlDataTable.Clone())
                                End If

                                result.MasterData = sqlDataTable
                                ' The item is cached only after a successful fill, so a failed
                                ' query never enters the cache.
                                CacheItemList.Add(result)
                                result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                            End With
                        End If
                    Catch ex As SqlException
                        ' SQL errors and other errors go to different Finalise arguments, which
                        ' keeps them apart for whatever Finalise reports.
                        result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' A failed result is returned as it is, without in-memory filtering.
                    If Not result.Success Then
                        Return result
                    End If
                End If

                ' The max-rows callback runs both for fresh truncated results and for truncated
                ' results taken from the cache.
                If result.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                End If

                REM now apply LINQ to MasterData
                Return result.ApplyLinq(AccountManagerUID, ClientID, IsBiodynamic, IsFineWine, IsOrganic, IsSparkling, ProducerID, ProductCategoryID, ProductID, ProductSubCategoryID, ProductTypeID, IsAgency, IsVegan, IsVegetarian, IsVindies, IsAgencyOrVindies, IsNotAgencyAndNotVindies, ClientPriceGroupID)
            Finally
                ' Runs on every exit, including cache hits and early returns.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class

    Public Class CacheExpiry
    End Class

End Namespace
