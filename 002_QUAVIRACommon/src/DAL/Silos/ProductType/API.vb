' Serves product type data with an in-memory cache and runs the get, save and delete stored
' procedures against SQL Server, using the credentials passed to the constructor. Get first drops
' expired entries from the shared thread-safe cache list. It then reuses a matching entry, or else
' runs the query, caps its rows and adds the result to the list. Save and Delete build their
' parameters, run a non-query, record the outcome through Finalise and always call the matching
' CacheExpiry routine. Every public call stamps RENNONOR.LastActivityDateTime and hides the
' hourglass in its outer Finally.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ProductType
    Public Class API

        ''' <summary>
        ''' Holds the server, database, user name and password that every OpenConn call in this
        ''' class uses.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared by all callers of Get; entries are taken and re-added during expiry, so readers
        ''' may briefly see the list without an entry that is still valid.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem) ' thread safe collection 
        Friend Property CacheName As String = "ProductType"
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        ''' <summary>
        ''' The credentials are only stored here; no connection is opened until Get, Save or Delete
        ''' runs.
        ''' </summary>
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#Region " Get... "

        ''' <summary>
        ''' Passing no ProductTypeID asks for all product types; the result is always shaped by
        ''' ApplyLinq with the requested ID, whether it came from cache or database.
        ''' </summary>
        Public Function [Get](Optional ProductTypeID As Integer? = Nothing) As CacheItem

            Dim item As New CacheItem(ProductTypeID)
            With item
                .ProcName = "usp_GetProductType"
                .RootName = "ProductType"
                .RootDisplayName = "ProductType"
            End With
            Dim webUserName As String = Nothing

            ' Stamped before any work, so failed and cached calls also count as activity.
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                '' expire cache
                Dim itemToRemove As CacheItem = Nothing
                ' The count is read once, so each entry present at the start is examined once:
                ' BlockingCollection defaults to a FIFO queue, and a still-valid entry goes to the
                ' back. With 3 entries where one has expired, 3 passes leave 2.
                For pass As Integer = 1 To CacheItemList.Count
                    ' Another thread may empty the list first; stopping when TryTake fails keeps
                    ' the loop from blocking.
                    If Not CacheItemList.TryTake(itemToRemove) Then Exit For
                    If itemToRemove.ExpiryDateTime > Date.Now Then CacheItemList.Add(itemToRemove)
                Next

                ' check if this request matches any existing cache item that hasn't yet expired
                For Each existingItem As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    ' The newest entries by expiry are tried first. A truncated entry holds only
                    ' part of the rows, so it is reused only for an exact ProductTypeID match.
                    If existingItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(existingItem.ProductTypeID, ProductTypeID) Then
                            item = existingItem
                            Exit For
                        End If
                    Else
                        ' A complete entry loaded without an ID holds every row, so it can serve
                        ' any request; one loaded for a specific ID serves only that ID.
                        If existingItem.ProductTypeID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(existingItem.ProductTypeID, ProductTypeID) Then Continue For
                        item = existingItem
                        Exit For
                    End If
                Next

                ' MasterData is still Nothing only when no cached entry matched, because cached
                ' entries are added only after a successful fill.
                If item.MasterData Is Nothing Then

                    ' Ticks give the entry its ID, which the CacheExists indexer searches for.
                    item.CacheItemID = Date.Now.Ticks
                    item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProductType)
                    item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProductType)
                    item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProductType)

                    Dim conn As New Framework.Connection, cmd As SqlCommand, sqlDataAdapter As New SqlDataAdapter, dt As New DataTable
                    Dim startTicks As Long = Date.Now.Ticks
                    item.Parameters = item.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                        cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = item.QueryTimeout,
                            .CommandText = item.ProcName
                        }
                        cmd.Parameters.AddRange(item.SQLParameters.ToArray)
                        sqlDataAdapter.SelectCommand = cmd

                        '' fill datatable
                        dt.BeginLoadData()
                        sqlDataAdapter.Fill(dt)
                        dt.EndLoadData()

                        ' MaxRows is nullable, so when it is Nothing the comparison is not True
                        ' and nothing is truncated. Example: MaxRows 500 with 620 rows keeps the
                        ' first 500 and flags IsMaxRows.
                        If dt.Rows.Count > item.MaxRows Then
                            item.IsMaxRows = True
                            ' A MaxRows of zero or less keeps only the empty schema through Clone,
                            ' because CopyToDataTable needs at least one row.
                            dt = If(item.MaxRows.Value > 0, dt.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable, dt.Clone())
                        End If

                        item.MasterData = dt

                        ' The entry is cached only when the fill and truncation did not throw, so
                        ' failed queries are retried on the next call.
                        CacheItemList.Add(item)

                        item.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        ' SQL errors and other errors go to different Finalise arguments so the
                        ' result can report them separately.
                        item.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        item.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        sqlDataAdapter.Dispose()
                    End Try

                    ' A failed query returns the bare item without ApplyLinq or the max-rows
                    ' handler.
                    If Not item.Success Then Return item

                End If

                ' Runs for both fresh and reused truncated entries, so the caller is told each
                ' time partial data is returned.
                If item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(item)

                Return item.ApplyLinq(ProductTypeID)

            Finally
                ' The hide runs even on a cache hit, where no show was invoked.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

#Region " Save... "

        ''' <summary>
        ''' ProductTypeID is passed both ways: the procedure returns the saved row's ID, which
        ''' becomes ReturnValue.
        ''' </summary>
        Public Function [Save](DefaultClientBatchSize As Integer?, DefaultDeliveryLeadTime As Integer?, DefaultSupplierBatchSize As Integer?, IsStockItem As Boolean, ProductTypeID As Integer?, ProductTypeName As String, SortOrder As Integer?) As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now
            Try

                parameters.Add(ParameterHelper.CreateParameter("DefaultClientBatchSize", SqlDbType.Int, ParameterDirection.Input, DefaultClientBatchSize))
                parameters.Add(ParameterHelper.CreateParameter("DefaultDeliveryLeadTime", SqlDbType.Int, ParameterDirection.Input, DefaultDeliveryLeadTime))
                parameters.Add(ParameterHelper.CreateParameter("DefaultSupplierBatchSize", SqlDbType.Int, ParameterDirection.Input, DefaultSupplierBatchSize))
                parameters.Add(ParameterHelper.CreateParameter("IsStockItem", SqlDbType.Bit, ParameterDirection.Input, IsStockItem))
                ' InputOutput direction is what lets the procedure write the ID back into this
                ' parameter after ExecuteNonQuery.
                parameters.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.InputOutput, ProductTypeID))
                parameters.Add(ParameterHelper.CreateParameter("ProductTypeName", SqlDbType.VarChar, ParameterDirection.Input, ProductTypeName))
                parameters.Add(ParameterHelper.CreateParameter("SortOrder", SqlDbType.Int, ParameterDirection.Input, SortOrder))

                Dim procResult As New ProcResult With {
                    .ProcName = "usp_SaveProductType",
                    .RootName = "ProductType",
                    .Parameters = parameters,
                    .ProcType = Enums.ProcType.SAVE
                }

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Framework.Connection, cmd As SqlCommand, startTicks As Long = Date.Now.Ticks
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProductType),
                            .CommandText = procResult.ProcName
                        }
                    cmd.Parameters.AddRange(parameters.ToArray)

                    cmd.ExecuteNonQuery()

                    ' A DBNull ID is treated as a failure: the exception is caught below and
                    ' recorded through Finalise rather than returned as a success.
                    If cmd.Parameters("@ProductTypeID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for ProductTypeID")
                    Else
                        procResult.ReturnValue = DirectCast(cmd.Parameters("@ProductTypeID").Value, Integer?)
                    End If

                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    procResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Cached product type data is expired in Finally, so it is cleared even when
                    ' the save failed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return procResult

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

#Region " Delete... "

        ''' <summary>
        ''' Unlike Save, nothing is read back from the procedure; success depends only on whether
        ''' the call threw.
        ''' </summary>
        Public Function [Delete](ProductTypeID As Integer?) As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now
            Try

                parameters.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))

                Dim procResult As New ProcResult With {
                    .ProcName = "usp_DeleteProductType",
                    .RootName = "ProductType",
                    .Parameters = parameters,
                    .ProcType = Enums.ProcType.DELETE
                }

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Framework.Connection, cmd As SqlCommand, startTicks As Long = Date.Now.Ticks
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteProductType),
                            .CommandText = procResult.ProcName
                        }
                    cmd.Parameters.AddRange(parameters.ToArray)

                    cmd.ExecuteNonQuery()

                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    procResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' As in Save, expiry runs whether or not the delete succeeded, so the next Get
                    ' reloads from the database.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return procResult

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

    End Class

End Namespace
