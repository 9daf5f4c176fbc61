' Serves the tag-export result set from an in-memory cache and runs usp_GetWooCommerceExport_Tag
' only when no unexpired entry is left. Get first drops expired entries from CacheItemList and
' then takes the entry that expires last. On a miss it fills a DataTable, cuts it to MaxRows, adds
' it to the list and finalises it. The tag-sent process also empties this list through
' DataLayer.WooCommerceExport_Tag.CacheItemList, which makes the next Get query again. The
' activity time, the hourglass hooks and the max-rows hook are kept on the shared RENNONOR helper.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.WooCommerceExport_Tag
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Sub New(appDbCredentials As AppDBCredentials)

      _appDbCredentials = appDbCredentials

    End Sub

    Function [Get]() As CacheItem

      Dim result As New CacheItem With {
          .ProcName = "usp_GetWooCommerceExport_Tag",
          .RootName = "WooCommerceExport_Tag",
          .RootDisplayName = "WooCommerceExport_Tag"
        }

      Dim webUserName As String = Nothing

      ' Recorded on every call, whether or not the cache is hit.
      Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        ' Goes round the collection once: the upper bound is read a single time, and each item is
        ' taken from the front and put back at the end only if it hasn't expired. With three items
        ' of which one has expired, two remain. If another thread empties the list first, TryTake
        ' returns False and AndAlso skips the check on Nothing.
        For i As Integer = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next
        ' With an empty list, result stays the new unfilled item, whose MasterData is Nothing.
        For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          result = cachedItem
          Exit For
        Next

        ' Only a miss reaches the database, because every item added to the list already has
        ' MasterData set.
        If result.MasterData Is Nothing Then

          ' The ticks become the ID that CacheExists looks up.
          result.CacheItemID = DateTime.Now.Ticks
          result.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetWooCommerceExport_Tag)
          result.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetWooCommerceExport_Tag)
          result.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetWooCommerceExport_Tag)

          Dim conn As New Connection
          Dim cmd As SqlCommand
          Dim adapter As New SqlDataAdapter
          Dim dataTable As New DataTable
          Dim startTicks As Long = DateTime.Now.Ticks
          result.Parameters = result.SQLParameters
          Try

            ' The hourglass is shown only on a miss, but the outer Finally hides it on every exit.
            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName,
                                   _appDbCredentials.Password) Then _
              Throw New Exception(conn.ConnectionError)

            cmd = New SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = result.QueryTimeout,
              .CommandText = result.ProcName
            }

            cmd.Parameters.AddRange(result.SQLParameters.ToArray)

            adapter.SelectCommand = cmd
            dataTable.BeginLoadData()
            adapter.Fill(dataTable)
            dataTable.EndLoadData()

            ' For example, 250 rows with MaxRows 200 keeps the first 200 and sets IsMaxRows. With
            ' MaxRows 0 any row sets it, and Clone keeps the columns with no rows, because
            ' CopyToDataTable throws on an empty sequence. If MaxRows is Nothing, the comparison
            ' gives Nothing and the branch is skipped.
            If dataTable.Rows.Count > result.MaxRows Then
              result.IsMaxRows = True
              dataTable = If(result.MaxRows.Value > 0, dataTable.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable, dataTable.Clone())
            End If
            result.MasterData = dataTable
            ' Only a successful fill is cached, so a failure before this line leaves the list
            ' unchanged.
            CacheItemList.Add(result)

            result.Finalise(webUserName, startTicks)

          Catch sqlEx As SqlException
            result.Finalise(webUserName, startTicks, sqlException:=sqlEx)
          Catch ex As Exception
            result.Finalise(webUserName, startTicks, exception:=ex)
          Finally
            If conn IsNot Nothing Then conn.CloseConn
            conn.Dispose()
            adapter.Dispose()
          End Try

          If Not result.Success Then Return result

        End If

        ' Also runs on a cache hit, so a truncated entry raises the hook each time it is served.
        If result.IsMaxRows Then
          Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(result)
        End If

        Return result

      Finally

        Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

      End Try

    End Function

    ''' <summary>
    ''' A default BlockingCollection is first-in first-out, and the pruning loop needs that order to
    ''' visit each item exactly once.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "WooCommerceExport_Tag"
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property

  End Class
End Namespace
