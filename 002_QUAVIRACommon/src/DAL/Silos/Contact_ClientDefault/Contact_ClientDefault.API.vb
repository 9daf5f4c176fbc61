Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Contact_ClientDefault

Public Class API

  Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "Contact_ClientDefault"
  Private ReadOnly _appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials

  ''' <summary>
  ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
  ''' </summary>
  Public Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      Return 0 < (From item In Me.CacheItemList
                  Where item.CacheItemID = id).Count
    End Get
  End Property


  Public Sub New(appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub


  ''' <summary>
  ''' On an exact ClientID match this returns the cached item itself, so callers share its
  ''' MasterData. Otherwise it loads from the procedure and caches the result.
  ''' </summary>
  Public Function [Get](Optional ByVal ClientID As Integer? = Nothing) As CacheItem
    Dim result As New QUAVIRA.Common.DAL.Silos.Contact_ClientDefault.CacheItem(ClientID)
    result.ProcName = "usp_GetContact_ClientDefault"
    result.RootName = "Contact_ClientDefault"
    result.RootDisplayName = "Contact_ClientDefault"
    Dim webUserName As String = Nothing

    QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

    Try
      '*clear cache items that have expired
      Dim liveItems As New List(Of CacheItem)
      Dim takenItem As CacheItem = Nothing
      While Me.CacheItemList.TryTake(takenItem)
        If takenItem.ExpiryDateTime > DateTime.Now Then liveItems.Add(takenItem)
      End While
      For Each item In liveItems
        Me.CacheItemList.Add(item)
      Next

      '*look for a cache object in the cache

      'report max rows objects higher on the bag so that they are more likely to be found first in the 'For Each'
      For Each existingItem In (From item In Me.CacheItemList
                                Order By item.ExpiryDateTime Descending)

        'maxrows tend to result in a cacheItem that the user cannot use as it's maxrows - but they got there 'faster' as there is less data
        If existingItem.IsMaxRows Then
          ' Both branches require an exact ClientID match, so max-row and full items are reused
          ' alike.
          If GeneralHelpers.ExactMatch(existingItem.ClientID, ClientID) Then
            result = existingItem
            Exit For
          End If
        Else
          If Not (GeneralHelpers.ExactMatch(existingItem.ClientID, ClientID)) Then
            Continue For
          Else
            result = existingItem
            Exit For
          End If
        End If

      Next

      ' A matched item always has MasterData, so Nothing here means there was no cache hit.
      If result.MasterData Is Nothing Then
        '*got to do a DB call for a fresh cache item
        result.CacheItemID = DateTime.Now.Ticks

        '************************ fields to change - start ************************
        result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetContact_ClientDefault)
        result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetContact_ClientDefault)
        result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetContact_ClientDefault)
        '************************ fields to change - end **************************

        Dim conn As New Framework.Connection
        Dim cmd As SqlClient.SqlCommand
        Dim adapter As New SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Dim startTicks As Long = DateTime.Now.Ticks

        result.Parameters = result.SQLParameters

        Try
          RENNONOR.ShowDALHourGlass?.Invoke

          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)  '*will be handled below
          End If

          cmd = New SqlClient.SqlCommand
          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = result.QueryTimeout
          cmd.CommandText = result.ProcName
          ' SQLParameters builds fresh objects, so these are not the ones stored in
          ' result.Parameters. An SqlParameter can belong to only one command's collection.
          cmd.Parameters.AddRange(result.SQLParameters.ToArray)
          adapter.SelectCommand = cmd

          ' BeginLoadData suspends notifications, index upkeep and constraints during Fill.
          ' EndLoadData restores them and can throw ConstraintException.
          dt.BeginLoadData()

          adapter.Fill(dt)

          dt.EndLoadData()


          Dim maxRowsInt As Integer = dt.Rows.Count
          ' The whole result is fetched, then trimmed. With MaxRows 500 and 620 rows returned, the
          ' first 500 are kept and IsMaxRows is set.
          If maxRowsInt > result.MaxRows Then
            result.IsMaxRows = True
            dt = (From row In dt
                  Take result.MaxRows).CopyToDataTable
          End If

          result.MasterData = dt
          ' Reached only after Fill and trimming succeed, so a failed load is returned but never
          ' cached.
          Me.CacheItemList.Add(result)

          result.Finalise(webUserName, startTicks)

        Catch sqlEx As SqlClient.SqlException
          result.Finalise(webUserName, startTicks, , , sqlEx)

        Catch ex As Exception
          result.Finalise(webUserName, startTicks, , ex)

        Finally
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
          adapter.Dispose()
        End Try

        ' Failed loads skip the max-rows handler.
        If result.Success = False Then
          Return result
        End If
      End If

      ' Also runs on cache hits, each time a max-row item is returned.
      If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)
      Return result

    Finally
      ' Runs on every exit, including cache hits where the hourglass was never shown.
      RENNONOR.HideDALHourGlass?.Invoke
    End Try
  End Function

End Class


Public Class CacheExpiry
End Class

End Namespace
