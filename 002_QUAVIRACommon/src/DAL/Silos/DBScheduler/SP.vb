' Runs usp_System_GetDBScheduler, filtered by an optional scheduler name, and caches each result
' set per API instance. Get sweeps out expired entries and reuses a cached entry fetched with the
' same name. Otherwise it opens a connection with the constructor's credentials, fills and caps a
' DataTable and caches it. The derived CacheItem uses the name both as the cache key and as the
' procedure's only parameter, and the cached or fresh item is returned without further filtering.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.DBScheduler

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Each API instance has its own cache. In this class, entries are added only after a fill
        ''' and removed only by the sweep in Get.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBScheduler"
        ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Function [Get](Optional SchedulerName As String = Nothing) As CacheItem
            Dim CacheItem As New CacheItem(SchedulerName)
            CacheItem.ProcName = "usp_System_GetDBScheduler"
            CacheItem.RootName = "DBScheduler"
            CacheItem.RootDisplayName = "DBScheduler"
            Dim webUserName As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now
            Try
                ' Rotates each entry present at the start once through the default queue-backed
                ' collection. An entry is re-added only while its ExpiryDateTime is still in the
                ' future, so expired entries are dropped.
                For i As Integer = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso Date.Compare(taken.ExpiryDateTime, Date.Now) > 0 Then CacheItemList.Add(taken)
                Next

                ' Latest-expiring entries come first. A complete entry is reused only when its
                ' name equals the request under VB string comparison, where Nothing and an empty
                ' string are equal, so a cached unnamed list never serves a named request. A
                ' truncated entry must pass ExactMatch.
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.SchedulerName, SchedulerName) Then
                            CacheItem = item
                            Exit For
                        End If
                    Else
                        If item.SchedulerName <> SchedulerName Then Continue For
                        CacheItem = item
                        Exit For
                    End If
                Next

                If CacheItem.MasterData Is Nothing Then
                    CacheItem.CacheItemID = Date.Now.Ticks
                    CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetDBScheduler)
                    CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetDBScheduler)
                    CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetDBScheduler)


                    Dim Connection As New Connection
                    Dim cmd As SqlCommand
                    Dim Adapter As New SqlClient.SqlDataAdapter
                    Dim Datatable As New DataTable
                    Dim StartTicks As Long = DateTime.Now.Ticks

                    ' Parameters stores one list, and the command receives another from a second
                    ' read of SQLParameters, which builds a new list each time.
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
                            cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
                            Adapter.SelectCommand = cmd

                            Datatable.BeginLoadData()
                            Adapter.Fill(Datatable)
                            Datatable.EndLoadData()

                            Dim LoadedRows As Integer = Datatable.Rows.Count
                            ' For example, MaxRows 100 with 150 rows keeps the first 100 rows and
                            ' sets IsMaxRows. A limit of zero or less keeps an empty copy with the
                            ' same columns, and a Nothing limit makes the test Nothing, which If
                            ' treats as False.
                            If LoadedRows > CacheItem.MaxRows Then
                                CacheItem.IsMaxRows = True
                                Datatable = If(CacheItem.MaxRows.Value > 0, Datatable.AsEnumerable.Take(CacheItem.MaxRows.Value).CopyToDataTable, Datatable.Clone())
                            End If
                            CacheItem.MasterData = Datatable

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
                    ' A failed fetch returns here, skipping the max-rows handler; an exception
                    ' raised before the Add leaves it out of the cache.
                    If Not CacheItem.Success Then Return CacheItem
                End If

                If CacheItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)
                End If

                Return CacheItem

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits QUAVIRA.Common.DAL.Framework.CacheItem
        Public Property SchedulerName As String
        ''' <summary>
        ''' Each read calls CreateParameter again and returns a new list holding the SchedulerName
        ''' value as a VarChar input.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters = New List(Of SqlClient.SqlParameter)
                parameters.Add(ParameterHelper.CreateParameter("SchedulerName", SqlDbType.VarChar, ParameterDirection.Input, SchedulerName))
                Return parameters
            End Get
        End Property
        ''' <summary>
        ''' Returns a new list copying the current SQLParameters, so callers can change it without
        ''' affecting later reads.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters = New List(Of SqlClient.SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

        Public Sub New()
        End Sub
        Public Sub New(SchedulerName As String)
            Me.SchedulerName = SchedulerName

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
