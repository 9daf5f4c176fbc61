' Runs the purchase-order line search procedure with optional search text and optional purchase
' order, line and supplier IDs, and caches each result table in a list owned by the API instance.
' Get prunes expired entries and reuses a cached item whose filters cover the request. On a miss
' it loads from the database, trims the table to MaxRows and caches the new item. Each successful
' path returns what ApplyLinq gives for the three ID filters, while a failed load returns the item
' early with its Success False.
Imports QUAVIRA.Common.DAL.Framework
Imports System.Data.SqlClient
Imports System.Data
Imports System.Collections.Concurrent

Namespace DAL.Silos.PurchaseOrderLine_Search
    Public Class API

        ''' <summary>
        ''' Shared by all calls on this instance; Get removes expired items from it and adds new
        ''' loads to it.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "PurchaseOrderLine_Search"

        Private ReadOnly _appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of the <see cref="T:PurchaseOrderLine_Search.API" /> class.
        ''' </summary>
        Public Sub New(appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        ''' <summary>
        ''' Any argument left as Nothing takes part in the cache matching as well as in the
        ''' procedure parameters.
        ''' </summary>
        Public Function [Get](
                        Optional DBSearchText As String = Nothing,
                        Optional PurchaseOrderID As Integer? = Nothing,
                        Optional PurchaseOrderLineID As Integer? = Nothing,
                        Optional SupplierID As Integer? = Nothing
                        ) As CacheItem

            ' Keeps the requested filters, so a fresh load queries with exactly these values.
            Dim outputItem As New CacheItem(DBSearchText, PurchaseOrderID, PurchaseOrderLineID, SupplierID)
            outputItem.ProcName = "usp_GetPurchaseOrderLine_Search"

            'If the field/column is the same as alias then it is probably a root
            outputItem.RootName = "PurchaseOrderLine_Search"
            outputItem.RootDisplayName = "PurchaseOrderLine_Search"
            Dim webUserName As String = Nothing
            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
            Try
                'remove old items
                For i As Integer = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' Runs once for each item counted at the start and adds an item back only when
                    ' its ExpiryDateTime is later than now.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'return the first in the list?
                For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    ' A truncated table may lack rows for other filter sets, so a truncated item
                    ' is reused only when all four values match exactly.
                    If item.IsMaxRows Then
                        If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) AndAlso
                            QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.PurchaseOrderID, PurchaseOrderID) AndAlso
                            QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.PurchaseOrderLineID, PurchaseOrderLineID) AndAlso
                            QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) Then
                            outputItem = item
                            Exit For
                        End If
                    Else
                        ' The search text must be equal even for a full result, because ApplyLinq
                        ' below is not given DBSearchText.
                        If item.DBSearchText <> DBSearchText Then
                            Continue For
                        End If
                        ' A cached item with no PurchaseOrderID was loaded without that filter, so
                        ' it is accepted whatever order ID is requested; the two checks below
                        ' treat line and supplier IDs the same way.
                        If item.PurchaseOrderID IsNot Nothing AndAlso Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.PurchaseOrderID, PurchaseOrderID) Then
                            Continue For
                        End If
                        If item.PurchaseOrderLineID IsNot Nothing AndAlso Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.PurchaseOrderLineID, PurchaseOrderLineID) Then
                            Continue For
                        End If
                        If item.SupplierID IsNot Nothing AndAlso Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) Then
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
                    outputItem.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_Search)
                    outputItem.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_Search)
                    outputItem.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrderLine_Search)

                    Dim conn As New QUAVIRA.Common.DAL.Framework.Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim MasterData As New DataTable
                    Dim startTicks As Long = DateTime.Now.Ticks
                    ' SQLParameters builds a new list on each read, so the command gets a separate
                    ' list from the one kept in Parameters.
                    outputItem.Parameters = outputItem.SQLParameters
                    Try
                        QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()


                        ' A failed open throws with ConnectionError, which the general Catch
                        ' records through Finalise.
                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            cmd = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = outputItem.QueryTimeout, .CommandText = outputItem.ProcName}
                            cmd.Parameters.AddRange(outputItem.SQLParameters.ToArray)
                            adapter.SelectCommand = cmd


                            MasterData.BeginLoadData()
                            adapter.Fill(MasterData)
                            MasterData.EndLoadData()
                            Dim RowCount As Integer = MasterData.Rows.Count
                            ' With MaxRows 200 and 350 rows returned, IsMaxRows becomes True and
                            ' 200 rows are kept; when MaxRows is 0 or less, Clone leaves an empty
                            ' table with the same columns, because CopyToDataTable throws on no
                            ' rows.
                            If RowCount > outputItem.MaxRows Then
                                outputItem.IsMaxRows = True
                                MasterData = If(outputItem.MaxRows > 0, MasterData.AsEnumerable().Take(outputItem.MaxRows).CopyToDataTable(), MasterData.Clone())
                            End If
                            outputItem.MasterData = MasterData
                            ' Cached before Finalise runs, so the item can be found by later calls
                            ' even while it is still being finalised.
                            CacheItemList.Add(outputItem)
                            outputItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                        Else
                            Throw (New System.Exception(conn.ConnectionError))
                        End If

                    Catch ex As SqlException
                        ' SqlException must be caught before System.Exception, which it derives
                        ' from, because each kind goes to a different Finalise argument.
                        outputItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)

                    Catch ex As System.Exception
                        outputItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try
                    ' Returning here skips both HandleDALIsMaxRows and ApplyLinq.
                    If outputItem.Success = False Then Return outputItem
                End If

                If outputItem.IsMaxRows Then
                    QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(outputItem)
                End If
                ' Whether the item is cached or new, it goes through ApplyLinq with the three ID
                ' filters; the search text was already matched during the cache search.
                Return outputItem.ApplyLinq(PurchaseOrderID, PurchaseOrderLineID,
                                     SupplierID)

            Finally
                ' Also runs after the Return inside the Try, so the hourglass is hidden on every
                ' exit.
                QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class
End Namespace
