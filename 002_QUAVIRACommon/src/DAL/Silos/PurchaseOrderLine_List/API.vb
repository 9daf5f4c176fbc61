' Loads purchase-order lines for one optional PurchaseOrderID through
' usp_GetPurchaseOrderLine_List and keeps each loaded result in a list owned by the API instance.
' Get first drops expired entries and then looks for a cached item with a matching key. Only when
' no cached item is found does it read the timeout, expiry and row-limit settings, run the
' procedure, trim the table to MaxRows and add the new item to the cache. HideDALHourGlass is
' invoked on every exit from Get, while ShowDALHourGlass is only invoked before a database call.
Imports System.Data.SqlClient
Imports System.Data
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.PurchaseOrderLine_List
    Public Class API

        ''' <summary>
        ''' Shared by all calls on this instance; Get prunes it and adds to it, and CacheExists
        ''' searches it.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "PurchaseOrderLine_List"

        ''' <summary>
        ''' Supplies the Server, Database, UserName and Password that Get passes to OpenConn on
        ''' every database call.
        ''' </summary>
        Private ReadOnly _appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of the <see cref="T:PurchaseOrderLine_List.API" /> class.
        ''' </summary>
        Public Sub New(appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        ''' <summary>
        ''' Returns a cached or freshly loaded item for PurchaseOrderID, and Nothing is a valid key
        ''' here too; a failed load is returned with its Success False rather than thrown.
        ''' </summary>
        Public Function [Get](
                        Optional PurchaseOrderID As Integer? = Nothing
                        ) As CacheItem

            ' Built before the cache search so that it carries the requested key; it is replaced
            ' when a cached item matches.
            Dim outputItem As New CacheItem(PurchaseOrderID)
            outputItem.ProcName = "usp_GetPurchaseOrderLine_List"

            'If the field/column is the same as alias then it is probably a root
            outputItem.RootName = "PurchaseOrderLine_List"
            outputItem.RootDisplayName = "PurchaseOrderLine_List"
            ' Stays Nothing in this method and is only passed on to Finalise.
            Dim webUserName As String = Nothing
            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
            Try
                'remove old items
                For i As Integer = 1 To CacheItemList.Count
                    ' The loop runs once for each item counted at the start, taking one item per
                    ' pass and adding it back only if its ExpiryDateTime is still in the future;
                    ' with three items of which one has expired, two are put back.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'return the first in the list?
                For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    ' Items are tried latest expiry first, and in this file both branches accept
                    ' an item only when ExactMatch holds for PurchaseOrderID, so the IsMaxRows
                    ' split does not change which item is chosen.
                    If item.IsMaxRows Then
                        If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.PurchaseOrderID, PurchaseOrderID) Then
                            outputItem = item
                            Exit For
                        End If
                    Else
                        If Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.PurchaseOrderID, PurchaseOrderID) Then
                            Continue For
                        End If

                        outputItem = item
                        Exit For
                    End If
                Next

                ' Items added by this method always get MasterData before they are cached, so this
                ' branch runs when the search found nothing.
                If outputItem.MasterData Is Nothing Then
                    ' The current tick count becomes the item's ID, which is the value that
                    ' CacheExists looks up.
                    outputItem.CacheItemID = DateTime.Now.Ticks
                    outputItem.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_List)
                    outputItem.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_List)
                    outputItem.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_List)

                    Dim conn As New QUAVIRA.Common.DAL.Framework.Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim MasterData As New DataTable
                    Dim startTicks As Long = DateTime.Now.Ticks
                    ' SQLParameters builds a new list on each read, so the command below gets its
                    ' own list rather than the one stored in Parameters.
                    outputItem.Parameters = outputItem.SQLParameters
                    Try
                        QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()


                        ' A failed open throws with ConnectionError, which the general Catch below
                        ' records through Finalise.
                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            cmd = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = outputItem.QueryTimeout, .CommandText = outputItem.ProcName}
                            cmd.Parameters.AddRange(outputItem.SQLParameters.ToArray)
                            adapter.SelectCommand = cmd


                            ' BeginLoadData suspends notifications, index upkeep and constraint
                            ' checks while Fill adds the rows.
                            MasterData.BeginLoadData()
                            adapter.Fill(MasterData)
                            MasterData.EndLoadData()
                            Dim RowCount As Integer = MasterData.Rows.Count
                            ' With MaxRows 500 and 620 rows returned, IsMaxRows becomes True and
                            ' the first 500 rows are kept; when MaxRows is 0 or less, Clone keeps
                            ' only the columns, because CopyToDataTable throws on an empty
                            ' sequence.
                            If RowCount > outputItem.MaxRows Then
                                outputItem.IsMaxRows = True
                                MasterData = If(outputItem.MaxRows > 0, MasterData.AsEnumerable().Take(outputItem.MaxRows).CopyToDataTable(), MasterData.Clone())
                            End If
                            outputItem.MasterData = MasterData
                            ' The item is cached before Finalise runs, so later calls can find it
                            ' as soon as it holds MasterData.
                            CacheItemList.Add(outputItem)
                            outputItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                        Else
                            Throw (New System.Exception(conn.ConnectionError))
                        End If

                    Catch ex As SqlException
                        ' SqlException is caught before System.Exception because it derives from
                        ' it, and each kind goes to a different argument of Finalise.
                        outputItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)

                    Catch ex As System.Exception
                        outputItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' This early return skips HandleDALIsMaxRows, but the outer Finally still
                    ' hides the hourglass.
                    If outputItem.Success = False Then Return outputItem
                End If

                ' Runs for a truncated item whether it was loaded just now or found in the cache.
                If outputItem.IsMaxRows Then
                    QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(outputItem)
                End If

            Finally
                QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

            Return outputItem
        End Function
    End Class
End Namespace
