' Reads purchase order lines through a stored procedure and keeps each fetched table in an
' in-memory cache that every call on this API instance shares. Get first purges expired entries,
' then looks for a cached item whose key exactly matches the requested ID, checking the latest
' expiry first. Only on a miss does it query the database, trim the rows to the configured limit
' and add the new item to the cache. The connection credentials held here are also used by the
' Save and Delete methods of the partial class.
Namespace DAL.Silos.PurchaseOrderLine

Partial Public Class API

#Region " Cache Properties "

    ''' <summary>
    ''' A thread-safe collection shared by every call on this instance. Entries are removed only by
    ''' the purge step in Get.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "PurchaseOrderLine"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True. IDs are
    ''' the DateTime.Now ticks taken at fetch time.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Set once in the constructor and used by Get, Save and Delete to open each connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Stored Procedure Methods "

    ''' <summary> Retrieve Purchase Order Line(s) </summary>
    ''' <remarks>
    ''' </remarks>
    Public Function [Get](Optional PurchaseOrderLineID As Integer? = Nothing) As CacheItem

        ' create cache item
        Dim CacheItem = New CacheItem(PurchaseOrderLineID)

        ' define procedure
        CacheItem.ProcName = "usp_GetPurchaseOrderLine"
        CacheItem.RootName = "PurchaseOrderLine"
        CacheItem.RootDisplayName = "PurchaseOrderLine"

        ' define webUserName
        Dim webUserName As String = Nothing

        QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' delete expired data
            Dim purgeTime As DateTime = DateTime.Now
            ' The Any check means the collection is drained only when something has actually
            ' expired. For example, with items expiring at 10:00 and 10:05 and a purge time of
            ' 10:02, both items are taken out and only the 10:05 item is added back. An item whose
            ' expiry equals purgeTime is dropped.
            If CacheItemList.Any(Function(ci) ci.ExpiryDateTime <= purgeTime) Then
                Dim liveItems As New List(Of CacheItem)
                Dim taken As CacheItem = Nothing
                ' BlockingCollection cannot remove a chosen item, so expired entries are removed
                ' by taking every item out and adding back only the live ones.
                While CacheItemList.TryTake(taken)
                    If taken.ExpiryDateTime > purgeTime Then liveItems.Add(taken)
                End While
                For Each liveItem As CacheItem In liveItems
                    CacheItemList.Add(liveItem)
                Next
            End If

            ' check for cached data
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

                If item.IsMaxRows Then
                    If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.PurchaseOrderLineID, PurchaseOrderLineID) Then
                        CacheItem = item
                        Exit For
                    End If
                Else
                    If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.PurchaseOrderLineID, PurchaseOrderLineID) Then
                        CacheItem = item
                        Exit For
                    End If
                End If

            Next

            ' check for no existing data
            If CacheItem.MasterData Is Nothing Then

                ' set attributes
                CacheItem.CacheItemID = DateTime.Now.Ticks
                CacheItem.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine)
                CacheItem.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine)
                CacheItem.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine)

                ' define infrastructure
                Dim conn As New Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter
                Dim data As New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks

                CacheItem.Parameters = CacheItem.SQLParameters

                Try

                    ' show hour glass
                    QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                    ' open database connection
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    ' create stored procedure command
                    cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = CacheItem.QueryTimeout, .CommandText = CacheItem.ProcName}

                    ' add parameters
                    cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)

                    ' execute query
                    adapter.SelectCommand = cmd
                    ' BeginLoadData suspends notifications, index upkeep and constraint checks
                    ' while Fill adds rows; EndLoadData turns them back on.
                    data.BeginLoadData()
                    adapter.Fill(data)
                    data.EndLoadData()

                    ' handle IsMaxRows
                    If data.Rows.Count > CacheItem.MaxRows Then
                        CacheItem.IsMaxRows = True
                        data = If(CacheItem.MaxRows > 0, data.AsEnumerable().Take(CacheItem.MaxRows).CopyToDataTable, data.Clone())
                    End If

                    ' set data
                    CacheItem.MasterData = data

                    ' add to cache
                    CacheItemList.Add(CacheItem)

                    ' finalise cache item
                    CacheItem.Finalise(webUserName, startTicks)

                Catch SqlEx As SqlClient.SqlException
                    ' finalise cache item
                    CacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, SqlEx)
                Catch ex As Exception
                    ' finalise cache item
                    CacheItem.Finalise(webUserName, startTicks, Nothing, ex)
                Finally
                    ' close connection
                    If Not conn Is Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' A failed fetch is returned at once and skips the IsMaxRows callback; the outer
                ' Finally still hides the hourglass.
                If Not CacheItem.Success Then Return CacheItem

            End If

            ' handle IsMaxRows
            If CacheItem.IsMaxRows Then QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)

            ' return result
            Return CacheItem

        Finally

            ' hide hour glass
            QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

#End Region

End Class

End Namespace
