' Reads, saves and deletes product price rows through stored procedures, and keeps read results in
' an in-memory list of CacheItem objects. Get first drops expired items, then either reuses the
' newest matching item or queries usp_GetProductPrice, caps the rows at MaxRows and adds the new
' item to CacheItemList. Save and Delete each open a fresh connection, run their procedure, record
' the outcome in a ProcResult through Finalise, and then call the matching CacheExpiry routine.
' Every public method sets RENNONOR.LastActivityDateTime first and hides the hourglass in its
' outer Finally, even when it returns early.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ProductPrice
Public Class API

#Region "Fields"

    ''' <summary>
    ''' Server, database, user name and password used for every connection this class opens; set
    ''' once in the constructor.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Constructor, sets connection parameters
    ''' </summary>
    ''' <param name="appDbCredentials"></param>
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Holds the cached read results, and Get takes items out of it and re-adds them while it
    ''' sweeps for expired ones.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ProductPrice"
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

#End Region

#Region "Procedures"

    ''' <summary>
    ''' Returns a CacheItem keyed by ProductPriceID, which may be Nothing; query errors are recorded
    ''' on the item through Finalise rather than thrown, so callers check Success.
    ''' </summary>
    Public Function [Get](Optional ProductPriceID As Integer? = Nothing) As CacheItem

        ' Starts as a new, empty item. It is replaced below if a cached match is found, and its
        ' MasterData stays Nothing until a query fills it.
        Dim CacheItem As New CacheItem(ProductPriceID)
        CacheItem.ProcName = "usp_GetProductPrice"
        CacheItem.RootName = "ProductPrice"
        CacheItem.RootDisplayName = "ProductPrice"
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try

            'remove expired cached items
            For i As Integer = 1 To CacheItemList.Count
                ' Each pass takes one item from the front of the queue-backed collection and
                ' re-adds it at the back only if it has not expired, so Count passes visit every
                ' item once. For example, with 3 items of which 1 has expired, 2 remain
                ' afterwards.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            'find most recent cache data, if not exists, create.
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' Both branches reuse the first item, newest expiry first, whose ProductPriceID
                ' matches exactly, so a truncated result is reused just as a complete one is.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.ProductPriceID, ProductPriceID) Then
                        CacheItem = item
                        Exit For
                    End If
                ElseIf GeneralHelpers.ExactMatch(item.ProductPriceID, ProductPriceID) Then
                    CacheItem = item
                    Exit For
                End If
            Next

            ' Only a new item reaches this point with no MasterData, because items are added to
            ' the cache only after MasterData is set; a cache hit never touches the database.
            If CacheItem.MasterData Is Nothing Then

                ' set cache data
                CacheItem.CacheItemID = DateTime.Now.Ticks
                ' Timeout, expiry minutes and row cap all come from per-procedure settings keyed
                ' by usp_GetProductPrice.
                CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProductPrice)
                CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProductPrice)
                CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProductPrice)

                Dim conn As New QUAVIRA.Common.DAL.Framework.Connection
                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim dt As New DataTable()

                Dim startTicks As Long = DateTime.Now.Ticks
                ' Records on the item the parameter list that is attached to the command below.
                CacheItem.Parameters = CacheItem.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    ' A failed open is turned into an exception, so it follows the same Finalise
                    ' path as query errors.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = CacheItem.QueryTimeout,
                    .CommandText = CacheItem.ProcName
                }
                    cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
                    adapter.SelectCommand = cmd
                    ' BeginLoadData suspends notifications and constraint checks while Fill loads
                    ' the rows, and EndLoadData restores them.
                    dt.BeginLoadData()
                    adapter.Fill(dt)
                    dt.EndLoadData()

                    Dim rowCount As Integer = dt.Rows.Count
                    ' Keeps at most MaxRows rows and flags the truncation. For example, with
                    ' MaxRows 500 and 812 rows returned, the first 500 are kept and IsMaxRows is
                    ' True. With MaxRows 0, an empty table with the same columns is kept.
                    If (rowCount > CacheItem.MaxRows) Then
                        CacheItem.IsMaxRows = True
                        ' CopyToDataTable throws on an empty sequence, which is why a MaxRows of
                        ' zero uses Clone instead.
                        dt = If(CacheItem.MaxRows > 0, dt.AsEnumerable().Take(CacheItem.MaxRows).CopyToDataTable(), dt.Clone())
                    End If

                    CacheItem.MasterData = dt
                    ' Only a filled item is added to the cache; when an error skips this line, the
                    ' next call queries again.
                    CacheItemList.Add(CacheItem)

                    CacheItem.Finalise(webUserName, startTicks)

                Catch sqlEx As SqlException
                    CacheItem.Finalise(webUserName, startTicks, sqlException:=sqlEx)
                Catch ex As Exception
                    CacheItem.Finalise(webUserName, startTicks, exception:=ex)
                Finally
                    ' Runs on success and failure alike, closing and releasing the connection and
                    ' the adapter.
                    conn?.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try
                ' A failed item is returned without calling the max-rows handler; the outer
                ' Finally still hides the hourglass.
                If Not CacheItem.Success Then Return CacheItem
            End If

            If CacheItem.IsMaxRows Then
                ' Fires for cached and fresh truncated results alike, so every Get that returns
                ' one calls the handler.
                RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)
            End If

            Return CacheItem

        Finally

            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

    ''' <summary>
    ''' Runs usp_SaveProductPrice and puts the ProductPriceID that the procedure sends back into
    ''' ReturnValue; failures are recorded through Finalise rather than thrown.
    ''' </summary>
    Public Function Save(ByVal ClientTypeID As Integer?, ByVal ProductID As Integer?, ByVal StockTypeID As Integer?, ByVal ItemPrice As Decimal?, ByVal ProductPriceID As Integer?) As ProcResult

        Dim parameters As New List(Of SqlParameter)()
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try

            parameters.Add(ParameterHelper.CreateParameter("ClientTypeID", SqlDbType.Int, ParameterDirection.Input, ClientTypeID))
            parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
            parameters.Add(ParameterHelper.CreateParameter("StockTypeID", SqlDbType.Int, ParameterDirection.Input, StockTypeID))
            parameters.Add(ParameterHelper.CreateParameter("ItemPrice", SqlDbType.Money, ParameterDirection.Input, ItemPrice))
            ' InputOutput, so the procedure can send back the row's ID, which is read after
            ' execution.
            parameters.Add(ParameterHelper.CreateParameter("ProductPriceID", SqlDbType.Int, ParameterDirection.InputOutput, ProductPriceID))

            ' Built before the connection opens, so every failure below can be recorded on it.
            Dim result As New ProcResult() With {.ProcName = "usp_SaveProductPrice", .RootName = "ProductPrice", .Parameters = parameters, .ProcType = Enums.ProcType.SAVE}
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As SqlCommand
            Dim StartTicks As Long = DateTime.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                cmd = New SqlCommand With {
                .Connection = conn.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProductPrice),
                .CommandText = result.ProcName
            }
                cmd.Parameters.AddRange(parameters.ToArray())
                cmd.ExecuteNonQuery()
                ' A missing ID counts as a failure: the exception thrown here is caught below and
                ' recorded through Finalise.
                If cmd.Parameters("@ProductPriceID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for ProductPriceID")
                Else
                    result.ReturnValue = cmd.Parameters("@ProductPriceID").Value
                End If
                result.Finalise(webUserName, StartTicks)
            Catch sqlEx As SqlException
                result.Finalise(webUserName, StartTicks, sqlException:=sqlEx)
            Catch ex As Exception
                result.Finalise(webUserName, StartTicks, exception:=ex)
            Finally
                ' Called whether or not the save succeeded, before the connection is closed.
                CacheExpiry.ExpireSaveRelatedCache()
                conn?.CloseConn()
                conn.Dispose()
            End Try
            Return result

        Finally

            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

    ''' <summary>
    ''' Runs usp_DeleteProductPrice for one ID. Unlike Save it reads nothing back, so success means
    ''' only that the procedure ran without error.
    ''' </summary>
    Public Function Delete(ByVal ProductPriceID As Integer?) As ProcResult

        Dim parameters As New List(Of SqlParameter)()
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try

            parameters.Add(ParameterHelper.CreateParameter("ProductPriceID", SqlDbType.Int, ParameterDirection.Input, ProductPriceID))

            Dim result As New ProcResult() With {.ProcName = "usp_DeleteProductPrice", .RootName = "ProductPrice", .Parameters = parameters, .ProcType = Enums.ProcType.DELETE}
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As SqlCommand
            Dim StartTicks As Long = DateTime.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                cmd = New SqlCommand With {
                .Connection = conn.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteProductPrice),
                .CommandText = result.ProcName
            }
                cmd.Parameters.AddRange(parameters.ToArray())
                cmd.ExecuteNonQuery()
                result.Finalise(webUserName, StartTicks)
            Catch sqlEx As SqlException
                result.Finalise(webUserName, StartTicks, sqlException:=sqlEx)
            Catch ex As Exception
                result.Finalise(webUserName, StartTicks, exception:=ex)
            Finally
                ' In Finally, so the related cache expiry is called even after a failed delete.
                CacheExpiry.ExpireDeleteRelatedCache()
                conn?.CloseConn()
                conn.Dispose()
            End Try
            Return result

        Finally

            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

#End Region

End Class
End Namespace
