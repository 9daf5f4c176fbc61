' Serves the wine searcher report from an in-memory cache of CacheItem results and queries the
' stored procedure only when no live cached result covers the requested filters. Get first drops
' expired items, then scans the rest latest-expiry first. A capped result must match every filter
' exactly, while an uncapped one can serve any request at least as narrow as the filters it was
' loaded with. On a miss, Get fills a DataTable from the procedure, trims it to the row limit and
' stores the item. Every successful path ends with ApplyLinq, which narrows the stored table to
' the requested filters.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Movement_WineSearcherReport
Public Class API
#Region "Declarations"
    ''' <summary>
    ''' Credentials are used only to open a connection when the cache cannot supply the data.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
#End Region
#Region "Constructors"
    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region
#Region "Properties"
    ''' <summary>
    ''' Thread-safe collection shared by every call on this instance, so concurrent Get calls can
    ''' add and take items without extra locking.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Movement_WineSearcherReport"
#End Region
#Region "Indexors"
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property
#End Region
#Region "Public Methods"
    ''' <summary>
    ''' A False flag or a Nothing ID means no filter on that column, so the defaults request the
    ''' widest result.
    ''' </summary>
    Public Function [Get](Optional HasNoSellingPrice As Boolean = False, Optional HasSellingPrice As Boolean = False, Optional IsBiodynamic As Boolean = False, Optional IsFineWine As Boolean = False, Optional IsOrganic As Boolean = False, Optional IsSparkling As Boolean = False, Optional LocationID As Integer? = Nothing, Optional ProducerID As Integer? = Nothing, Optional ProductCategoryID As Integer? = Nothing, Optional ProductID As Integer? = Nothing, Optional ProductSubCategoryID As Integer? = Nothing, Optional ProductTypeID As Integer? = Nothing, Optional StockTypeID As Integer? = Nothing, Optional IsVegan As Boolean = False, Optional IsVegetarian As Boolean = False) As CacheItem
        ' Starts as a fresh item built from the requested filters; its MasterData stays Nothing
        ' unless a cached item replaces it, which marks a cache miss below.
        Dim ci As CacheItem = New CacheItem(HasNoSellingPrice, HasSellingPrice, IsBiodynamic, IsFineWine, IsOrganic, IsSparkling, LocationID, ProducerID, ProductCategoryID, ProductID, ProductSubCategoryID, ProductTypeID, StockTypeID, IsVegan, IsVegetarian)
            ci.ProcName = "usp_GetMovement_WineSearcherReport"
            ci.RootName = "Movement_WineSearcherReport"
            ci.RootDisplayName = "Movement_WineSearcherReport"
            Dim webUserName As String = Nothing
            ' Records activity on every request, including cache hits.
            Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now()
            Try
                'Loop through CacheItemList & remove any Expired entries.
                Dim takeCount As Integer = CacheItemList.Count
                ' Fixing the count before the loop limits the sweep to one pass, so items put back
                ' with Add are not taken again in the same sweep; the loop also stops if another
                ' thread has already emptied the collection.
                For takeIndex As Integer = 1 To takeCount
                    Dim ciTaken As CacheItem = Nothing
                    If Not CacheItemList.TryTake(ciTaken) Then Exit For
                    ' Only unexpired items are put back; an item whose expiry equals the current
                    ' time is dropped because the test is strictly greater.
                    If ciTaken.ExpiryDateTime > Date.Now() Then CacheItemList.Add(ciTaken)
                Next

                'Loop through the CacheItemList in desceding order of expiry date looking for the first cached item that can legitimately supply the required data.
                Dim tempCI As CacheItem
                Dim tempCount As Integer?
                ' The first candidate that passes wins, so among several usable items the one with
                ' the latest expiry is chosen.
                For Each tempCI In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' A capped item holds only its first MaxRows rows, so it can serve only the
                    ' identical request; a narrower request could need rows beyond the cap.
                    If tempCI.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(tempCI.HasNoSellingPrice, HasNoSellingPrice) AndAlso GeneralHelpers.ExactMatch(tempCI.HasSellingPrice, HasSellingPrice) AndAlso GeneralHelpers.ExactMatch(tempCI.IsBiodynamic, IsBiodynamic) AndAlso GeneralHelpers.ExactMatch(tempCI.IsFineWine, IsFineWine) AndAlso GeneralHelpers.ExactMatch(tempCI.IsOrganic, IsOrganic) AndAlso GeneralHelpers.ExactMatch(tempCI.IsSparkling, IsSparkling) AndAlso GeneralHelpers.ExactMatch(tempCI.LocationID, LocationID) AndAlso GeneralHelpers.ExactMatch(tempCI.ProducerID, ProducerID) AndAlso GeneralHelpers.ExactMatch(tempCI.ProductCategoryID, ProductCategoryID) AndAlso GeneralHelpers.ExactMatch(tempCI.ProductID, ProductID) AndAlso GeneralHelpers.ExactMatch(tempCI.ProductSubCategoryID, ProductSubCategoryID) AndAlso GeneralHelpers.ExactMatch(tempCI.ProductTypeID, ProductTypeID) AndAlso GeneralHelpers.ExactMatch(tempCI.StockTypeID, StockTypeID) AndAlso GeneralHelpers.ExactMatch(tempCI.IsVegan, IsVegan) AndAlso GeneralHelpers.ExactMatch(tempCI.IsVegetarian, IsVegetarian) Then
                            ci = tempCI
                            Exit For
                        End If
                    Else
                        ' A cached flag that is True means rows were already filtered on it. Such
                        ' an item cannot serve a request without that flag. A cached False loaded
                        ' all rows and serves either value. For example, a cached IsOrganic=False
                        ' serves an IsOrganic=True request, and ApplyLinq narrows it later.
                        If tempCI.HasNoSellingPrice AndAlso tempCI.HasNoSellingPrice <> HasNoSellingPrice Then
                            Continue For
                        End If
                        If tempCI.HasSellingPrice AndAlso tempCI.HasSellingPrice <> HasSellingPrice Then
                            Continue For
                        End If
                        If tempCI.IsBiodynamic AndAlso tempCI.IsBiodynamic <> IsBiodynamic Then
                            Continue For
                        End If
                        If tempCI.IsFineWine AndAlso tempCI.IsFineWine <> IsFineWine Then
                            Continue For
                        End If
                        If tempCI.IsOrganic AndAlso tempCI.IsOrganic <> IsOrganic Then
                            Continue For
                        End If
                        If tempCI.IsSparkling AndAlso tempCI.IsSparkling <> IsSparkling Then
                            Continue For
                        End If
                        ' tempCount only tests whether the cached item was loaded with this ID. A
                        ' cached Nothing covers every ID and passes. A cached value passes only
                        ' when ExactMatch accepts the requested one, so a cached LocationID 3 is
                        ' not reused for a request with no location.
                        tempCount = tempCI.LocationID
                        If tempCount.HasValue AndAlso Not GeneralHelpers.ExactMatch(tempCI.LocationID, LocationID) Then
                            Continue For
                        End If
                        tempCount = tempCI.ProducerID
                        If tempCount.HasValue AndAlso Not GeneralHelpers.ExactMatch(tempCI.ProducerID, ProducerID) Then
                            Continue For
                        End If
                        tempCount = tempCI.ProductCategoryID
                        If tempCount.HasValue AndAlso Not GeneralHelpers.ExactMatch(tempCI.ProductCategoryID, ProductCategoryID) Then
                            Continue For
                        End If
                        tempCount = tempCI.ProductID
                        If tempCount.HasValue AndAlso Not GeneralHelpers.ExactMatch(tempCI.ProductID, ProductID) Then
                            Continue For
                        End If
                        tempCount = tempCI.ProductSubCategoryID
                        If tempCount.HasValue AndAlso Not GeneralHelpers.ExactMatch(tempCI.ProductSubCategoryID, ProductSubCategoryID) Then
                            Continue For
                        End If
                        tempCount = tempCI.ProductTypeID
                        If tempCount.HasValue AndAlso Not GeneralHelpers.ExactMatch(tempCI.ProductTypeID, ProductTypeID) Then
                            Continue For
                        End If
                        tempCount = tempCI.StockTypeID
                        If tempCount.HasValue AndAlso Not GeneralHelpers.ExactMatch(tempCI.StockTypeID, StockTypeID) Then
                            Continue For
                        End If
                        If tempCI.IsVegan AndAlso tempCI.IsVegan <> IsVegan Then
                            Continue For
                        End If
                        If tempCI.IsVegetarian AndAlso tempCI.IsVegetarian <> IsVegetarian Then
                            Continue For
                        End If
                        ' Every filter passed, so this uncapped cached item holds a superset of
                        ' the requested rows.
                        ci = tempCI
                        Exit For
                    End If
                Next

                'If no suitable items exist in the CacheItemList, then a new CacheItem should be added to the CacheItemList.
                If ci.MasterData Is Nothing Then
                    ' The ID comes from the current tick count; two loads in the same tick would
                    ' share an ID, which the indexer tolerates.
                    ci.CacheItemID = Date.Now().Ticks
                    ' Timeout, cache lifetime and row limit are all looked up per procedure from
                    ' the data layer.
                    ci.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement_WineSearcherReport)
                    ci.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement_WineSearcherReport)
                    ci.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement_WineSearcherReport)
                    'Create & open a database connection.
                    Dim conn = New Framework.Connection()
                    'Create the SQL Statement & Data Adapter.
                    Dim cmd As SqlClient.SqlCommand, adapter = New SqlClient.SqlDataAdapter()
                    'Create a new data table.
                    Dim dt = New DataTable()
                    'Set up the AuditLog object for execution timing stats.
                    Dim start = Date.Now().Ticks
                    ' Keeps the parameter set built from the filters on the item alongside its
                    ' data.
                    ci.Parameters = ci.SQLParameters
                    'Set up the Data Table & fill it with the required data.
                    Try
                        Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                        ' A failed open is turned into an exception carrying the connection's own
                        ' error text, so it reaches the general Catch below.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                        'Build the SQL Statement & Data Adapter.
                        cmd = New SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = ci.QueryTimeout, .CommandText = ci.ProcName}
                        cmd.Parameters.AddRange(ci.SQLParameters.ToArray())
                        adapter.SelectCommand = cmd
                        'Fill the Data Table.
                        dt.BeginLoadData()
                        ' Fill runs between BeginLoadData and EndLoadData, so notifications and
                        ' constraints stay suspended while rows are loaded.
                        adapter.Fill(dt)
                        dt.EndLoadData()
                        Dim tableRows = dt.Rows.Count
                        Dim setting = ci.MaxRows
                        ' Example: with MaxRows 500 and 620 returned rows, the item is marked
                        ' capped and keeps the first 500. If MaxRows is Nothing, the nullable
                        ' comparison is not True, so nothing is trimmed.
                        If tableRows > setting Then
                            ci.IsMaxRows = True
                            ' A limit of 0 keeps an empty table with the same columns.
                            dt = If(ci.MaxRows.Value > 0, dt.AsEnumerable().Take(ci.MaxRows.Value).CopyToDataTable(), dt.Clone())
                        End If
                        'Save the result in the Cache Item & add to the Cache Item List.
                        ci.MasterData = dt
                        ' Only a load that reaches this point is cached; any exception during open
                        ' or fill skips the Add.
                        CacheItemList.Add(ci)
                        ' Finalise gets the start ticks for timing; a SqlException and any other
                        ' exception are passed in different argument slots.
                        ci.Finalise(webUserName, start, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlClient.SqlException
                        ci.Finalise(webUserName, start, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        ci.Finalise(webUserName, start, Nothing, ex, Nothing, False)
                    Finally
                        ' Runs on success and failure alike, so the connection and adapter are
                        ' released whichever Catch ran.
                        conn?.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' A failed load returns the unfiltered item straight away, skipping the
                    ' max-rows callback and ApplyLinq.
                    If Not ci.Success Then Return ci
                End If
                ' Fires for both fresh and cached capped items, so the caller hears about the cap
                ' each time capped data is served.
                If ci.IsMaxRows Then Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(ci)
                ' Needed because a cache hit may hold a wider row set than requested; ApplyLinq
                ' applies this call's own filters.
                Return ci.ApplyLinq(HasNoSellingPrice, HasSellingPrice, IsBiodynamic, IsFineWine, IsOrganic, IsSparkling, LocationID, ProducerID, ProductCategoryID, ProductID, ProductSubCategoryID, ProductTypeID, StockTypeID, IsVegan, IsVegetarian)
            Finally
                ' Runs on every exit path, including cache hits where the hourglass was never
                ' shown and the early return after a failed load.
                Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
    End Function
#End Region
End Class
End Namespace
