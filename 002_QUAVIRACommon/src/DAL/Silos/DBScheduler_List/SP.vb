' Runs the parameterless usp_System_GetDBScheduler_List procedure and caches its result set per
' API instance. Get sweeps out expired entries and, with nothing to match on, returns the
' latest-expiring live entry if there is one. Otherwise it opens a connection with the
' constructor's credentials, fills and caps a DataTable and caches it. The derived CacheItem
' supplies an empty parameter list.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.DBScheduler_List

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBScheduler_List"
        ''' <summary>
        ''' A linear search by the Ticks-based ID set at fetch time; it does not check expiry.
        ''' </summary>
        ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Function [Get]() As CacheItem
            Dim CacheItem As New CacheItem
            CacheItem.ProcName = "usp_System_GetDBScheduler_List"
            CacheItem.RootName = "DBScheduler_List"
            CacheItem.RootDisplayName = "DBScheduler_List"
            Dim webUserName As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now
            Try
                ' The loop bound is read once, so each entry present at the start is taken from
                ' the front and re-added at the end only while its ExpiryDateTime lies in the
                ' future. Expired entries are dropped.
                For n As Integer = 1 To CacheItemList.Count
                    Dim RemovedItem As CacheItem = Nothing
                    If CacheItemList.TryTake(RemovedItem) AndAlso Date.Compare(RemovedItem.ExpiryDateTime, Date.Now) > 0 Then CacheItemList.Add(RemovedItem)
                Next

                ' Any live entry answers the request, and the ordering makes the one expiring last
                ' win. An empty cache leaves the new item without MasterData.
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    CacheItem = item
                    Exit For
                Next

                ' This is true only on a cache miss; the settings below are read per procedure
                ' from DataLayer.
                If CacheItem.MasterData Is Nothing Then
                    CacheItem.CacheItemID = Date.Now.Ticks
                    CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetDBScheduler_List)
                    CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetDBScheduler_List)
                    CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetDBScheduler_List)


                    Dim Connection As New Connection
                    Dim cmd As SqlCommand
                    Dim Adapter As New SqlClient.SqlDataAdapter
                    Dim Datatable As New DataTable
                    Dim StartTicks As Long = DateTime.Now.Ticks

                    CacheItem.Parameters = CacheItem.SQLParameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        If Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                            Throw New Exception(Connection.ConnectionError)
                        Else
                            cmd = New SqlCommand
                            cmd.Connection = Connection.Conn
                            cmd.CommandType = CommandType.StoredProcedure
                            cmd.CommandTimeout = CacheItem.QueryTimeout
                            cmd.CommandText = CacheItem.ProcName
                            ' SQLParameters is empty, so no parameters are added.
                            cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
                            Adapter.SelectCommand = cmd

                            Datatable.BeginLoadData()
                            Adapter.Fill(Datatable)
                            Datatable.EndLoadData()

                            Dim LoadedRows As Integer = Datatable.Rows.Count
                            ' For example, MaxRows 1000 with 1200 rows keeps rows 1 to 1000 and
                            ' sets IsMaxRows, which later triggers HandleDALIsMaxRows. A limit of
                            ' zero or less leaves only the columns, and a Nothing limit skips this
                            ' block.
                            If LoadedRows > CacheItem.MaxRows Then
                                CacheItem.IsMaxRows = True
                                Datatable = If(CacheItem.MaxRows.Value > 0, Datatable.AsEnumerable.Take(CacheItem.MaxRows.Value).CopyToDataTable, Datatable.Clone())
                            End If
                            CacheItem.MasterData = Datatable

                            ' The item is added before Finalise, so an exception from Fill or
                            ' truncation keeps it out of the cache.
                            CacheItemList.Add(CacheItem)

                            CacheItem.Finalise(webUserName, StartTicks, Nothing, Nothing, Nothing, False)
                        End If

                    Catch ex As SqlException
                        CacheItem.Finalise(webUserName, StartTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        CacheItem.Finalise(webUserName, StartTicks, Nothing, ex, Nothing, False)
                    Finally
                        Connection?.CloseConn()
                        Connection.Dispose()
                        Adapter.Dispose()
                    End Try
                    ' A failed fetch returns here and never reaches the max-rows handler.
                    If Not CacheItem.Success Then Return CacheItem
                End If

                If CacheItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)
                End If

                Return CacheItem

            Finally
                ' Runs on every exit, cache hits included, although ShowDALHourGlass is invoked
                ' only when a fetch runs.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits QUAVIRA.Common.DAL.Framework.CacheItem
        ''' <summary>
        ''' Each read returns a new, empty list.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter)
            End Get
        End Property
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters = New List(Of SqlClient.SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        Public Sub New()
        End Sub

    End Class


    ''' <summary>
    ''' Each public string holds its own name; because they are fields rather than constants, any
    ''' code can reassign them.
    ''' </summary>
    Public Module Fields


        Public DATABASEID As String = "DATABASEID"

        Public DATABASENAME As String = "DATABASENAME"

        Public DATABASESERVERNAME As String = "DATABASESERVERNAME"

        Public SCHEDULERID As String = "SCHEDULERID"

        Public SCHEDULERSERVERNAME As String = "SCHEDULERSERVERNAME"

        Public SCHEDULERNAME As String = "SCHEDULERNAME"
    End Module

End Namespace
