' Fetches the delivery order lines for an optional purchase order ID through a stored procedure.
' Each result set is kept in an in-memory list, so repeat requests with the same ID are answered
' without a query. Get first drops expired entries, then looks for an entry whose ID matches
' exactly. Only on a miss does it open a connection, fill a table, trim it to the configured row
' limit and add it to the list. The list is shared by all calls on one instance and is cleared
' from outside through RENNONOR.DataLayer.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.DeliveryOrderLine_List
''' -----------------------------------------------------------------------------------------------------------
''' Project	 : QUAVIRA.Common.DAL.Silos.DeliveryOrderLine_List
''' Class	 : API
''' -----------------------------------------------------------------------------------------------------------
''' <summary>
''' The Datalayer Interface class for DeliveryOrderLine_List
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' BlockingCollection allows entries to be added and taken from more than one thread. The
    ''' CacheExpiry classes clear this list through RENNONOR.DataLayer.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)()
    Friend Property CacheName As String = "DeliveryOrderLine_List"

    ''' <summary>
    ''' Declared Default, so an instance can be indexed directly, as api(id), to test for a cached
    ''' item.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

    Public Function [Get](Optional ByVal PurchaseOrderID As Integer? = Nothing _
        ) As QUAVIRA.Common.DAL.Silos.DeliveryOrderLine_List.CacheItem

        ' Starts as a fresh entry with no MasterData and is replaced by a cached entry on a hit. A
        ' null MasterData further down is what marks a miss.
        Dim l_CacheItem As New QUAVIRA.Common.DAL.Silos.DeliveryOrderLine_List.CacheItem(PurchaseOrderID)
        l_CacheItem.ProcName = "usp_GetDeliveryOrderLine_List"
        l_CacheItem.RootName = "DeliveryOrderLine_List"
        l_CacheItem.RootDisplayName = "DeliveryOrderLine_List"

        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            Dim l_LiveItems As New BlockingCollection(Of CacheItem)()
            ' DateTime.Compare above zero keeps only the items whose expiry is still later than
            ' now, so an item that expires at exactly this moment is dropped. The filtered copy
            ' then replaces the whole list.
            For Each item In (From i In Me.CacheItemList Where DateTime.Compare(i.ExpiryDateTime, DateTime.Now) > 0)
                l_LiveItems.Add(item)
            Next
            Me.CacheItemList = l_LiveItems

            '   By Fieldname parameters
            '   Check all Cache entries until we find a match, or have searched all entries.
            For Each item In (From i In Me.CacheItemList Order By i.ExpiryDateTime Descending)

                ' Both branches apply the same exact PurchaseOrderID test, so a truncated entry is
                ' reused just like a complete one.
                If item.IsMaxRows Then

                    If GeneralHelpers.ExactMatch(item.PurchaseOrderID, PurchaseOrderID) Then
                        l_CacheItem = item
                        Exit For
                    End If

                Else

                    '   Do we have a match
                    If Not GeneralHelpers.ExactMatch(item.PurchaseOrderID, PurchaseOrderID) Then
                        Continue For
                    End If

                    l_CacheItem = item
                    Exit For

                End If

            Next

            If l_CacheItem.MasterData Is Nothing Then

                ' Clock ticks give the new item the ID that CacheExists looks up later.
                l_CacheItem.CacheItemID = DateTime.Now.Ticks
                l_CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDeliveryOrderLine_List)
                l_CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDeliveryOrderLine_List)
                l_CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDeliveryOrderLine_List)

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim dt As New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks     'We use this to get namingy consistent Event Logging time entries

                l_CacheItem.Parameters = l_CacheItem.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlCommand()

                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = l_CacheItem.QueryTimeout
                    cmd.CommandText = l_CacheItem.ProcName
                    ' SQLParameters builds a new list on each read, so the command gets its own
                    ' list rather than the one stored in Parameters above.
                    cmd.Parameters.AddRange(l_CacheItem.SQLParameters.ToArray)

                    adapter.SelectCommand = cmd

                    dt.BeginLoadData()

                    adapter.Fill(dt)
                    dt.EndLoadData()

                    Dim l_RecordCount As Integer = dt.Rows.Count

                    ' For example, with MaxRows 500 and 750 rows returned, IsMaxRows is set and
                    ' the first 500 rows are kept. With MaxRows 0, Clone keeps the columns but no
                    ' rows, because CopyToDataTable cannot be used on an empty row set.
                    If l_CacheItem.MaxRows.HasValue AndAlso l_RecordCount > l_CacheItem.MaxRows Then
                        l_CacheItem.IsMaxRows = True
                        dt = If(l_CacheItem.MaxRows > 0, dt.AsEnumerable.Take(l_CacheItem.MaxRows).CopyToDataTable, dt.Clone())
                    End If

                    l_CacheItem.MasterData = dt
                    ' The item joins the cache only after a successful fill, so a failing query
                    ' leaves nothing cached and the next call tries again.
                    CacheItemList.Add(l_CacheItem)

                    l_CacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException
                    ' Errors are passed to Finalise, with the SQL error and the general error in
                    ' separate argument slots, and are not rethrown here.
                    l_CacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    l_CacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                If Not l_CacheItem.Success Then
                    Return l_CacheItem
                End If

            End If

            If l_CacheItem.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(l_CacheItem)
            End If

            Return l_CacheItem

        Finally
            ' Runs on every exit from Get, including cache hits and early returns. The
            ' null-conditional calls mean that no hook has to be set.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
