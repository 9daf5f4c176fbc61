Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.PurchaseOrder_Search
    ''' <summary>
    ''' Search entry point that keeps this instance's in-memory cache of results until each entry's
    ''' ExpiryDateTime passes.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "PurchaseOrder_Search"

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).ToList.Any()
            End Get
        End Property

        ''' <summary>
        ''' Reuses a cached load that covers the arguments, otherwise runs the procedure. Either way
        ''' the caller receives a supplier-filtered copy.
        ''' </summary>
        Public Function [Get](Optional ByVal DBSearchText As String = Nothing, Optional ByVal PurchaseOrderID As Integer? = Nothing, Optional ByVal SupplierID As Integer? = Nothing) As CacheItem

            Dim results As New CacheItem(DBSearchText, PurchaseOrderID, SupplierID)
            Dim webUserName As String = Nothing

            ' Set the procedures and classes to use
            results.ProcName = "usp_GetPurchaseOrder_Search"
            results.RootName = "PurchaseOrder_Search"
            results.RootDisplayName = "PurchaseOrder_Search"

            RENNONOR.LastActivityDateTime = Date.Now()
            Try

                ' Expire 'old' Cache Items
                For i As Integer = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Check whether any existing Cache Items match the current query
                For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' Items are checked newest expiry first, and the first match wins. A capped
                    ' item holds only part of its rows, so it can only serve an exact repeat of
                    ' its arguments.
                    If cachedItem.IsMaxRows = True Then
                        If GeneralHelpers.ExactMatch(cachedItem.DBSearchText, DBSearchText) AndAlso
                           GeneralHelpers.ExactMatch(cachedItem.PurchaseOrderID, PurchaseOrderID) AndAlso
                           GeneralHelpers.ExactMatch(cachedItem.SupplierID, SupplierID) Then
                            results = cachedItem
                            Exit For
                        End If
                    Else
                        ' A full load made with no supplier already holds every supplier's rows,
                        ' so ApplyLinq can narrow it to any SupplierID.
                        If cachedItem.DBSearchText = DBSearchText AndAlso
                           GeneralHelpers.ExactMatch(cachedItem.PurchaseOrderID, PurchaseOrderID) AndAlso
                           (cachedItem.SupplierID Is Nothing OrElse GeneralHelpers.ExactMatch(cachedItem.SupplierID, SupplierID)) Then
                            results = cachedItem
                            Exit For
                        End If
                    End If
                Next
                ' No matching Cache Items so load from Db
                If results.MasterData Is Nothing Then
                    ' Set the CacheItemID
                    results.CacheItemID = Date.Now.Ticks

                    ' Set Cache expiry minutes
                    results.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrder_Search)
                    results.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrder_Search)
                    results.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrder_Search)

                    ' Create the database connection
                    Dim conn As New Framework.Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim sqlDt As New DataTable
                    ' Start time in ticks, handed to Finalise along with the outcome.
                    Dim startTicks As Long = Date.Now.Ticks

                    ' Set parameters
                    results.Parameters = results.SQLParameters
                    Try
                        ' Code to handle a lengthy process
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' Open the database connection using the specified server/database
                        ' and with default SQL security
                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        ' Set up the command object used to run the stored procedure
                        cmd = New SqlCommand
                        cmd.Connection = conn.Conn
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.CommandTimeout = results.QueryTimeout

                        ' Set up the stored procedure name
                        cmd.CommandText = results.ProcName

                        ' Add the parameters produced by the Stored Proc Tool
                        cmd.Parameters.AddRange(results.SQLParameters.ToArray)

                        ' Issue the stored proc and put the results in a DataTable
                        adapter.SelectCommand = cmd
                        ' BeginLoadData suspends notifications, index upkeep and constraint checks
                        ' while Fill loads rows; EndLoadData turns them back on.
                        sqlDt.BeginLoadData()
                        adapter.Fill(sqlDt)
                        sqlDt.EndLoadData()

                        ' Check for max rows
                        Dim rowCount As Integer = sqlDt.Rows.Count
                        ' For example, with MaxRows 500 and 620 rows returned, the first 500 are
                        ' kept and IsMaxRows is set, which limits reuse to exact repeats.
                        If rowCount > results.MaxRows Then
                            results.IsMaxRows = True
                            sqlDt = If(results.MaxRows > 0, sqlDt.AsEnumerable.Take(results.MaxRows).CopyToDataTable, sqlDt.Clone())
                        End If

                        results.MasterData = sqlDt
                        ' Only a completed load reaches the cache. After an exception the item is
                        ' not added, so the next call queries again.
                        CacheItemList.Add(results)

                        ' Process done
                        results.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                    Catch sqlEx As System.Data.SqlClient.SqlException
                        ' SQL errors
                        results.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
                    Catch ex As Exception
                        ' Other errors
                        results.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

                    Finally
                        ' Always close the DB connection if it's open
                        If conn IsNot Nothing Then conn.CloseConn()
                        ' Always get rid of the Connection object
                        conn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' End of Processing the Db Query

                    If results.Success = False Then Return results

                End If

                ' Runs for both cached and freshly loaded capped results, before the supplier
                ' filter is applied.
                If results.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(results)
                ' Callers always get a copy, never the cached item, so changes they make to the
                ' rows do not reach the cache.
                Return results.ApplyLinq(SupplierID)

            Finally

                ' Always restore the cursor
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function


    End Class
End Namespace
