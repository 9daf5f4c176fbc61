' Returns rows for one BondedPickListItemID from a stored procedure, reusing a cached result when
' one matches. Expired items are pruned from CacheItemList first, and then the first cached item
' whose BondedPickListItemID matches is taken. On a miss, settings come from RENNONOR.DataLayer
' and the procedure runs with the constructor's credentials. The rows are capped, and the item is
' cached and passed to Finalise. Save empties this cache through CacheExpiry, so a save drops
' every result cached here.
Option Explicit On

Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient

Namespace DAL.Silos.BondedPickListItem

  Partial Public Class API

    Public Function [Get](Optional BondedPickListItemID As Integer? = Nothing) As CacheItem

      '---------------------------------------------------------------------------------
      Dim resultItem As New CacheItem(BondedPickListItemID) _
          With {
            .ProcName = "usp_GetBondedPickListItem",
            .RootName = "BondedPickListItem",
            .RootDisplayName = "BondedPickListItem"
          }
      '---------------------------------------------------------------------------------
      Dim webUserName As String = Nothing
      RENNONOR.LastActivityDateTime = Date.Now      '-> Can be used to autoclose the database at off-peak periods.
      Try

        '-------------------------------------------------------------------------------
        '-> Clear any expired cache entries in this cache list.
        For i As Integer = 1 To CacheItemList.Count
          ' Count is read once, so each starting item is taken and checked a single time, with
          ' Date.Now read afresh for each item. Two items with one expired give two takes and one
          ' re-add; zero items run no pass.
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next
        '-------------------------------------------------------------------------------

        '-------------------------------------------------------------------------------
        For Each existingItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          ' The same test runs in both branches, so a capped result is reused like a complete one.
          ' Among matches, the one expiring last is taken.
          If existingItem.IsMaxRows Then
            If ExactMatch(existingItem.BondedPickListItemID,
                          BondedPickListItemID) Then
              resultItem = existingItem
              Exit For
            End If
          Else
            If ExactMatch(existingItem.BondedPickListItemID,
                          BondedPickListItemID) Then
              resultItem = existingItem
              Exit For
            End If
          End If
        Next
        '-------------------------------------------------------------------------------

        '-------------------------------------------------------------------------------
        If resultItem.MasterData Is Nothing Then
          ' MasterData is set on every item before it is cached, so a hit skips this block. The ID
          ' comes from the clock, so two loads in one tick share it.
          resultItem.CacheItemID = Date.Now.Ticks
          resultItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(ProcID:=590)
          resultItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(ProcID:=590)
          resultItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(ProcID:=590)

          Dim conn As New Connection
          Dim cmd As SqlCommand
          Dim adapter As New SqlDataAdapter
          Dim dt As New DataTable
          Dim start As Long = Date.Now.Ticks
          ' SQLParameters builds a new list on each read, so Parameters and the command hold lists
          ' from separate calls.
          resultItem.Parameters = resultItem.SQLParameters
          Try
            RENNONOR.ShowDALHourGlass?.Invoke()

            If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              cmd = New SqlCommand With {
                              .Connection = conn.Conn,
                              .CommandType = CommandType.StoredProcedure,
                              .CommandTimeout = resultItem.QueryTimeout,
                              .CommandText = resultItem.ProcName
                            }
              cmd.Parameters.AddRange(resultItem.SQLParameters.ToArray)
              adapter.SelectCommand = cmd
              dt.BeginLoadData()
              adapter.Fill(dt)
              dt.EndLoadData()
              ' Every row is fetched before the cap applies. With MaxRows 500 and 620 rows, only
              ' the first 500 are kept and IsMaxRows is set. A MaxRows of 0 keeps an empty table
              ' with the same columns.
              If dt.Rows.Count > resultItem.MaxRows Then
                resultItem.IsMaxRows = True
                ' Behind the MaxRows > 0 guard, Take returns at least one row, so CopyToDataTable,
                ' which throws on no rows, does not throw here. A negative MaxRows yields an empty
                ' clone.
                dt = If(resultItem.MaxRows > 0, dt.AsEnumerable.Take(resultItem.MaxRows).CopyToDataTable, dt.Clone())
              End If
              resultItem.MasterData = dt
              ' A load that fails never reaches this Add, since errors jump to a Catch first.
              CacheItemList.Add(resultItem)
              '------------------------------------------------------------------------------
              resultItem.Finalise(webUserName,
                                 start)
              '------------------------------------------------------------------------------
            Else
              ' The general Catch handles this, so connection failures come back only through
              ' Finalise.
              Throw New Exception(conn.ConnectionError)
            End If

          Catch sqlEx As SqlException
            resultItem.Finalise(webUserName,
                               start,
                               sqlException:=sqlEx)
          Catch ex As Exception
            resultItem.Finalise(webUserName,
                               start,
                               exception:=ex)
          Finally
            If conn IsNot Nothing Then conn.CloseConn()
            conn.Dispose()
            adapter.Dispose()
          End Try

          If Not resultItem.Success Then
            Return resultItem
          End If
        End If
        '-------------------------------------------------------------------------------

        If resultItem.IsMaxRows Then
          ' Runs for cache hits too, because IsMaxRows stays set on the cached item.
          RENNONOR.HandleDALIsMaxRows?.Invoke(resultItem)
        End If

        '-------------------------------------------------------------------------------
        Return resultItem
        '-------------------------------------------------------------------------------

      Finally
        '-----------------------------------------------------------------------------
        RENNONOR.HideDALHourGlass?.Invoke()
        '-----------------------------------------------------------------------------
      End Try

    End Function

  End Class

End Namespace
