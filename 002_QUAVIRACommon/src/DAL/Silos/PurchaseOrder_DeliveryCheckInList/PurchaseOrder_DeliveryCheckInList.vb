Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.PurchaseOrder_DeliveryCheckInList

    ''' <summary>
    ''' Retrieves the supplier purchase orders to be check-in into stock
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' The credentials of the application database
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

#Region " Local Cache Handling "

        ''' <summary>
        ''' The application's local cache
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        ''' <summary>
        ''' Used to identify this silo in the log file
        ''' </summary>
        Friend Property CacheName As String = "PurchaseOrder_DeliveryCheckInList"

        ''' <summary>
        ''' Returns True if the specified cache item exists
        ''' </summary>
        ''' <param name="id">The cache item identifier</param>
        ''' <returns>True if the specified cache item exists; otherwise False</returns>
        Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Any()
            End Get
        End Property

#End Region

#Region " Init "

        ''' <summary>
        ''' Creates a new DAL API
        ''' </summary>
        ''' <param name="appDbCredentials">The credentials of the application database</param>
        Public Sub New(ByVal appDbCredentials As AppDBCredentials)

            ' Kept for the life of the instance and used for every database read made by Get.
            _appDbCredentials = appDbCredentials

        End Sub ' New

#End Region

#Region " Get "

        ''' <summary>
        ''' Retrieves items for the purchase orders check in list
        ''' </summary>
        ''' <returns>
        ''' The requested data
        ''' </returns>
        Public Function [Get](Optional DeliveryFromDate? As Date = Nothing, Optional DeliveryToDate? As Date = Nothing, Optional DeliveryLocationID? As Integer = Nothing, Optional PurchaseOrderNo? As Integer = Nothing, Optional SupplierID? As Integer = Nothing) As CacheItem

            ' Carries the requested filters; it is returned as the result unless a cached item is
            ' picked below.
            Dim newCacheItem As New CacheItem(DeliveryFromDate, DeliveryToDate, DeliveryLocationID, PurchaseOrderNo, SupplierID)
            newCacheItem.ProcName = "usp_GetPurchaseOrder_DeliveryCheckInList"
            newCacheItem.RootName = "PurchaseOrder_DeliveryCheckInList"
            newCacheItem.RootDisplayName = "PurchaseOrder_DeliveryCheckInList"

            ' No web user name is passed to Finalise for this silo.
            Const webUserName As String = Nothing

            ' Recorded on every call, including calls answered from the cache.
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                ' Remove expired items
                Dim toDrop As CacheItem = Nothing
                For i As Integer = 1 To CacheItemList.Count
                    If CacheItemList.TryTake(toDrop) AndAlso toDrop.ExpiryDateTime > Date.Now Then CacheItemList.Add(toDrop)
                Next

                ' Get the requested item from the local cache, if present, otherwise from the database
                For Each item In (From item1 In CacheItemList Order By item1.ExpiryDateTime Descending)
                    ' Is this cached item a maxed result ?
                    If item.IsMaxRows Then
                        ' Yes

                        ' Is this the result we are looking for
                        If GeneralHelpers.ExactMatch(item.DeliveryFromDate, DeliveryFromDate) AndAlso
                            GeneralHelpers.ExactMatch(item.DeliveryToDate, DeliveryToDate) AndAlso
                            GeneralHelpers.ExactMatch(item.DeliveryLocationID, DeliveryLocationID) AndAlso
                            GeneralHelpers.ExactMatch(item.PurchaseOrderNo, PurchaseOrderNo) AndAlso
                            GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) Then
                            ' Yes

                            ' Pick it
                            newCacheItem = item
                            ' A truncated result holds only part of its rows, so it can serve only
                            ' the exact same five filters. Items are scanned latest expiry first,
                            ' so the first match is the freshest.
                            Exit For
                        End If
                    Else
                        ' No, not a maxed result

                        ' Is the filter for DeliveryFromDate the same ?
                        If Not GeneralHelpers.ExactMatch(item.DeliveryFromDate, DeliveryFromDate) Then
                            ' No, skip
                            Continue For
                        End If

                        ' Is the filter for DeliveryToDate the same ?
                        If Not GeneralHelpers.ExactMatch(item.DeliveryToDate, DeliveryToDate) Then
                            ' No, skip
                            Continue For
                        End If

                        ' Is the filter for DeliveryLocationID the same, if it was set ?
                        If item.DeliveryLocationID IsNot Nothing AndAlso
                            Not GeneralHelpers.ExactMatch(item.DeliveryLocationID, DeliveryLocationID) Then
                            ' No, skip
                            Continue For
                        End If

                        ' Is the filter for PurchaseOrderNo the same, if it was set ?
                        If item.PurchaseOrderNo IsNot Nothing AndAlso
                            Not GeneralHelpers.ExactMatch(item.PurchaseOrderNo, PurchaseOrderNo) Then
                            ' No, skip
                            Continue For
                        End If

                        ' Is the filter for SupplierID the same, if it was set ?
                        If item.SupplierID IsNot Nothing AndAlso
                            Not GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) Then
                            ' No, skip
                            Continue For
                        End If

                        ' Pick it
                        newCacheItem = item
                        ' Both dates must match exactly. A cached item with no location, order or
                        ' supplier filter holds the full set for its dates, so it can serve a
                        ' narrower request. ApplyLinq does the narrowing on return.
                        Exit For
                    End If
                Next

                ' Items enter the cache only after MasterData is set, so Nothing here means no
                ' cached item was picked.
                If newCacheItem.MasterData Is Nothing Then
                    ' Have not picked an item, we need to read from the database 

                    newCacheItem.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, expiry and row limit are read on each database call, all using the
                    ' same key.
                    newCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetPurchaseOrder_DeliveryCheckInList)
                    newCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetPurchaseOrder_DeliveryCheckInList)
                    newCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetPurchaseOrder_DeliveryCheckInList)

                    ' Get the requested data from the database
                    Using conn As New Connection
                        Dim cmd As SqlCommand
                        Dim adapter As New SqlDataAdapter
                        Dim dt As New DataTable
                        ' Taken before the connection opens, so the interval given to Finalise
                        ' includes connecting as well as the query.
                        Dim startTicks As Int64 = DateTime.Now.Ticks
                        newCacheItem.Parameters = newCacheItem.SQLParameters

                        Try
                            RENNONOR.ShowDALHourGlass?.Invoke()
                            ' A failed open is turned into an exception so that the catch below
                            ' records it, rather than letting it leave Get.
                            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                            cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = newCacheItem.QueryTimeout, .CommandText = newCacheItem.ProcName}
                            cmd.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)
                            adapter.SelectCommand = cmd
                            ' Suspends index maintenance and constraint checks during Fill.
                            ' EndLoadData re-checks them and can throw, which the general catch
                            ' records.
                            dt.BeginLoadData()
                            adapter.Fill(dt)
                            dt.EndLoadData()

                            ' Have we hit the maximum set ?
                            Dim rowCount As Int32 = dt.Rows.Count
                            ' For example, with MaxRows 500 a read of 620 rows keeps the first 500
                            ' and flags the item; exactly 500 rows is not flagged. A MaxRows of
                            ' Nothing makes this test False, so nothing is trimmed. With MaxRows
                            ' 0, any rows leave an empty table with the same columns.
                            If rowCount > newCacheItem.MaxRows Then
                                ' Yes

                                ' Take only the maximum amount
                                newCacheItem.IsMaxRows = True

                                ' Trim the data table down to the max length
                                dt = If(newCacheItem.MaxRows.Value > 0, dt.AsEnumerable.Take(newCacheItem.MaxRows.Value).CopyToDataTable, dt.Clone())

                            End If

                            newCacheItem.MasterData = dt

                            ' Add the item to the cache
                            CacheItemList.Add(newCacheItem)

                            ' Reached only after a successful fill, so failed reads are never
                            ' added to the cache.
                            newCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                        Catch ex As SqlException
                            ' SQL errors go to Finalise in a different argument position from
                            ' other errors.
                            newCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                        Catch ex As Exception
                            newCacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                        Finally
                            ' Runs whether or not the fill succeeded.
                            conn.CloseConn()
                            adapter.Dispose()
                        End Try


                        ' A failed read returns the unfiltered item straight away, skipping the
                        ' max-rows callback and ApplyLinq.
                        If Not newCacheItem.Success Then Return newCacheItem

                    End Using

                End If

                ' Also fires for a truncated item taken from the cache, so the handler runs on
                ' every such call.
                If newCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(newCacheItem)

                ' Apply Linq
                Return newCacheItem.ApplyLinq(DeliveryLocationID, PurchaseOrderNo, SupplierID)

            Finally
                ' Runs on every call, including cache hits where ShowDALHourGlass was never
                ' invoked. Without a handler nothing happens.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

    End Class ' API

    ''' <summary>
    ''' Has no members. Cache expiry for purchase order confirmation is in the PurchaseOrder_Confirm
    ''' namespace.
    ''' </summary>
    Public Class CacheExpiry

    End Class

End Namespace
