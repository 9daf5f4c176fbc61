Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.PurchaseOrder_RecipientList

    ''' <summary>
    ''' Each instance keeps its own cache, and every query uses the credentials given to the
    ''' constructor.
    ''' </summary>
    Public Class API
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        ''' <summary>
        ''' Friend so other code in this assembly can empty the cache, as ExpireProcessRelatedCache
        ''' does.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "PurchaseOrder_RecipientList"
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property
        ''' <summary>
        ''' Load failures are not thrown. The returned item has Success set False and no data, so
        ''' callers must check it.
        ''' </summary>
        Public Function [Get](Optional PurchaseOrderID As Integer? = Nothing) As CacheItem

            ' This item is the result only on a cache miss. Its MasterData is still Nothing, which
            ' triggers the load below.
            Dim lCacheItem As New CacheItem(PurchaseOrderID)

            lCacheItem.ProcName = "usp_GetPurchaseOrder_RecipientList"
            lCacheItem.RootName = "PurchaseOrder_RecipientList"
            lCacheItem.RootDisplayName = "PurchaseOrder_RecipientList"

            REM What loading model does this silo require?
            REM The loading model depends on a combination of all of the query and the physical table attributes
            REM update statement is not included
            REM delete statement is not included
            REM All Foreign Keys are populated
            REM All date fields are populated
            REM There are no indexed fields to load
            REM There are a lot of records (>4000)
            REM The cache table has columns that can be linq queried
            REM So this silo will be loaded progressively on demand

            Dim webUserName As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                REM Clean up obsolete cache items
                For i As Integer = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                REM Search the cache
                REM Loop through each of the cache items until we find a match or come to the end
                For Each lCacheItemI In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' Items are visited latest expiry first, so when several match, the one that
                    ' lives longest wins. Both branches accept only an exact PurchaseOrderID
                    ' match, so a capped item is reused only for the same request.
                    If lCacheItemI.IsMaxRows Then
                        REM this request includes the exact parameters we need
                        If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(lCacheItemI.PurchaseOrderID, PurchaseOrderID) Then
                            lCacheItem = lCacheItemI
                            Exit For
                        End If
                    Else
                        REM this request will contain >= the result we need (if it contains it at all)
                        If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(lCacheItemI.PurchaseOrderID, PurchaseOrderID) Then
                            lCacheItem = lCacheItemI
                            Exit For
                        End If
                    End If
                Next

                REM Populate the cache from the data tier
                If lCacheItem.MasterData Is Nothing Then

                    REM initialise the CacheItem
                    lCacheItem.CacheItemID = Date.Now.Ticks
                    lCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrder_RecipientList)
                    lCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrder_RecipientList)
                    lCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrder_RecipientList)
                    Dim conn As New Framework.Connection
                    Dim lSqlCommand As Data.SqlClient.SqlCommand
                    Dim lSqlDataAdapter As New Data.SqlClient.SqlDataAdapter
                    Dim lDataTable As New DataTable

                    Dim startTicks As Long = Date.Now.Ticks
                    ' SQLParameters builds a new list on every read, so the command below gets a
                    ' different list from the one stored here.
                    lCacheItem.Parameters = lCacheItem.SQLParameters
                    Try
                        REM Open connection, create and execute SQL
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If
                        lSqlCommand = New Data.SqlClient.SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = lCacheItem.QueryTimeout,
                            .CommandText = lCacheItem.ProcName
                        }
                        lSqlCommand.Parameters.AddRange(lCacheItem.SQLParameters.ToArray)
                        lSqlDataAdapter.SelectCommand = lSqlCommand
                        lDataTable.BeginLoadData()
                        lSqlDataAdapter.Fill(lDataTable)
                        lDataTable.EndLoadData()
                        Dim lRows = lDataTable.Rows.Count
                        ' If MaxRows is Nothing the comparison is not True and nothing is cut.
                        ' With 5000 rows and MaxRows 4000, IsMaxRows is set and only the first
                        ' 4000 rows are kept.
                        If lRows > lCacheItem.MaxRows Then
                            lCacheItem.IsMaxRows = True
                            lDataTable = If(lCacheItem.MaxRows.Value > 0, lDataTable.AsEnumerable.Take(lCacheItem.MaxRows.Value).CopyToDataTable, lDataTable.Clone())
                        End If
                        lCacheItem.MasterData = lDataTable
                        ' Reached only when the fill succeeded, so a failed load is never cached
                        ' and the next call queries again.
                        CacheItemList.Add(lCacheItem)

                        lCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                    Catch sqlEx As SqlClient.SqlException
                        lCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
                        ' Exit Try falls through to the Success check below instead of returning
                        ' from inside the handler.
                        Exit Try
                    Catch ex As Exception
                        lCacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                        Exit Try
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        lSqlDataAdapter.Dispose()
                    End Try

                    REM Exit if error condition
                    If lCacheItem.Success = False Then
                        Return lCacheItem
                    End If

                End If

                ' Runs for cache hits too, so every call that returns a capped item raises the
                ' handler again.
                If lCacheItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(lCacheItem)
                End If

                Return lCacheItem

            Finally
                ' Runs on every exit, including the early failure return and cache hits where the
                ' hourglass was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class


    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem
        Public Property PurchaseOrderID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
                Return parameters
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(PurchaseOrderID As Integer?)
            MyBase.New()
            Me.PurchaseOrderID = PurchaseOrderID
        End Sub
    End Class

    Public Module Fields
        Public DISPLAYNAME As String = "DISPLAYNAME"
        Public EMAILADDRESS As String = "EMAILADDRESS"
        Public ISCC As String = "ISCC"
        Public PURCHASEORDERID As String = "PURCHASEORDERID"
    End Module

End Namespace
