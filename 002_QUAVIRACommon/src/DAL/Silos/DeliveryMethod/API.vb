' Reads, saves and deletes delivery method records through stored procedures, and keeps read
' results in a per-instance list of cache items. Get first drops expired entries, then searches
' the rest for one whose ID exactly matches the request. Only on a miss does it open a connection,
' fill a table, trim it to the row limit and add it to the list. Save and Delete each run one
' procedure and then call the shared CacheExpiry routines in a Finally block. Every public method
' stamps RENNONOR.LastActivityDateTime and hides the hourglass callback in an outer Finally.
' Errors raised while talking to the database are recorded on the returned object through Finalise
' rather than thrown.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports System.Data

Namespace DAL.Silos.DeliveryMethod

Public Class API

#Region "Attributes and Properties"

    ''' <summary>
    ''' Set once by the constructor and read for every OpenConn call in Get, Save and Delete.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Get is the only member shown that removes or adds entries; expired entries stay here until
    ''' the next Get evicts them.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "DeliveryMethod"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean

        Get

            ' Linear scan over every entry, including expired ones that no Get has evicted yet.
            Dim items = From item In CacheItemList Where item.CacheItemID = id

            Return items.Any()

        End Get

    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Credentials are not checked here, so a Nothing value only surfaces when a method opens its
    ''' connection, and Finalise then records it as an error.
    ''' </summary>
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

#End Region

#Region "Public Methods"

#Region "Get..."

    ''' <summary>
    ''' Returns the cached item object itself on a hit, so later callers receive the same instance
    ''' and the same MasterData table.
    ''' </summary>
    Public Function [Get](Optional DeliveryMethodID As Integer? = Nothing) As CacheItem

        ' This fresh item is returned unless the search finds a cached match; the load branch runs
        ' whenever the chosen item has no MasterData.
        Dim item As New CacheItem(DeliveryMethodID) With {.ProcName = "usp_GetDeliveryMethod",
                                                          .RootName = "DeliveryMethod",
                                                          .RootDisplayName = "DeliveryMethod"}
        ' Stays Nothing and is passed to every Finalise call below.
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' An entry whose expiry equals the current time counts as expired.
            For i As Integer = 1 To CacheItemList.Count
                ' The bound is read once, so the loop does Count passes; each pass takes one item
                ' and re-adds it only while unexpired. For example, with 3 entries of which 1 has
                ' expired, 2 remain. If TryTake fails, AndAlso skips the expiry check.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Entries with a later ExpiryDateTime are checked first, so among several matches the
            ' one expiring last is returned.
            For Each cacheItemToCheck In CacheItemList.OrderByDescending(Function(cacheItem) cacheItem.ExpiryDateTime)

                ' Truncated and complete entries are matched by the same exact-ID test, so a
                ' truncated entry is returned like any other.
                If cacheItemToCheck.IsMaxRows Then

                    If GeneralHelpers.ExactMatch(cacheItemToCheck.DeliveryMethodID, DeliveryMethodID) Then

                        item = cacheItemToCheck
                        Exit For

                    End If

                Else

                    If Not GeneralHelpers.ExactMatch(cacheItemToCheck.DeliveryMethodID, DeliveryMethodID) Then

                        Continue For

                    End If

                    item = cacheItemToCheck
                    Exit For

                End If


            Next

            If item.MasterData Is Nothing Then

                ' Clock ticks serve as the cache id, so two misses within one tick get the same id,
                ' and CacheExists still reports True for it.
                item.CacheItemID = Date.Now.Ticks
                ' All three settings come from DataLayer per procedure and are set only on a miss,
                ' so a cached item keeps the values it was loaded with.
                item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDeliveryMethod)
                item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDeliveryMethod)
                item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDeliveryMethod)

                Dim conn As New Framework.Connection

                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim masterTable As New DataTable

                ' Start time handed to every Finalise call for this load.
                Dim startTicks As Long = Date.Now.Ticks

                item.Parameters = item.SQLParameters

                Try

                    ' Shown only on a miss, while the outer Finally hides it on hits as well.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open becomes an exception that the general Catch records through
                    ' Finalise, so the caller gets an item rather than an error.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                        Throw New Exception(conn.ConnectionError)

                    End If

                    cmd = New SqlCommand With {.Connection = conn.Conn,
                                               .CommandType = CommandType.StoredProcedure,
                                               .CommandTimeout = item.QueryTimeout,
                                               .CommandText = item.ProcName}

                    cmd.Parameters.AddRange(item.SQLParameters.ToArray)

                    adapter.SelectCommand = cmd

                    ' BeginLoadData and EndLoadData bracket the Fill, suspending notifications and
                    ' constraint checks while rows are loaded.
                    masterTable.BeginLoadData()

                    adapter.Fill(masterTable)

                    masterTable.EndLoadData()

                    Dim rowCount As Integer = masterTable.Rows.Count
                    ' For example, with MaxRows 100, 150 rows set IsMaxRows and keep the first
                    ' 100; exactly 100 rows are kept whole and not flagged.
                    If rowCount > item.MaxRows Then

                        item.IsMaxRows = True

                        ' If MaxRows is zero or less and any rows came back, an empty table
                        ' with the same columns is kept.
                        masterTable = If(item.MaxRows > 0, masterTable.AsEnumerable.Take(item.MaxRows).CopyToDataTable, masterTable.Clone())

                    End If

                    item.MasterData = masterTable

                    ' Only a fully filled table reaches the cache, so a failed load leaves nothing
                    ' cached and the next call queries again.
                    CacheItemList.Add(item)

                    item.Finalise(webUserName, startTicks)

                Catch sqlEx As SqlException

                    item.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)

                Catch ex As Exception

                    item.Finalise(webUserName, startTicks, Nothing, ex)

                Finally

                    If Not conn Is Nothing Then

                        conn.CloseConn()

                    End If

                    ' Both disposals sit in Finally, so they also run after a failed open or Fill.
                    conn.Dispose()

                    adapter.Dispose()

                End Try

                ' Success as left by Finalise; on failure the item returns early, so the row-limit
                ' handler is not invoked.
                If Not item.Success Then Return item

            End If

            ' A cache hit keeps the flag from its original load, so the handler fires on every hit
            ' of a truncated entry too.
            If item.IsMaxRows Then

                RENNONOR.HandleDALIsMaxRows?.Invoke(item)

            End If

            Return item

        Finally

            ' Runs on every path, including an exception thrown outside the inner Try.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

#End Region

#Region "Save..."

#Region "Save"

    ''' <summary>
    ''' Returns a ProcResult whose ReturnValue is the ID the procedure writes back into
    ''' DeliveryMethodID.
    ''' </summary>
    Public Function Save(DeliveryCostTypeID As Integer?, DeliveryMethodID As Integer?, DeliveryMethodName As String, FlatCost As Decimal?, IsActive As Boolean, PackingCostUpTo12Item As Decimal?, PackingCostUpTo1Item As Decimal?, PackingCostUpTo3Item As Decimal?, PackingCostUpTo6Item As Decimal?, ShippingCostFirstBatch As Decimal?, ShippingCostSubsequentBatch As Decimal?) As ProcResult

        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            parameters.Add(ParameterHelper.CreateParameter("DeliveryCostTypeID", SqlDbType.Int, ParameterDirection.Input, DeliveryCostTypeID))
            ' InputOutput, so the value passed in is sent and the procedure's written value is
            ' read back after the call.
            parameters.Add(ParameterHelper.CreateParameter("DeliveryMethodID", SqlDbType.Int, ParameterDirection.InputOutput, DeliveryMethodID))
            parameters.Add(ParameterHelper.CreateParameter("DeliveryMethodName", SqlDbType.VarChar, ParameterDirection.Input, DeliveryMethodName))
            parameters.Add(ParameterHelper.CreateParameter("FlatCost", SqlDbType.Money, ParameterDirection.Input, FlatCost))
            parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            parameters.Add(ParameterHelper.CreateParameter("PackingCostUpTo12Item", SqlDbType.Money, ParameterDirection.Input, PackingCostUpTo12Item))
            parameters.Add(ParameterHelper.CreateParameter("PackingCostUpTo1Item", SqlDbType.Money, ParameterDirection.Input, PackingCostUpTo1Item))
            parameters.Add(ParameterHelper.CreateParameter("PackingCostUpTo3Item", SqlDbType.Money, ParameterDirection.Input, PackingCostUpTo3Item))
            parameters.Add(ParameterHelper.CreateParameter("PackingCostUpTo6Item", SqlDbType.Money, ParameterDirection.Input, PackingCostUpTo6Item))
            parameters.Add(ParameterHelper.CreateParameter("ShippingCostFirstBatch", SqlDbType.Money, ParameterDirection.Input, ShippingCostFirstBatch))
            parameters.Add(ParameterHelper.CreateParameter("ShippingCostSubsequentBatch", SqlDbType.Money, ParameterDirection.Input, ShippingCostSubsequentBatch))

            Dim result As New ProcResult With {.ProcName = "usp_SaveDeliveryMethod",
                                                .RootName = "DeliveryMethod",
                                                .Parameters = parameters,
                                                .ProcType = Constants.Enums.ProcType.SAVE}

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As New Framework.Connection

            Dim cmd As SqlCommand
            Dim startTicks As Long = DateTime.Now.Ticks

            Try

                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                    Throw New Exception(conn.ConnectionError)

                End If

                cmd = New SqlCommand With {.Connection = conn.Conn,
                                           .CommandType = CommandType.StoredProcedure,
                                           .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveDeliveryMethod),
                                           .CommandText = result.ProcName}

                cmd.Parameters.AddRange(parameters.ToArray)
                cmd.ExecuteNonQuery()

                ' A DBNull output becomes an error recorded through Finalise rather than a
                ' ReturnValue of Nothing.
                If cmd.Parameters("@DeliveryMethodID").Value Is DBNull.Value Then Throw New Exception("No value was returned for DeliveryMethodID")
                ' A boxed Integer unboxes directly to Integer?; any other type throws
                ' InvalidCastException, which the general Catch records.
                result.ReturnValue = DirectCast(cmd.Parameters("@DeliveryMethodID").Value, Integer?)

                result.Finalise(webUserName, startTicks)

            Catch sqlEx As SqlException

                result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)

            Catch ex As Exception

                result.Finalise(webUserName, startTicks, Nothing, ex)

            Finally

                ' In Finally, so the related cache is expired after both a successful and a failed
                ' save, once the inner Try is entered.
                CacheExpiry.ExpireSaveRelatedCache()

                If Not conn Is Nothing Then conn.CloseConn()
                conn.Dispose()

            End Try

            ' Returned on success and failure alike, so callers must read the result to learn the
            ' outcome.
            Return result

        Finally

            RENNONOR.HideDALHourGlass?.Invoke()


        End Try

    End Function

#End Region

#End Region

#Region "Delete..."

#Region "Delete"

    ''' <summary>
    ''' Runs the delete procedure with a single input ID; ReturnValue is never set.
    ''' </summary>
    Public Function Delete(DeliveryMethodID As Integer?) As ProcResult

        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            parameters.Add(ParameterHelper.CreateParameter("DeliveryMethodID", SqlDbType.Int, ParameterDirection.Input, DeliveryMethodID))

            Dim result As New ProcResult With {.ProcName = "usp_DeleteDeliveryMethod",
                                                .RootName = "DeliveryMethod",
                                                .Parameters = parameters,
                                                .ProcType = Constants.Enums.ProcType.DELETE}

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As New Framework.Connection

            Dim cmd As SqlCommand
            Dim startTicks As Long = DateTime.Now.Ticks

            Try

                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                    Throw New Exception(conn.ConnectionError)

                End If

                cmd = New SqlCommand With {.Connection = conn.Conn,
                                           .CommandType = CommandType.StoredProcedure,
                                           .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteDeliveryMethod),
                                           .CommandText = result.ProcName}

                cmd.Parameters.AddRange(parameters.ToArray)
                cmd.ExecuteNonQuery()

                result.Finalise(webUserName, startTicks)

            Catch sqlEx As SqlException

                result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)

            Catch ex As Exception

                result.Finalise(webUserName, startTicks, Nothing, ex)

            Finally

                ' Also in Finally, so delete-related cache expiry runs whether or not the
                ' procedure succeeded.
                CacheExpiry.ExpireDeleteRelatedCache()

                If Not conn Is Nothing Then conn.CloseConn()
                conn.Dispose()

            End Try

            Return result

        Finally

            ' Hides the hourglass even if building the parameter list threw before the inner Try.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

#End Region

#End Region

#End Region

End Class

End Namespace
