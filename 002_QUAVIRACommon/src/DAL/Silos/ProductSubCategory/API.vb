' Runs the product sub-category stored procedures and keeps an in-memory cache of read results.
' Get first drops expired entries, then looks for a cached result that covers the requested
' filters, and only queries the database when none is found. Save and Delete run their procedures
' directly and then call the matching CacheExpiry method. Every database call opens its own
' connection from the credentials given to the constructor. Errors are recorded on the returned
' object through Finalise instead of being thrown.
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ProductSubCategory
  Public Class API

#Region "Cache Declarations"

        ''' <summary>
        ''' Read on each call to OpenConn, so every public method connects with the same server,
        ''' database and login.
        ''' </summary>
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' Shared by all Get calls on this instance. The purge in Get relies on TryTake and Add,
        ''' which with the default queue store take items from the front and add them at the back.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ProductSubCategory"

#End Region

#Region "Constructor"

        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

#End Region

#Region "Get"

        ''' <summary>
        ''' Builds a request item from the two filters and returns either a cached item or a freshly
        ''' loaded one, narrowed by ApplyLinq. A cached item is used only if its MasterData is set,
        ''' so a new request item always goes to the database.
        ''' </summary>
        Public Function [Get](Optional ProductCategoryID As Integer? = Nothing, Optional ProductSubCategoryID As Integer? = Nothing) As CacheItem

            Dim cacheItem = New CacheItem(ProductCategoryID, ProductSubCategoryID)

            cacheItem.ProcName = "usp_GetProductSubCategory"
            cacheItem.RootName = "ProductSubCategory"
            cacheItem.RootDisplayName = "ProductSubCategory"

            Dim webUserName As String = Nothing
            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try
                Dim expiredItems As IEnumerator(Of CacheItem)
                Dim item As CacheItem

                'Clean expired items
                expiredItems = (From i In CacheItemList Where i.ExpiryDateTime <= Date.Now).GetEnumerator
                ' The purge runs only when at least one expired item exists. The loop bound is the
                ' count at the start, so each item is taken once and live ones are put back. For
                ' example, with 3 items and 1 expired there are 3 takes and 2 re-adds. Exit For
                ' covers the collection being emptied by another caller.
                If expiredItems.MoveNext Then
                    For n As Integer = 1 To CacheItemList.Count
                        If Not CacheItemList.TryTake(item) Then Exit For
                        If item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                    Next
                End If

                ' Items with the latest expiry are checked first, so the newest matching entry
                ' wins.
                Dim items = (From i In CacheItemList Order By i.ExpiryDateTime Descending).GetEnumerator
                While items.MoveNext
                    item = items.Current
                    ' A truncated item may lack rows for other filters, so it is reused only when
                    ' both filters pass ExactMatch.
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.ProductCategoryID, ProductCategoryID) AndAlso GeneralHelpers.ExactMatch(item.ProductSubCategoryID, ProductSubCategoryID) Then
                            cacheItem = item
                            Exit While
                        End If
                    Else
                        ' A full item with no value in a filter is treated as a superset for that
                        ' filter. For example, an item cached for category 5 with no sub-category
                        ' serves a request for (5, 12), and ApplyLinq then narrows it. A request
                        ' for category 6 skips it.
                        If item.ProductCategoryID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.ProductCategoryID, ProductCategoryID) Then
                            Continue While
                        End If
                        If item.ProductSubCategoryID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.ProductSubCategoryID, ProductSubCategoryID) Then
                            Continue While
                        End If
                        cacheItem = item
                        Exit While
                    End If
                End While


                'If the item is not found then get it from the database
                If cacheItem.MasterData Is Nothing Then

                    ' The tick stamp becomes the ID that the default property CacheExists searches
                    ' for.
                    cacheItem.CacheItemID = Date.Now.Ticks
                    ' Timeout, lifetime and row limit are looked up per procedure through the same
                    ' enum value.
                    cacheItem.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProductSubCategory)
                    cacheItem.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProductSubCategory)
                    cacheItem.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProductSubCategory)

                    Dim conn As New DAL.Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Long = DateTime.Now.Ticks

                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try

                        QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open is thrown here so that the general Catch records it
                        ' through Finalise.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        Else
                            cmd = New SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
                            cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                            adapter.SelectCommand = cmd

                            ' BeginLoadData suspends notifications and constraint checks while
                            ' Fill adds rows. EndLoadData turns them back on.
                            dt.BeginLoadData()
                            adapter.Fill(dt)
                            dt.EndLoadData()

                            Dim rowCount = dt.Rows.Count

                            ' MaxRows is nullable. If it has no value, the comparison is not True
                            ' and nothing is truncated. For example, with MaxRows 100 and 150 rows
                            ' returned, the first 100 rows are kept and IsMaxRows is set.
                            If rowCount > cacheItem.MaxRows Then
                                cacheItem.IsMaxRows = True
                                ' If MaxRows is 0, an empty table with the same columns is kept.
                                dt = If(cacheItem.MaxRows.Value > 0, dt.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable, dt.Clone())
                            End If

                            cacheItem.MasterData = dt

                            ' The item is cached only on this success path, so a failed query is
                            ' never reused.
                            CacheItemList.Add(cacheItem)

                            cacheItem.Finalise(webUserName, startTicks)

                        End If

                    Catch ex As SqlClient.SqlException

                        cacheItem.Finalise(webUserName, startTicks, SqlException:=ex)

                    Catch ex As Exception

                        cacheItem.Finalise(webUserName, startTicks, Exception:=ex)

                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try

                    ' A failed load is returned as it is, without ApplyLinq.
                    If Not cacheItem.Success Then
                        Return cacheItem
                    End If

                End If

                ' The handler runs for cached and new truncated results alike.
                If cacheItem.IsMaxRows Then
                    QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If

                ' The request's own filters are applied here, because a reused item may hold more
                ' rows than were asked for.
                Return cacheItem.ApplyLinq(ProductCategoryID, ProductSubCategoryID)

            Finally
                ' The outer Finally hides the hourglass on every path, including cache hits where
                ' Show was never invoked.
                QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

#Region "Save"

        ''' <summary>
        ''' The ID is sent as InputOutput, and the value the procedure writes back becomes
        ''' ReturnValue.
        ''' </summary>
        Public Function Save(ProductCategoryID As Integer?, ProductSubCategoryID As Integer?, ProductSubCategoryName As String) As DAL.Framework.ProcResult

            Dim parameters As New List(Of SqlClient.SqlParameter)
            Dim result As DAL.Framework.ProcResult
            Dim webUserName As String = Nothing
            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try

                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProductCategoryID", SqlDbType.Int, ParameterDirection.Input, ProductCategoryID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProductSubCategoryID", SqlDbType.Int, ParameterDirection.InputOutput, ProductSubCategoryID))
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProductSubCategoryName", SqlDbType.VarChar, ParameterDirection.Input, ProductSubCategoryName))

                result = New DAL.Framework.ProcResult With {.ProcName = "usp_SaveProductSubCategory", .RootName = "ProductSubCategory", .Parameters = parameters, .ProcType = DAL.Constants.Enums.ProcType.SAVE}

                QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New DAL.Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                Try

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    Else

                        cmd = New SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProductSubCategory), .CommandText = result.ProcName}
                        cmd.Parameters.AddRange(parameters.ToArray)

                        cmd.ExecuteNonQuery()

                        ' A null output is treated as a failure: the exception is caught below and
                        ' passed to Finalise.
                        If cmd.Parameters("@ProductSubCategoryID").Value Is DBNull.Value Then
                            Throw New Exception("No value was returned for ProductSubCategoryID")
                        Else
                            result.ReturnValue = CType(cmd.Parameters("@ProductSubCategoryID").Value, Integer?)
                        End If

                        result.Finalise(webUserName, startTicks)

                    End If

                Catch ex As SqlClient.SqlException

                    result.Finalise(webUserName, startTicks, SqlException:=ex)

                Catch ex As Exception

                    result.Finalise(webUserName, startTicks, Exception:=ex)

                Finally
                    ' This is called in Finally, so it runs whether the save succeeded or failed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return result

            Finally
                QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

#Region "Delete"

        ''' <summary>
        ''' Deletes by ID. Failures are recorded on the returned ProcResult through Finalise, not
        ''' thrown.
        ''' </summary>
        Public Function Delete(ProductSubCategoryID As Integer?) As DAL.Framework.ProcResult

            Dim parameters As New List(Of SqlClient.SqlParameter)
            Dim result As DAL.Framework.ProcResult
            Dim webUserName As String = Nothing
            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try

                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProductSubCategoryID", SqlDbType.Int, ParameterDirection.Input, ProductSubCategoryID))

                result = New DAL.Framework.ProcResult With {.ProcName = "usp_DeleteProductSubCategory", .RootName = "ProductSubCategory", .Parameters = parameters, .ProcType = DAL.Constants.Enums.ProcType.DELETE}

                QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New DAL.Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                Try

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    Else

                        cmd = New SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteProductSubCategory), .CommandText = result.ProcName}
                        cmd.Parameters.AddRange(parameters.ToArray)

                        cmd.ExecuteNonQuery()

                        result.Finalise(webUserName, startTicks)

                    End If

                Catch ex As SqlClient.SqlException

                    result.Finalise(webUserName, startTicks, SqlException:=ex)

                Catch ex As Exception

                    result.Finalise(webUserName, startTicks, Exception:=ex)

                Finally
                    ' As in Save, this runs in Finally whatever the outcome of the procedure.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return result

            Finally
                QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

        ''' <summary>
        ''' As the default property, it can be used as an indexer on the instance. Expired items are
        ''' only removed when Get runs its purge, so an expired item can still return True until the
        ''' next Get.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' This is True when at least one item has the ID, including items created on the
                ' same tick.
                Return (From i In CacheItemList Where i.CacheItemID = id).Any()
            End Get
        End Property

    End Class
End Namespace
