' Reads bonded stock purchase details from a stored procedure and keeps each result in an
' in-memory cache keyed by location and purchase order line. API.Get drops expired entries, looks
' for a cached result that covers the request, and queries the database only when none does. It
' always returns a copy built by CacheItem.ApplyLinq. An entry cached with no location holds every
' location's rows, so later single-location requests reuse it and are narrowed in memory, while
' results over the row limit are truncated, flagged and reused only for exact matches.
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BondedStockPurchaseDetails

    Public Class API

        ''' <summary>
        ''' Server, database and login used to open a new connection on every cache miss.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Shared by all calls on this instance. Entries enter it only after MasterData is set,
        ''' which Get relies on when it tests MasterData to tell a hit from a miss.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of BondedStockPurchaseDetails.CacheItem)
        Friend Property CacheName As String = "BondedStockPurchaseDetails"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Function [Get](Optional LocationID As Integer? = Nothing, Optional PurchaseOrderLineID As Integer? = Nothing) As BondedStockPurchaseDetails.CacheItem

            ' Starts as a fresh item with no MasterData and is replaced only by a cache match, so
            ' MasterData Is Nothing below means no match was found.
            Dim cacheItem As New BondedStockPurchaseDetails.CacheItem(LocationID, PurchaseOrderLineID)
            cacheItem.ProcName = "usp_GetBondedStockPurchaseDetails"
            cacheItem.RootName = "BondedStockPurchaseDetails"
            cacheItem.RootDisplayName = "BondedStockPurchaseDetails"

            Dim webUserName As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try

                'Remove anything which has expired first
                For i As Integer = 1 To CacheItemList.Count
                    ' Count is read once, and each pass takes one item and re-adds it only if its
                    ' expiry is still ahead, so items present at the start are checked and the
                    ' expired ones are dropped.
                    Dim taken As BondedStockPurchaseDetails.CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' Latest-expiring entries are tried first, so when several match, the freshest one
                ' is used.
                For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)

                    ' A truncated entry is reused only when both IDs match, since its rows are
                    ' incomplete and narrowing them by location could miss rows that were cut.
                    If item.IsMaxRows Then
                        'Always cache 'isMaxRows' results so it is known in DAL.Get_* that data is not complete
                        If GeneralHelpers.ExactMatch(item.LocationID, LocationID) AndAlso
                            GeneralHelpers.ExactMatch(item.PurchaseOrderLineID, PurchaseOrderLineID) Then

                            cacheItem = item
                            Exit For
                        End If
                    Else
                        ' An entry cached with no location holds all locations and passes this
                        ' check for any requested one. For example, an entry for (Nothing, 5) can
                        ' serve a request for (3, 5), and ApplyLinq then keeps only location 3.
                        If item.LocationID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.LocationID, LocationID) Then
                            Continue For
                        End If
                        If Not GeneralHelpers.ExactMatch(item.PurchaseOrderLineID, PurchaseOrderLineID) Then
                            Continue For
                        End If

                        cacheItem = item
                        Exit For
                    End If

                Next

                If cacheItem.MasterData Is Nothing Then

                    ' The ID is the current time in ticks. Timeout, expiry minutes and row limit
                    ' are looked up per procedure on each miss, so configuration changes apply
                    ' from the next miss.
                    cacheItem.CacheItemID = Date.Now.Ticks
                    cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetBondedStockPurchaseDetails)
                    cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetBondedStockPurchaseDetails)
                    cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetBondedStockPurchaseDetails)

                    Dim connection As New QUAVIRA.Common.DAL.Framework.Connection
                    Dim sqlCommand As SqlClient.SqlCommand
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim dataTable As New DataTable
                    Dim startTicks As Long = Date.Now.Ticks

                    ' SQLParameters builds a new list on every read, so the parameters stored here
                    ' and those added to the command below are separate objects. An SqlParameter
                    ' can belong to only one collection at a time.
                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes an exception so that the general Catch below
                        ' records it, with the connection's own error text as the message.
                        If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(connection.ConnectionError)
                        End If

                        sqlCommand = New SqlClient.SqlCommand With {
                            .Connection = connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheItem.QueryTimeout,
                            .CommandText = cacheItem.ProcName
                        }

                        sqlCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray())

                        adapter.SelectCommand = sqlCommand

                        dataTable.BeginLoadData()
                        adapter.Fill(dataTable)
                        dataTable.EndLoadData()

                        Dim rowCount As Integer = dataTable.Rows.Count
                        ' With MaxRows 1000 and 1001 rows returned, the first 1000 are kept and
                        ' IsMaxRows is set. With MaxRows 0, any row at all empties the table but
                        ' keeps its columns. Because rowCount exceeds a positive MaxRows, Take
                        ' always yields rows for CopyToDataTable.
                        If rowCount > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True

                            dataTable = If(cacheItem.MaxRows > 0, (From row In dataTable.AsEnumerable.Take(cacheItem.MaxRows)).CopyToDataTable, dataTable.Clone())
                        End If

                        cacheItem.MasterData = dataTable
                        ' Only a fill that raised nothing reaches this line, so a failed query is
                        ' not cached and the next call tries the database again.
                        CacheItemList.Add(cacheItem)
                        cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        cacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        connection.CloseConn()
                        connection.Dispose()
                        adapter.Dispose()
                    End Try

                    ' A failure is returned as it is, with no filtering and without the max-rows
                    ' handler.
                    If Not cacheItem.Success Then
                        Return cacheItem
                    End If

                End If

                ' Raised for cached and fresh truncated results alike, on every call that returns
                ' one.
                If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)

                ' The caller always gets a new item with its own table, so changing the returned
                ' MasterData cannot alter what is cached.
                Return cacheItem.ApplyLinq(LocationID)

            Finally
                ' Hides the hourglass on every exit, including cache hits where it was never
                ' shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry

    End Class

    Public Class CacheItem
        Inherits DAL.Framework.CacheItem

        Public Property LocationID As Integer?
        Public Property PurchaseOrderLineID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get

                Dim parameters As New List(Of SqlClient.SqlParameter)

                parameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
                parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderLineID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderLineID))

                Return parameters

            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(LocationID As Integer?, PurchaseOrderLineID As Integer?)
            Me.LocationID = LocationID
            Me.PurchaseOrderLineID = PurchaseOrderLineID
        End Sub

        ''' <summary>
        ''' Builds the returned copy. PurchaseOrderLineID and the metadata come from this entry, but
        ''' LocationID is set to the requested one, so a reused all-locations entry is reported
        ''' under the location asked for.
        ''' </summary>
        Public Function ApplyLinq(LocationID As Integer?) As CacheItem

            Dim cacheItem As New BondedStockPurchaseDetails.CacheItem(Me.LocationID, PurchaseOrderLineID)
            cacheItem.LocationID = LocationID
            cacheItem.CacheItemID = CacheItemID
            cacheItem.CacheExpiryMins = CacheExpiryMins
            cacheItem.ExpiryDateTime = ExpiryDateTime
            cacheItem.ProcName = ProcName
            cacheItem.RootName = RootName
            cacheItem.RootDisplayName = RootDisplayName
            cacheItem.IsMaxRows = IsMaxRows

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' With a location requested, only rows whose LOCATIONID equals it are kept,
                    ' and with none every row passes. For example, rows at locations 1, 2 and 3
                    ' filtered for 2 leave just the location-2 rows.
                    rows = From row In MasterData.AsEnumerable
                           Where
                               (If(cacheItem.LocationID IsNot Nothing, row.Field(Of Integer?)(Fields.LOCATIONID) = cacheItem.LocationID, True))
                           Select row
                    ' ToList forces the query to run inside the Try, so a missing column or a bad
                    ' cast is wrapped with this silo's name instead of surfacing later.
                    rows = rows.ToList()

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for BondedStockPurchaseDetails", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when nothing matches, the result
                ' is an empty clone that still has the columns.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    cacheItem.MasterData = rows.CopyToDataTable
                Else
                    cacheItem.MasterData = MasterData.Clone
                End If

            Else
                cacheItem.MasterData = MasterData.Copy
            End If

            Return cacheItem

        End Function

    End Class

    Public Module Fields

        Public CLIENTNAME As String = "CLIENTNAME"
        Public HASSALESORDER As String = "HASSALESORDER"
        Public ITEMQTY As String = "ITEMQTY"
        Public LOCATIONID As String = "LOCATIONID"
        Public LOCATIONNAME As String = "LOCATIONNAME"
        Public MOVEMENTTYPENAME As String = "MOVEMENTTYPENAME"
        Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
        Public PURCHASEORDERID As String = "PURCHASEORDERID"
        Public PURCHASEORDERLINEID As String = "PURCHASEORDERLINEID"
        Public PURCHASEORDERLINENOTEXT As String = "PURCHASEORDERLINENOTEXT"
        Public ROTATIONNO As String = "ROTATIONNO"
        Public SALESORDERID As String = "SALESORDERID"
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
        Public SALESORDERLINENOTEXT As String = "SALESORDERLINENOTEXT"
        Public SUPPLIERNAME As String = "SUPPLIERNAME"
        Public TRANSACTIONDATETIME As String = "TRANSACTIONDATETIME"
        Public BONDEDPICKLISTID As String = "BONDEDPICKLISTID"
        Public BONDEDPICKLISTNO As String = "BONDEDPICKLISTNO"
        Public HASBONDEDPICKLIST As String = "HASBONDEDPICKLIST"

    End Module

End Namespace
