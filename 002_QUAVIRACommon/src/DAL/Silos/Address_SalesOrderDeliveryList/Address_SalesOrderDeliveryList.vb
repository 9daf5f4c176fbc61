' Reads the list of delivery addresses for one SalesOrderID through a stored procedure and caches
' each result on the API instance. Get first rebuilds the cache without expired entries, then
' reuses the first live entry whose SalesOrderID matches. On a miss it loads the timeout, expiry
' and row-limit settings, fills a table from the procedure, caps its rows and adds the item to
' CacheItemList. CacheItem turns its key into the procedure's single parameter.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Address_SalesOrderDeliveryList
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        ''' <summary>
        ''' Shared by all Get calls. The property can be reassigned, and Get swaps in a new
        ''' collection when entries expire.
        ''' </summary>
        Friend Property CacheItemList() As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName() As String = "Address_SalesOrderDeliveryList"
        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Dim controlCount = (From item In CacheItemList
                                    Where item.CacheItemID = id).Count
                Return controlCount > 0
            End Get
        End Property


        ''' <summary>
        ''' A cache hit skips the database entirely. A miss runs the procedure once and stores the
        ''' result for later calls with the same SalesOrderID.
        ''' </summary>
        Public Function [Get](Optional ByVal SalesOrderID As Integer? = Nothing) As CacheItem
            Dim ret As CacheItem = New CacheItem(SalesOrderID)
            ret.ProcName = "usp_GetAddress_SalesOrderDeliveryList"
            ret.RootName = "Address_SalesOrderDeliveryList"
            ret.RootDisplayName = "Address_SalesOrderDeliveryList"
            Dim webUserName As String = Nothing
            RENNONOR.LastActivityDateTime = Now()
            Try
                Dim liveItems = (From ci In CacheItemList
                                 Where ci.ExpiryDateTime > (Now)).ToList()
                ' When anything has expired, the collection is replaced by a new one seeded in
                ' order with the live items. For example, four items with one expired give a new
                ' collection of three. If nothing has expired, the existing collection is kept,
                ' and code holding the old collection object still sees the old contents.
                If liveItems.Count < CacheItemList.Count Then CacheItemList = New BlockingCollection(Of CacheItem)(New ConcurrentQueue(Of CacheItem)(liveItems))
                ' Checks the item that expires last first, so that item wins among duplicates.
                For Each item In (From ci In CacheItemList
                                  Order By ci.ExpiryDateTime Descending)
                    If item.IsMaxRows Then
                        If ExactMatch(item.SalesOrderID, SalesOrderID) Then
                            ret = item : Exit For
                        End If
                    Else
                        If ExactMatch(item.SalesOrderID, SalesOrderID) Then
                            ret = item : Exit For
                        End If
                    End If
                Next
                ' Only an unmatched request still has no MasterData, so only misses query the
                ' database.
                If ret.MasterData Is Nothing Then
                    ' Tick timestamp used as the ID that CacheExists looks up.
                    ret.CacheItemID = Now.Ticks
                    ret.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAddress_SalesOrderDeliveryList)
                    ret.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAddress_SalesOrderDeliveryList)
                    ret.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAddress_SalesOrderDeliveryList)
                    Dim Conn As New Connection()
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim DT As New DataTable
                    Dim startTicks As Long = Now.Ticks
                    ' SQLParameters creates a new list on each read, so the command receives a
                    ' different list from the one kept in Parameters.
                    ret.Parameters = ret.SQLParameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(Conn.ConnectionError)
                        End If
                        cmd = New SqlCommand With {
                            .Connection = Conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = ret.QueryTimeout,
                            .CommandText = ret.ProcName
                        }
                        cmd.Parameters.AddRange(ret.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd
                        DT.BeginLoadData()
                        adapter.Fill(DT)
                        DT.EndLoadData()

                        Dim v = DT.Rows.Count
                        ' For example, 120 rows with MaxRows 100 keeps the first 100 and sets
                        ' IsMaxRows. With MaxRows 0, any rows give an empty clone that keeps the
                        ' columns. A table with exactly MaxRows rows is left whole and unflagged.
                        If v > ret.MaxRows Then
                            ret.IsMaxRows = True
                            DT = If(ret.MaxRows > 0, DT.AsEnumerable.Take(ret.MaxRows).CopyToDataTable, DT.Clone())
                        End If
                        ret.MasterData = DT
                        ' Added only after a successful Fill, so failed reads never enter the
                        ' cache.
                        CacheItemList.Add(ret)
                        ret.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlException
                        ' SqlExceptions take a different argument slot of Finalise than other
                        ' exceptions.
                        ret.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        ret.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        Conn?.CloseConn()
                        Conn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' Failures return before the max-rows handler runs.
                    If Not ret.Success Then Return ret
                End If
                ' Runs for cache hits as well as fresh reads whenever the stored table was capped.
                If ret.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ret)
                Return ret
            Finally
                ' Hides the hourglass on every exit path, hit or miss.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits QUAVIRA.Common.DAL.Framework.CacheItem
        Public Property SalesOrderID As Integer?

        ''' <summary>
        ''' Rebuilt on every read from the current SalesOrderID.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Returns a new list holding the same parameters that SQLParameters builds.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Sets the cache key that Get compares with ExactMatch.
        ''' </summary>
        Public Sub New(ByVal SalesOrderID As Integer?)
            Me.New()
            Me.SalesOrderID = SalesOrderID
        End Sub
    End Class

End Namespace
