' Reads the invoice-address list for one SalesOrderID through a stored procedure and keeps each
' result in a per-instance cache. Each Get first cycles through the cache, dropping expired items,
' then reuses the first live item whose SalesOrderID matches. On a miss it loads its settings with
' the number 20023, runs the procedure, caps the rows and stores the item. Results and failures
' come back on the returned item.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Address_SalesOrderInvoiceList
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        Friend Property CacheItemList() As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName() As String = "Address_SalesOrderInvoiceList"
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


        Public Function [Get](Optional ByVal SalesOrderID As Integer? = Nothing) As CacheItem
            Dim ret As CacheItem = New CacheItem(SalesOrderID)
            ret.ProcName = "usp_GetAddress_SalesOrderInvoiceList"
            ret.RootName = "Address_SalesOrderInvoiceList"
            ret.RootDisplayName = "Address_SalesOrderInvoiceList"
            Dim webUserName As String = Nothing
            RENNONOR.LastActivityDateTime = Now()
            Try
                ' A VB For loop evaluates its upper bound once, so exactly the starting number of
                ' items is taken. Unexpired ones are re-added at the back, which keeps their
                ' order. For example, with five items of which two have expired, three remain.
                ' This pass runs on every call.
                For i As Integer = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Now Then CacheItemList.Add(taken)
                Next
                ' Looks at the item that expires last first, so it wins when keys repeat.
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
                ' No match leaves MasterData as Nothing, which is the only case that queries the
                ' database.
                If ret.MasterData Is Nothing Then
                    ret.CacheItemID = Now.Ticks
                    ' The same number is passed to all three settings lookups.
                    ret.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(20023)
                    ret.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(20023)
                    ret.MaxRows = RENNONOR.DataLayer.GetMaxRows(20023)
                    Dim Conn As New Connection()
                    Dim Comm As SqlCommand
                    Dim DA As New SqlDataAdapter
                    Dim DT As New DataTable
                    Dim startTicks As Long = Now.Ticks
                    ' A new parameter list is built here and another one for the command.
                    ret.Parameters = ret.SQLParameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(Conn.ConnectionError)
                        End If
                        Comm = New SqlCommand With {
                            .Connection = Conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = ret.QueryTimeout,
                            .CommandText = ret.ProcName
                        }
                        Comm.Parameters.AddRange(ret.SQLParameters.ToArray)
                        DA.SelectCommand = Comm
                        DT.BeginLoadData()
                        DA.Fill(DT)
                        DT.EndLoadData()

                        Dim v = DT.Rows.Count
                        ' For example, 60 rows with MaxRows 50 keeps the first 50 and sets
                        ' IsMaxRows. With MaxRows 0, any rows yield an empty clone with the same
                        ' columns.
                        If v > ret.MaxRows Then
                            ret.IsMaxRows = True
                            DT = If(ret.MaxRows > 0, DT.AsEnumerable.Take(ret.MaxRows).CopyToDataTable, DT.Clone())
                        End If
                        ret.MasterData = DT
                        ' Only a successful Fill reaches this point, so failed reads stay out of
                        ' the cache.
                        CacheItemList.Add(ret)
                        ret.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlException
                        ret.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        ret.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        ' Closes the connection and disposes the connection and adapter whether
                        ' the read succeeded or failed.
                        Conn?.CloseConn()
                        Conn.Dispose()
                        DA.Dispose()
                    End Try
                    ' A failed read returns without calling the max-rows handler.
                    If Not ret.Success Then Return ret
                End If
                ' Also fires for cached items that were capped when first read.
                If ret.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ret)
                Return ret
            Finally
                ' Runs on every exit, including cache hits where the hourglass was never shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class

    Public Class CacheExpiry
    End Class

End Namespace
