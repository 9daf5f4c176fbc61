' Serves Region_SimpleList queries from an in-memory cache and goes to the database only when no
' usable cached result exists. Get prunes expired entries and looks for a cached item whose
' arguments cover the request. If none is found, it runs usp_GetRegion_SimpleList, trims the
' result to the configured row limit and adds the new item to CacheItemList. Whichever item Get
' ends with is passed through ApplyLinq, so callers receive a filtered copy and the cached table
' stays untouched. The credentials given to the constructor are used for every database call.
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Region_SimpleList

    Public Class API

        Private ReadOnly _appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' A thread-safe store shared by all Get calls on this instance; items are added on a
        ''' database fetch and removed only by the expiry sweep.
        ''' </summary>
        Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Region_SimpleList"

        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Sub New(appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Leaving either argument as Nothing places no restriction on that column.
        ''' </summary>
        Public Function [Get](Optional ParentRegionID As Integer? = Nothing,
                              Optional RegionTypeID As Integer? = Nothing) As CacheItem
            Dim cacheItem = New CacheItem(ParentRegionID, RegionTypeID)

            cacheItem.ProcName = "usp_GetRegion_SimpleList"
            cacheItem.RootName = "Region_SimpleList"
            cacheItem.RootDisplayName = "Region_SimpleList"

            Dim webUserName As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                ' Each item is taken once and put back only if it has not expired, so expired
                ' items drop out. The For bound is read once, so items added by another thread
                ' during the sweep do not lengthen it.
                For i As Integer = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Items are checked latest expiry first, so the freshest covering item wins.
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    ' A row-limited item holds only part of the data for its own arguments, so it
                    ' is reused only when both arguments match exactly.
                    If item.IsMaxRows Then
                        If ExactMatch(item.ParentRegionID, ParentRegionID) AndAlso
                           ExactMatch(item.RegionTypeID, RegionTypeID) Then
                            cacheItem = item
                            Exit For
                        End If
                    Else
                        ' A complete item whose argument is Nothing holds every value of that
                        ' column and can serve any request, which ApplyLinq then narrows; a set
                        ' argument must match the request.
                        If item.ParentRegionID IsNot Nothing AndAlso
                           Not ExactMatch(item.ParentRegionID, ParentRegionID) Then
                            Continue For
                        End If
                        If item.RegionTypeID IsNot Nothing AndAlso
                    Not ExactMatch(item.RegionTypeID, RegionTypeID) Then
                            Continue For
                        End If
                        cacheItem = item
                        Exit For
                    End If
                Next

                ' MasterData that is still Nothing means no cached data was chosen, so the
                ' database is queried.
                If cacheItem.MasterData Is Nothing Then
                    ' The current tick count serves as the ID of the new entry.
                    cacheItem.CacheItemID = DateTime.Now.Ticks
                    cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetRegion_SimpleList)
                    cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetRegion_SimpleList)
                    cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetRegion_SimpleList)
                    Using conn = New QUAVIRA.Common.DAL.Framework.Connection

                        Dim sqlDataAdapter = New SqlClient.SqlDataAdapter
                        Dim dataTable = New DataTable
                        Dim cmd As SqlClient.SqlCommand
                        Dim startTicks = Date.Now.Ticks

                        cacheItem.Parameters = cacheItem.SQLParameters

                        Try

                            RENNONOR.ShowDALHourGlass?.Invoke()

                            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                                Throw New Exception(conn.ConnectionError)
                            Else
                                cmd = New SqlClient.SqlCommand
                                cmd.Connection = conn.Conn
                                cmd.CommandType = CommandType.StoredProcedure
                                cmd.CommandTimeout = cacheItem.QueryTimeout
                                cmd.CommandText = cacheItem.ProcName
                                cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                                sqlDataAdapter.SelectCommand = cmd

                                dataTable.BeginLoadData()
                                sqlDataAdapter.Fill(dataTable)
                                dataTable.EndLoadData()

                                Dim dataTableRowCount As Integer = dataTable.Rows.Count

                                ' Example: with MaxRows 500 and 800 rows returned, the first 500
                                ' rows are kept and IsMaxRows is set. With MaxRows 0 only the
                                ' columns are kept, since CopyToDataTable throws on an empty
                                ' sequence.
                                If dataTableRowCount > cacheItem.MaxRows Then
                                    cacheItem.IsMaxRows = True
                                    dataTable = If(cacheItem.MaxRows > 0, dataTable.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable, dataTable.Clone())
                                End If

                                cacheItem.MasterData = dataTable

                                ' The item is added before Finalise so later calls can find it; an
                                ' exception before this line leaves the list unchanged.
                                CacheItemList.Add(cacheItem)

                                cacheItem.Finalise(webUserName, startTicks)

                            End If

                        Catch sqlEx As SqlClient.SqlException
                            ' Failures are recorded on the item through Finalise rather than
                            ' thrown; SQL errors and other errors go in different optional
                            ' arguments.
                            cacheItem.Finalise(webUserName, startTicks,,, sqlEx)
                        Catch ex As Exception
                            cacheItem.Finalise(webUserName, startTicks,, ex)
                        Finally
                            conn.CloseConn()
                            sqlDataAdapter.Dispose()
                        End Try

                    End Using
                    ' A failed item is returned as it is, without filtering.
                    If Not cacheItem.Success Then Return cacheItem
                End If

                If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
                ' Filtering with the request's own arguments narrows a broader cached item down to
                ' the rows asked for.
                Return cacheItem.ApplyLinq(ParentRegionID, RegionTypeID)

            Finally
                ' Runs on every exit path, including cache hits where the hourglass was never
                ' shown.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace
