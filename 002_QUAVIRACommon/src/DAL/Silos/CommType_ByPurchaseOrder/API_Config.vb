' Reads and saves the system configuration through stored procedures, and keeps fetched
' configuration in a thread-safe in-memory cache. Get first drops expired cache items, then reuses
' the live item with the latest expiry, or runs the read procedure, caps the rows and caches the
' result before filtering it by ConfigID. Save sends every setting as a parameter, reads the
' ConfigID back, and always expires save-related caches afterwards. Both methods show the hour
' glass before any database work and hide it in an outer Finally. Both report failures through the
' result's Finalise rather than by throwing. The purchase-order cache key and its column names sit
' in a separate namespace.
Imports System.Data.SqlClient

Namespace DAL.Silos.CommType_ByPurchaseOrder

    ''' <summary>
    ''' Cache key for a purchase-order-scoped query: its only filter value is PurchaseOrderID, which
    ''' is turned into a single Int input parameter.
    ''' </summary>
    Public Class CacheItem : Inherits QUAVIRA.Common.DAL.Framework.CacheItem

        Public Property PurchaseOrderID() As Nullable(Of Integer)

        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                ' A new list is built on every read, so a caller that adds to or clears the
                ' returned list leaves later reads unchanged.
                Dim parameters As New List(Of SqlParameter)
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, Me.PurchaseOrderID))
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Holds the same parameters as SQLParameters, copied into a separate list so the two can
        ''' be changed independently.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(Me.SQLParameters)
                Return parameters
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal PurchaseOrderID As Nullable(Of Integer))
            Me.PurchaseOrderID = PurchaseOrderID
        End Sub

    End Class

    ''' <summary>
    ''' Column-name constants for this query, each value spelled the same as its member name.
    ''' </summary>
    Public Module Fields
        Public COMMTYPEID As String = "COMMTYPEID"
        Public COMMTYPENAME As String = "COMMTYPENAME"
        Public PURCHASEORDERID As String = "PURCHASEORDERID"
    End Module

End Namespace

Namespace DAL.Silos.Config

#Region "API"

    Public Class API

        ''' <summary>
        ''' Supplies the server, database and login for every connection that Get and Save open.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' A BlockingCollection allows concurrent adds and takes; Get relies on taking and
        ''' re-adding every item to prune expired ones.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Config"

        ''' <summary>
        ''' Default indexer keyed by CacheItemID, the tick count stamped on an item when Get caches
        ''' it.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Dim c = (From item As CacheItem In CacheItemList
                         Where item.CacheItemID = id).Count()
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return (c > 0)
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional ByVal ConfigID As Nullable(Of Integer) = Nothing) As CacheItem

            ' These defaults only matter on a cache miss; when a live cached item exists it
            ' replaces this object, so the cached settings and data are used as they stand.
            Dim cacheItem As New CacheItem
            cacheItem.ProcName = "usp_System_GetConfig"
            cacheItem.RootName = "Config"
            cacheItem.RootDisplayName = "Config"

            Dim webUserName As String = Nothing
            ' Every call records activity time, even one answered from the cache.
            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' remove any expired items
                For i As Integer = 1 To CacheItemList.Count
                    ' The loop bound is read once, so each item present at the start is taken once
                    ' and re-added only if it expires after now. For example, with 3 items and 1
                    ' expired, 2 remain. If another thread took the item first, TryTake fails and
                    ' that pass does nothing.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' ConfigID plays no part in choosing the item, so any live item serves every call,
                ' and filtering happens later in ApplyLinq.
                For Each item In (From item1 As CacheItem In CacheItemList
                                  Order By item1.ExpiryDateTime Descending)
                    cacheItem = item
                    Exit For
                Next

                ' NULL means obtain data
                If cacheItem.MasterData Is Nothing Then

                    ' The tick count at fetch time serves as the item's ID, which is what
                    ' CacheExists looks up.
                    cacheItem.CacheItemID = DateTime.Now.Ticks

                    ' The timeout, expiry minutes and row cap all come from per-procedure settings
                    ' for the read procedure.
                    cacheItem.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetConfig)
                    cacheItem.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetConfig)
                    cacheItem.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetConfig)

                    Dim conn As New Framework.Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Long = DateTime.Now.Ticks

                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try

                        ' RENNONOR function to show hour glass
                        QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                        ' open connection
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                        ' Add the parameters to the command object
                        cmd = New SqlCommand()
                        With cmd
                            .Connection = conn.Conn
                            .CommandType = CommandType.StoredProcedure
                            .CommandTimeout = cacheItem.QueryTimeout
                            .CommandText = cacheItem.ProcName
                        End With

                        cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd

                        ' Pausing load notifications while the table fills avoids per-row index
                        ' and constraint work; EndLoadData turns them back on.
                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()

                        Dim dtRowCount = dt.Rows.Count

                        ' A MaxRows of Nothing means no cap. With MaxRows 100 and 250 rows, the
                        ' first 100 rows are kept and IsMaxRows is set. With MaxRows 0, Clone
                        ' leaves an empty table that keeps the columns. Take is only used when
                        ' there are more rows than MaxRows, so CopyToDataTable never gets an empty
                        ' sequence.
                        If cacheItem.MaxRows IsNot Nothing AndAlso dtRowCount > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            dt = If(cacheItem.MaxRows > 0, dt.AsEnumerable().Take(cacheItem.MaxRows).CopyToDataTable, dt.Clone())
                        End If

                        ' MasterData is set before the item is cached, so a cached item always
                        ' holds data and is not fetched again while it lives.
                        cacheItem.MasterData = dt

                        ' add cache item to collection
                        CacheItemList.Add(cacheItem)

                        ' Finalise records the result and timing from startTicks; the two catches
                        ' pass the error in different optional slots, one for SqlException and one
                        ' for any other exception.
                        cacheItem.Finalise(webUserName, startTicks)

                    Catch eX As SqlException
                        cacheItem.Finalise(webUserName, startTicks, , , eX)
                    Catch ex As Exception
                        cacheItem.Finalise(webUserName, startTicks, , ex)
                    Finally
                        ' Runs on success and on failure, so the connection is always closed and
                        ' the adapter disposed.
                        If conn IsNot Nothing Then conn.CloseConn() : conn.Dispose()
                        adapter.Dispose()
                    End Try

                    ' current data object nothing and error in obtaining data
                    If cacheItem.Success = False Then
                        ' A failed fetch never reaches the cache, and the item is returned
                        ' unfiltered for the caller to inspect.
                        Return cacheItem
                    End If
                End If

                ' The row-cap handler runs for both fresh and cached results, since IsMaxRows
                ' stays on the cached item.
                If cacheItem.IsMaxRows Then
                    ' RENNONOR function to handle is max rows
                    QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If

                ' With ConfigID left as Nothing, ApplyLinq receives Nothing as its filter value.
                Return cacheItem.ApplyLinq(ConfigID)

            Finally
                ' RENNONOR function to hide hour glass
                QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Every setting is sent on each save; Nothing values are handed to CreateParameter as they
        ''' are.
        ''' </summary>
        Public Function [Save](ByVal BankDetailsText As String, ByVal CompanyFooterText As String, ByVal CompanyName As String, ByVal ConfigID As Nullable(Of Integer), ByVal CriticalStockLevelPercent As Nullable(Of Decimal), ByVal CurrentDateTime As Nullable(Of Date), ByVal PurchaseOrderEmailCC As String, ByVal ReportTitle As String, ByVal RRPMargin As Nullable(Of Decimal), ByVal SageFromDate As Nullable(Of Date), ByVal SageToDate As Nullable(Of Date), ByVal TestEmailAddress As String, ByVal WWAgencyBankDetailsText As String, ByVal WWAgencyCompanyFooterText As String) As Framework.ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("BankDetailsText", SqlDbType.VarChar, ParameterDirection.Input, BankDetailsText))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("CompanyFooterText", SqlDbType.VarChar, ParameterDirection.Input, CompanyFooterText))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("CompanyName", SqlDbType.VarChar, ParameterDirection.Input, CompanyName))
                ' ConfigID goes in and comes back out of the procedure, and its returned value
                ' becomes the result's ReturnValue.
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("ConfigID", SqlDbType.Int, ParameterDirection.InputOutput, ConfigID))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("CriticalStockLevelPercent", SqlDbType.Decimal, ParameterDirection.Input, CriticalStockLevelPercent))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("CurrentDateTime", SqlDbType.DateTime, ParameterDirection.Input, CurrentDateTime))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("PurchaseOrderEmailCC", SqlDbType.VarChar, ParameterDirection.Input, PurchaseOrderEmailCC))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("ReportTitle", SqlDbType.VarChar, ParameterDirection.Input, ReportTitle))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("RRPMargin", SqlDbType.Decimal, ParameterDirection.Input, RRPMargin))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("SageFromDate", SqlDbType.Date, ParameterDirection.Input, SageFromDate))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("SageToDate", SqlDbType.Date, ParameterDirection.Input, SageToDate))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("TestEmailAddress", SqlDbType.VarChar, ParameterDirection.Input, TestEmailAddress))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("WWAgencyBankDetailsText", SqlDbType.VarChar, ParameterDirection.Input, WWAgencyBankDetailsText))
                parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("WWAgencyCompanyFooterText", SqlDbType.VarChar, ParameterDirection.Input, WWAgencyCompanyFooterText))

                ' The result carries the procedure name, parameters and SAVE type so that Finalise
                ' can record them.
                Dim procResult As New QUAVIRA.Common.DAL.Framework.ProcResult
                With procResult
                    .ProcName = "usp_System_SaveConfig"
                    .RootName = "Config"
                    .Parameters = parameters
                    .ProcType = Constants.Enums.ProcType.SAVE
                End With

                ' RENNONOR function to show hour glass
                QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Framework.Connection
                Dim cmd As SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                Try

                    ' open connection
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    ' Add the parameters to the command object
                    cmd = New SqlCommand()
                    With cmd
                        .Connection = conn.Conn
                        .CommandType = CommandType.StoredProcedure
                        ' The timeout is looked up from the save procedure's own settings,
                        ' separately from the read procedure's settings.
                        .CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_SaveConfig)
                        .CommandText = procResult.ProcName
                    End With

                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()

                    ' A DBNull output is treated as a failure: it falls into the general Exception
                    ' catch and ReturnValue stays unset.
                    If cmd.Parameters("@ConfigID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ConfigID")
                    procResult.ReturnValue = cmd.Parameters("@ConfigID").Value

                    procResult.Finalise(webUserName, startTicks)

                Catch eX As SqlException
                    procResult.Finalise(webUserName, startTicks, , , eX)
                Catch ex As Exception
                    procResult.Finalise(webUserName, startTicks, , ex)
                Finally
                    ' expire cache
                    CacheExpiry.ExpireSaveRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn() : conn.Dispose()
                End Try

                ' Errors are carried on the returned result rather than thrown, so callers must
                ' check it.
                Return procResult
            Finally
                ' RENNONOR function to hide hour glass
                QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

#End Region

End Namespace
