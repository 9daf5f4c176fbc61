' Serves the simple supplier price list through an in-memory cache of CacheItem objects shared by
' all calls on one API instance. Get first drops expired items, then looks for a cached item whose
' filters can serve the request. Only if none fits does it run the usp_GetSupplierPrice_SimpleList
' stored procedure with the constructor's credentials, cap the rows at the configured maximum and
' add the result to the cache. In either case the request's filters are then passed to the item's
' ApplyLinq and that result is returned, while RENNONOR hooks show and hide the hourglass and
' report capped results.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SupplierPrice_SimpleList

    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Shared by every Get call on this instance; Get removes and re-adds items in it while
        ''' pruning expired entries.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SupplierPrice_SimpleList"
        ''' <summary>
        ''' Default property, so api(id) reads it.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return (From item In CacheItemList Where item.CacheItemID = id).Any()
            End Get
        End Property

        ''' <summary>
        ''' IsActive defaults to Nothing, which for a Boolean is False. The new Item carries the
        ''' request's filters, so if no cached item fits, these same values become the stored
        ''' procedure's parameters.
        ''' </summary>
        Public Function [Get](Optional ByVal IsActive As Boolean = Nothing, Optional ByVal ProductID As Integer? = Nothing, Optional ByVal StockTypeID As Integer? = Nothing, Optional ByVal SupplierID As Integer? = Nothing) As CacheItem
            Dim Item As New CacheItem(IsActive, ProductID, StockTypeID, SupplierID)
            Item.ProcName = "usp_GetSupplierPrice_SimpleList"
            Item.RootName = "SupplierPrice_SimpleList"
            Item.RootDisplayName = "SupplierPrice_SimpleList"
            Dim webUserName As String = Nothing
            ' Recorded on every call, whether it is a cache hit or not.
            RENNONOR.LastActivityDateTime = Date.Now
            Try
                ' Remove expired caches
                For i As Integer = 1 To CacheItemList.Count
                    ' A BlockingCollection is queue-ordered by default, so taking from the front
                    ' and re-adding to the back Count times visits each item once. Only items
                    ' whose expiry is still in the future are put back; expired ones are dropped.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next
                ' Search for the first matching cache, if any
                For Each val As CacheItem In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)
                    ' Items are checked newest expiry first. A capped (IsMaxRows) item holds only
                    ' part of its result, so it is reused only when all four request values pass
                    ' ExactMatch against its own.
                    If val.IsMaxRows = True Then 'only check that the parameters match
                        If GeneralHelpers.ExactMatch(val.IsActive, IsActive) AndAlso GeneralHelpers.ExactMatch(val.ProductID, ProductID) AndAlso GeneralHelpers.ExactMatch(val.StockTypeID, StockTypeID) AndAlso GeneralHelpers.ExactMatch(val.SupplierID, SupplierID) Then
                            Item = val
                            Exit For
                        Else
                            Continue For
                        End If
                    Else
                        ' An uncapped item holds every row its own filters allow, so it is reused
                        ' when the request matches each filter it set; a filter it left unset does
                        ' not block reuse. A cached IsActive True serves only True requests, while
                        ' a cached False serves either. For example, a cached item with only
                        ' StockTypeID 3 set serves a request for ProductID 5 and StockTypeID 3.
                        If val.IsActive AndAlso val.IsActive <> IsActive Then Continue For
                        If val.ProductID IsNot Nothing AndAlso GeneralHelpers.ExactMatch(val.ProductID, ProductID) = False Then Continue For
                        If val.StockTypeID IsNot Nothing AndAlso GeneralHelpers.ExactMatch(val.StockTypeID, StockTypeID) = False Then Continue For
                        If val.SupplierID IsNot Nothing AndAlso GeneralHelpers.ExactMatch(val.SupplierID, SupplierID) = False Then Continue For
                        Item = val
                        Exit For
                    End If
                Next
                ' MasterData is still Nothing only when no cached item was chosen, so this is the
                ' path that queries the database.
                If Item.MasterData Is Nothing Then
                    ' Get a unique key for this iteration
                    Item.CacheItemID = Date.Now.Ticks
                    ' Set timeout and expiry
                    Item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSupplierPrice_SimpleList)
                    ' Timeout, expiry and row cap come from per-procedure settings, read again on
                    ' each database load.
                    Item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSupplierPrice_SimpleList)
                    Item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSupplierPrice_SimpleList)
                    ' Create the connection
                    Dim conn As New Connection
                    ' Create the dataadapter
                    Dim adapter As New SqlClient.SqlDataAdapter
                    ' Create the data table to hold the records
                    Dim dt As New DataTable
                    ' NB. BeginLoadData
                    ' Improves performance by turning off Notification, Index maintenance, and Constraints. Calling the BeginLoadData method before using the Fill method or Load method loads data into a DataTable efficiently
                    Dim startTicks As Long = Date.Now.Ticks
                    ' Add parameters if any
                    Item.Parameters = Item.SQLParameters
                    ' Initialise the command
                    Try
                        ' Show the datalayer hourglass
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        ' Open the connection
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                        ' Create the command
                        Dim cmd As New SqlCommand
                        ' The command runs on the connection opened just above, with the item's
                        ' own parameters.
                        cmd.Connection = conn.Conn
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.CommandTimeout = Item.QueryTimeout
                        cmd.CommandText = Item.ProcName
                        ' Add the parameters if any
                        cmd.Parameters.AddRange(Item.SQLParameters.ToArray)
                        ' The command to extract the data
                        adapter.SelectCommand = cmd
                        ' Fill the datatable
                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()
                        Dim resultsCount As Integer = dt.Rows.Count()
                        ' Over the cap, the item is flagged and trimmed to the first MaxRows rows;
                        ' for example, 620 rows with MaxRows 500 leaves 500. A cap of zero or less
                        ' leaves an empty Clone, because Take(0) would hand CopyToDataTable an
                        ' empty sequence, which it rejects.
                        If resultsCount > Item.MaxRows Then
                            Item.IsMaxRows = True
                            dt = If(Item.MaxRows > 0, dt.AsEnumerable.Take(Item.MaxRows).CopyToDataTable(), dt.Clone())
                        End If
                        ' Set the datatable
                        Item.MasterData = dt
                        ' Cache this item
                        CacheItemList.Add(Item)
                        ' The item is added to the cache before Finalise runs, so a failure before
                        ' that point leaves nothing cached. SqlException and other exceptions
                        ' reach Finalise in different argument positions.
                        Item.Finalise(webUserName, startTicks)
                    Catch ex As SqlException
                        Item.Finalise(webUserName, startTicks, , , ex)
                    Catch ex As Exception
                        Item.Finalise(webUserName, startTicks, , ex)
                    Finally
                        ' The connection and the adapter are released on success and failure
                        ' alike.
                        If Not conn Is Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' A failed load returns the item as it is, skipping ApplyLinq.
                    If Item.Success = False Then Return Item
                End If
                ' Runs for capped items whether they were freshly loaded or taken from the cache.
                If Item.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(Item)
                ' The request's four filters are passed on, since the chosen item may have been
                ' cached with fewer filters set.
                Return Item.ApplyLinq(IsActive, ProductID, StockTypeID, SupplierID)
            Finally
                ' Runs on every exit, including cache hits and early returns, although the
                ' hourglass is shown only on the database path.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    Public Class CacheExpiry

    End Class

End Namespace
