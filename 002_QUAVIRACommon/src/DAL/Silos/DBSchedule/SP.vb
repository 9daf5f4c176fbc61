' Runs the usp_System_GetDBSchedule stored procedure and keeps each result set in an in-memory
' cache of CacheItem objects held by this API instance. Get sweeps out expired entries and reuses
' a cached result that can answer the requested ScheduleID and SchedulerID. Only when none can
' does it open a connection with the constructor's credentials, fill a DataTable, cap it at the
' configured row limit and cache it. Successful results, cached or fresh, pass through ApplyLinq
' with the requested IDs, while a failed fetch is returned as is.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.DBSchedule

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBSchedule"
        ''' <summary>
        ''' Scans every entry for an ID that was stamped from Date.Now.Ticks at fetch time; expired
        ''' entries still count until the next Get sweeps them out.
        ''' </summary>
        ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Function [Get](Optional ScheduleID As Integer? = Nothing, Optional SchedulerID As Integer? = Nothing) As CacheItem
            Dim CacheItem As New CacheItem(ScheduleID, SchedulerID)
            CacheItem.ProcName = "usp_System_GetDBSchedule"
            CacheItem.RootName = "DBSchedule"
            CacheItem.RootDisplayName = "DBSchedule"
            Dim webUserName As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now
            Try
                ' The loop bound is read once, so each entry present at the start is taken once
                ' from the front of the default queue-backed collection. It is put back at the end
                ' only while its ExpiryDateTime is still in the future.
                For i As Integer = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso Date.Compare(taken.ExpiryDateTime, Date.Now) > 0 Then CacheItemList.Add(taken)
                Next

                ' Latest-expiring entries are tried first. A truncated entry is reused only for
                ' the exact same pair of IDs. A complete entry is reused when each ID it was
                ' fetched with is Nothing or matches, e.g. an entry fetched with no IDs serves a
                ' request for ScheduleID 5, which ApplyLinq then narrows.
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.ScheduleID, ScheduleID) AndAlso GeneralHelpers.ExactMatch(item.SchedulerID, SchedulerID) Then
                            CacheItem = item
                            Exit For
                        End If
                    Else
                        If item.ScheduleID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ScheduleID, ScheduleID) Then Continue For
                        If item.SchedulerID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.SchedulerID, SchedulerID) Then Continue For
                        CacheItem = item
                        Exit For
                    End If
                Next

                If CacheItem.MasterData Is Nothing Then
                    CacheItem.CacheItemID = Date.Now.Ticks
                    CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetDBSchedule)
                    CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetDBSchedule)
                    CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetDBSchedule)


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
                            cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
                            Adapter.SelectCommand = cmd

                            Datatable.BeginLoadData()
                            Adapter.Fill(Datatable)
                            Datatable.EndLoadData()

                            Dim LoadedRows As Integer = Datatable.Rows.Count
                            ' MaxRows is nullable: when it is Nothing the comparison yields
                            ' Nothing, which If treats as False, so nothing is cut. Otherwise,
                            ' e.g. MaxRows 500 and 620 rows, the first 500 rows are kept and
                            ' IsMaxRows is set; a limit of zero or less keeps only the column
                            ' layout.
                            If LoadedRows > CacheItem.MaxRows Then
                                CacheItem.IsMaxRows = True
                                Datatable = If(CacheItem.MaxRows.Value > 0, Datatable.AsEnumerable.Take(CacheItem.MaxRows.Value).CopyToDataTable, Datatable.Clone())
                            End If
                            CacheItem.MasterData = Datatable

                            ' The item is added before Finalise, so an exception from Fill or
                            ' truncation leaves the cache untouched.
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
                    ' A failed fetch returns here, skipping both the max-rows handler and
                    ' ApplyLinq.
                    If Not CacheItem.Success Then Return CacheItem
                End If

                If CacheItem.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)
                End If

                Return CacheItem.ApplyLinq(ScheduleID, SchedulerID)

            Finally
                ' Runs on every exit, including cache hits where ShowDALHourGlass was never
                ' invoked.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function


    End Class

    Public Class CacheExpiry
    End Class

End Namespace
