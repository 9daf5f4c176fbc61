' Reads the WooCommerce full-sync event log through a stored procedure and serves it from an
' in-memory cache until the cached item expires. Get prunes expired items and hands back the one
' with the latest expiry. Only when none remains does it open a connection, fill a table, cap its
' rows and cache the result. Errors are stored in the returned item through Finalise, and a failed
' load is neither cached nor passed to the max-rows callback.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.Helpers
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Silos.EventLog_Overnight

Namespace DAL.Silos.EventLog_WooCommerceFullSync

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Cache of loaded results, added to only after a successful fill; the Overnight and Notes
        ''' clearing routines also empty it.
        ''' </summary>
        Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "EventLog_WooCommerceFullSync"

        Public Sub New(appDbCredentials As AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

        ''' <summary>
        ''' True when any cached item has this id; ids come from the clock at load time, so two
        ''' items can share one.
        ''' </summary>
        ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (CacheItemList.AsEnumerable.Any(Function(item) item.CacheItemID = id))
            End Get
        End Property

        Public Function [Get]() As CacheItem

            Dim processrslt As New CacheItem With {
                .ProcName = "usp_GetEventLog_WooCommerceFullSync",
                .RootName = "EventLog_WooCommerceFullSync",
                .RootDisplayName = "EventLog_WooCommerceFullSync"
            }
            Dim webUserName As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                ' Visits each item once, using the count read at loop start; only unexpired items
                ' are put back.
                For i As Integer = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next
                ' With several unexpired items, the latest-expiring one wins; for example,
                ' expiries of 10:05 and 10:20 give the 10:20 item.
                For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    processrslt = cachedItem
                    Exit For
                Next
                If processrslt.MasterData Is Nothing Then
                    ' The load's clock ticks become the id that CacheExists looks up.
                    processrslt.CacheItemID = DateTime.Now.Ticks
                    processrslt.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetEventLog_WooCommerceFullSync)
                    processrslt.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetEventLog_WooCommerceFullSync)
                    processrslt.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetEventLog_WooCommerceFullSync)
                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim sqlDT As New DataTable
                    Dim startTicks = DateTime.Now.Ticks
                    ' Parameters stores one list, and the command below gets its own fresh list
                    ' from SQLParameters.
                    processrslt.Parameters = processrslt.SQLParameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        ' A failed open turns into an Exception with the connection error, which
                        ' the general catch handles.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                        cmd = New SqlCommand
                        cmd.Connection = conn.Conn
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.CommandTimeout = processrslt.QueryTimeout
                        cmd.CommandText = processrslt.ProcName
                        cmd.Parameters.AddRange(processrslt.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd
                        sqlDT.BeginLoadData()
                        adapter.Fill(sqlDT)
                        sqlDT.EndLoadData()
                        Dim _actualrows = sqlDT.Rows.Count
                        ' E.g. 500 rows with MaxRows 200 keeps the first 200 and sets IsMaxRows. A
                        ' MaxRows below one keeps an empty table with the same columns.
                        If _actualrows > processrslt.MaxRows Then
                            processrslt.IsMaxRows = True
                            sqlDT = If(processrslt.MaxRows > 0, sqlDT.AsEnumerable.Take(processrslt.MaxRows).CopyToDataTable, sqlDT.Clone())
                        End If
                        processrslt.MasterData = sqlDT
                        ' Cached before Finalise runs, so Finalise acts on the same object that
                        ' the cache holds.
                        CacheItemList.Add(processrslt)
                        processrslt.Finalise(webUserName, startTicks, , , , False)

                    Catch ex As SqlException
                        processrslt.Finalise(webUserName, startTicks, , , ex, False)
                    Catch ex As Exception
                        processrslt.Finalise(webUserName, startTicks, , ex, , False)
                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()

                    End Try

                    ' Returns the failed item without raising the max-rows callback.
                    If processrslt.Success = False Then Return processrslt
                End If
                ' Fires for fresh and cached truncated results alike.
                If processrslt.IsMaxRows = True Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(processrslt)
                End If
                Return processrslt
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem

        Inherits Framework.CacheItem

        ''' <summary>
        ''' The procedure takes no parameters; each read returns a new empty list.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get

                Dim parameters As New List(Of SqlParameter)

                Return parameters

            End Get
        End Property

        ''' <summary>
        ''' A separate list copied from SQLParameters, so changing it leaves SQLParameters
        ''' untouched.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get

                LinqParameters = New List(Of SqlParameter)
                LinqParameters.AddRange(SQLParameters)

            End Get
        End Property

    End Class

    ''' <summary>
    ''' Holds a single string whose value matches its name.
    ''' </summary>
    Public Module Fields

        Public ISCRITICALERROR As String = "ISCRITICALERROR"

    End Module

End Namespace
