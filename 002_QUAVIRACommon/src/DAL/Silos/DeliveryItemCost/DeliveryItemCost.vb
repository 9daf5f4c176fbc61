' Reads, saves and deletes delivery item costs through stored procedures, caching read results in
' memory per requested DeliveryMethodID. Get prunes expired entries and reuses the live entry with
' the latest expiry whose DeliveryMethodID matches. Otherwise it queries the database, caps the
' rows at the configured limit and caches the new item. Save and Delete run their procedures
' directly and, whatever the outcome, clear the DeliveryItemCost, DeliveryMethod and
' DeliveryMethod_List caches through CacheExpiry. Errors raised while a procedure runs are
' recorded on the returned CacheItem or ProcResult through Finalise rather than thrown, and the
' RENNONOR hourglass callbacks are raised around the work.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.DeliveryItemCost

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Each API instance has its own cache list; CacheExpiry reaches the lists through the
        ''' shared RENNONOR.DataLayer instances, so only those instances' caches are cleared on save
        ''' or delete.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DeliveryItemCost"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return (From item In CacheItemList Where item.CacheItemID = id).Any()
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Calls with different DeliveryMethodID values, including no value, are cached as separate
        ''' entries, each holding only the rows its own procedure call returned.
        ''' </summary>
        Public Function [Get](Optional DeliveryMethodID As Integer? = Nothing) As CacheItem
            Dim _cacheItem As New CacheItem(DeliveryMethodID) With {
                .ProcName = "usp_GetDeliveryItemCost",
                .RootName = "DeliveryItemCost",
                .RootDisplayName = "DeliveryItemCost"
            }

            Dim webUserName As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                Dim taken As CacheItem = Nothing
                ' Count is read once when the loop starts, and TryTake removes from the front
                ' while Add appends to the back, so each item is examined once. Example: with A,
                ' then an expired B, then C, the loop keeps A and C and drops B.
                For i As Integer = 1 To CacheItemList.Count
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next
                ' A truncated entry is chosen by the same DeliveryMethodID test as a complete one,
                ' so a capped result can be reused for later calls.
                For Each item In From x In CacheItemList Order By x.ExpiryDateTime Descending
                    If item.IsMaxRows Then
                        If ExactMatch(item.DeliveryMethodID, DeliveryMethodID) Then
                            _cacheItem = item
                            Exit For
                        End If
                    Else
                        If ExactMatch(item.DeliveryMethodID, DeliveryMethodID) Then
                            _cacheItem = item
                            Exit For
                        End If
                    End If
                Next

                ' The blank item from the top of the method reaches this block when no cached
                ' entry matched, and it is filled here.
                If _cacheItem.MasterData Is Nothing Then
                    _cacheItem.CacheItemID = DateTime.Now.Ticks
                    _cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDeliveryItemCost)
                    _cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDeliveryItemCost)
                    _cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDeliveryItemCost)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Long = DateTime.Now.Ticks
                    ' Parameters keeps one list on the item, while the command below gets a second
                    ' list from another read of SQLParameters.
                    _cacheItem.Parameters = _cacheItem.SQLParameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If
                        ' The timeout comes from the item, so it matches the value looked up for
                        ' usp_GetDeliveryItemCost above.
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
                        ' Example: with MaxRows 200 and 250 rows for the method, IsMaxRows is set
                        ' and the first 200 rows are kept; the max-rows callback at the end then
                        ' receives the item.
                        If rowCount > _cacheItem.MaxRows Then
                            _cacheItem.IsMaxRows = True
                            dt = (From row In dt Take _cacheItem.MaxRows).CopyToDataTable
                        End If
                        _cacheItem.MasterData = dt
                        ' Adding only after the data is filled means a failed query caches
                        ' nothing, so the next Get with the same DeliveryMethodID queries again.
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
                    ' On failure the item goes back without the max-rows callback, and the outer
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
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Sends the values as the procedure's parameters and puts the DeliveryItemCostID that the
        ''' procedure writes back into ReturnValue; errors are recorded through Finalise.
        ''' </summary>
        Public Function Save(DeliveryItemCostID As Integer?,
                             DeliveryMethodID As Integer?,
                             ItemCost As Decimal?,
                             ProductTypeID As Integer?
                             ) As ProcResult

            Dim parameters As New List(Of SqlParameter)

            Dim webUserName As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                ' DeliveryItemCostID is the only two-way parameter, so the value passed in is sent
                ' to the procedure and its output value is read back after execution.
                parameters.Add(ParameterHelper.CreateParameter("DeliveryItemCostID", SqlDbType.Int, ParameterDirection.InputOutput, DeliveryItemCostID))
                parameters.Add(ParameterHelper.CreateParameter("DeliveryMethodID", SqlDbType.Int, ParameterDirection.Input, DeliveryMethodID))
                parameters.Add(ParameterHelper.CreateParameter("ItemCost", SqlDbType.Money, ParameterDirection.Input, ItemCost))
                parameters.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))

                Dim result As New ProcResult() With {
                .ProcName = "usp_SaveDeliveryItemCost",
                .RootName = "DeliveryItemCost",
                .Parameters = parameters,
                .ProcType = Constants.Enums.ProcType.SAVE
            }

                ' The hourglass is shown before the connection is opened and hidden by the outer
                ' Finally even if the save fails.
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks
                Try

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveDeliveryItemCost),
                    .CommandText = result.ProcName
                }
                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()

                    ' A null output is treated as an error: the exception is caught just below and
                    ' Finalise records it, leaving ReturnValue unset.
                    If cmd.Parameters("@DeliveryItemCostID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for DeliveryItemCostID")
                    Else
                        ' The boxed Integer output unboxes directly to Integer?.
                        result.ReturnValue = DirectCast(cmd.Parameters("@DeliveryItemCostID").Value, Integer?)
                    End If

                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                Catch ex As SqlException
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Runs on success and failure alike, and before the connection is closed, so
                    ' the three caches are emptied even when the save did not go through.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try
                Return result
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Runs the delete procedure for one DeliveryItemCostID and returns a ProcResult with no
        ''' ReturnValue set; nothing is read back from the database.
        ''' </summary>
        Public Function Delete(DeliveryItemCostID As Integer?
                               ) As ProcResult

            Dim parameters As New List(Of SqlParameter)

            Dim webUserName As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                parameters.Add(ParameterHelper.CreateParameter("DeliveryItemCostID", SqlDbType.Int, ParameterDirection.Input, DeliveryItemCostID))
                Dim result As New ProcResult() With {
                .ProcName = "usp_DeleteDeliveryItemCost",
                .RootName = "DeliveryItemCost",
                .Parameters = parameters,
                .ProcType = Constants.Enums.ProcType.DELETE
            }
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks
                Try

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteDeliveryItemCost),
                    .CommandText = result.ProcName
                }
                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()

                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                Catch ex As SqlException
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' As with Save, the caches are cleared whatever the outcome of the delete.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try
                Return result
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Cache entry for Get: DeliveryMethodID is both the value matched when reusing an entry and
    ''' the source of the procedure's only parameter.
    ''' </summary>
    Public Class CacheItem

        Inherits Framework.CacheItem

        Public Property DeliveryMethodID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)

                ' Each read creates a fresh list and calls CreateParameter again, and the
                ' parameter is sent whether or not DeliveryMethodID has a value.
                parameters.Add(ParameterHelper.CreateParameter("DeliveryMethodID", SqlDbType.Int, ParameterDirection.Input, DeliveryMethodID))

                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Returns a new list with the same parameters as SQLParameters, built from another read of
        ''' it.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)

                parameters.AddRange(SQLParameters)

                Return parameters
            End Get
        End Property

        Public Sub New()
        End Sub
        Public Sub New(DeliveryMethodID As Integer?)
            Me.DeliveryMethodID = DeliveryMethodID
        End Sub
    End Class

    Public Class CacheExpiry

        ''' <summary>
        ''' Clears each list outright, live entries included, so entries cached before the change
        ''' cannot be reused.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            RENNONOR.DataLayer.DeliveryItemCost.CacheItemList.Clear()
            RENNONOR.DataLayer.DeliveryMethod.CacheItemList.Clear()
            RENNONOR.DataLayer.DeliveryMethod_List.CacheItemList.Clear()
        End Sub

        Public Shared Sub ExpireDeleteRelatedCache()
            RENNONOR.DataLayer.DeliveryItemCost.CacheItemList.Clear()
            RENNONOR.DataLayer.DeliveryMethod.CacheItemList.Clear()
            RENNONOR.DataLayer.DeliveryMethod_List.CacheItemList.Clear()
        End Sub
    End Class

End Namespace
