' Serves stock-movement queries from an in-memory cache and calls the usp_GetMovement stored
' procedure only when no cached result can answer the request. Each Get first drops expired
' entries from the shared CacheItemList, then looks for a reusable entry, trying the latest expiry
' first. On a miss it fills a DataTable, caps it at the configured row limit and adds it to the
' list. Whichever item is used, the requested filters are then passed to ApplyLinq, so one broader
' cached load can answer several narrower requests.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.Collections.Concurrent

Namespace DAL.Silos.Movement


  Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' Every Get call on this instance shares this list; the expiry sweep removes and re-adds
    ''' entries rather than editing them in place.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Movement"

    ''' <summary>
    ''' Scans the live list one item at a time; expired entries still count here until the next Get
    ''' sweeps them out.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item In CacheItemList
            Where item.CacheItemID = id).Any()
      End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub


    Public Function [Get](Optional DateFrom As Date? = Nothing, Optional DateTo As Date? = Nothing, Optional AddedByUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing, Optional IsCurrent As Boolean = False, Optional IsOurStock As Boolean = False, Optional LocationID As Integer? = Nothing, Optional MovementTypeID As Integer? = Nothing, Optional ProductID As Integer? = Nothing, Optional StockLocationID As Integer? = Nothing, Optional StockTypeID As Integer? = Nothing, Optional PurchaseOrderNo As Integer? = Nothing, Optional ProductTypeID As Integer? = Nothing) As CacheItem
      Dim newItem As New CacheItem(DateFrom, DateTo, AddedByUID, ClientID, IsCurrent, IsOurStock, LocationID, MovementTypeID, ProductID, StockLocationID, StockTypeID, PurchaseOrderNo, ProductTypeID)

      With newItem
        .ProcName = "usp_GetMovement"
        .RootName = "Movement"
        .RootDisplayName = "Movement"

      End With

      ' Nothing in this method assigns it, so every Finalise call receives Nothing for the user
      ' name.
      Dim webUserName As String = Nothing

      Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

      Try
        ' Expiry sweep: takes Count items one at a time and re-adds only unexpired ones. With the
        ' default queue backing, each taken item goes to the back, so each entry present at the
        ' start is checked once.
        For i As Integer = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next
        ' Latest expiry first, and the first acceptable entry is used.
        For Each item In CacheItemList.OrderByDescending(Function(i As CacheItem) i.ExpiryDateTime)
          ' A truncated entry lacks the rows beyond MaxRows, so it is reused only when all
          ' thirteen filters match exactly; narrowing it further could silently miss rows.
          If item.IsMaxRows Then
            If Common.Helpers.GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(item.DateTo, DateTo) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(item.AddedByUID, AddedByUID) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso Common.Helpers.GeneralHelpers.Exactmatch(item.IsCurrent, IsCurrent) AndAlso Common.Helpers.GeneralHelpers.Exactmatch(item.IsOurStock, IsOurStock) AndAlso Common.Helpers.GeneralHelpers.Exactmatch(item.LocationID, LocationID) AndAlso Common.Helpers.GeneralHelpers.Exactmatch(item.MovementTypeID, MovementTypeID) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(item.ProductID, ProductID) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(item.StockLocationID, StockLocationID) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(item.StockTypeID, StockTypeID) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(item.PurchaseOrderNo, PurchaseOrderNo) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) Then
              newItem = item
              Exit For
            End If
          Else
            ' Dates must match exactly because ApplyLinq is not given them and cannot narrow a
            ' wider date range.
            If Not Common.Helpers.GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) Then Continue For
            If Not Common.Helpers.GeneralHelpers.ExactMatch(item.DateTo, DateTo) Then Continue For
            ' For the remaining filters, Nothing in the cached entry means it was loaded without
            ' that filter, so it fits any request. For example, an entry loaded with ClientID
            ' Nothing serves a request for ClientID 7, and 7 is passed on to ApplyLinq.
            If item.AddedByUID IsNot Nothing AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.AddedByUID, AddedByUID) Then Continue For
            If item.ClientID IsNot Nothing AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then Continue For
            ' A False flag on the cached entry accepts either requested value; a True flag accepts
            ' only True.
            If item.IsCurrent AndAlso item.IsCurrent <> IsCurrent Then Continue For
            If item.IsOurStock AndAlso item.IsOurStock <> IsOurStock Then Continue For
            If item.LocationID IsNot Nothing AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.LocationID, LocationID) Then Continue For
            If item.MovementTypeID IsNot Nothing AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.MovementTypeID, MovementTypeID) Then Continue For
            If item.ProductID IsNot Nothing AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.ProductID, ProductID) Then Continue For
            If item.StockLocationID IsNot Nothing AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.StockLocationID, StockLocationID) Then Continue For
            If item.StockTypeID IsNot Nothing AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.StockTypeID, StockTypeID) Then Continue For
            If item.PurchaseOrderNo IsNot Nothing AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.PurchaseOrderNo, PurchaseOrderNo) Then Continue For
            If item.ProductTypeID IsNot Nothing AndAlso Not Common.Helpers.GeneralHelpers.ExactMatch(item.ProductTypeID, ProductTypeID) Then Continue For
            newItem = item
            Exit For
          End If
        Next

        ' Still Nothing means no cached entry was chosen and newItem is the fresh one built above.
        If newItem.MasterData Is Nothing Then

          ' CacheExists looks up this tick value; two loads in the same tick would share it.
          newItem.CacheItemID = Date.Now.Ticks
          newItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement)
          newItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement)
          newItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement)

          Dim conn As New Framework.Connection
          Dim cmd As SqlClient.SqlCommand
          Dim adapter As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable
          Dim startTicks As Long = Date.Now.Ticks

          newItem.Parameters = newItem.SQLParameters

          Try
            ' Shown only on a cache miss; the outer Finally hides it on every path, hits included.
            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            ' A failed open is turned into an exception so that it reaches the general catch and
            ' Finalise.
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

            cmd = New SqlClient.SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = System.Data.CommandType.StoredProcedure,
              .CommandTimeout = newItem.QueryTimeout,
              .CommandText = newItem.ProcName
            }

            cmd.Parameters.AddRange(newItem.SQLParameters.ToArray)

            adapter.SelectCommand = cmd

            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()

            Dim rowCount As Integer = dt.Rows.Count

            ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and the first 500
            ' rows in fill order are kept.
            If rowCount > newItem.MaxRows Then
              newItem.IsMaxRows = True
              dt = (From row In dt.AsEnumerable Take CInt(newItem.MaxRows)).CopyToDataTable
            End If

            newItem.MasterData = dt

            ' Reached only after a successful fill, so failed loads are never cached.
            CacheItemList.Add(newItem)

            newItem.Finalise(webUserName, startTicks)

          Catch ex As SqlClient.SqlException
            newItem.Finalise(webUserName, startTicks, sqlException:=ex)
          Catch ex As Exception
            newItem.Finalise(webUserName, startTicks, exception:=ex)
          Finally
            conn?.CloseConn()
            conn.Dispose()
            adapter.Dispose()
          End Try

          ' A failed load returns without ApplyLinq or the max-rows callback.
          If Not newItem.Success Then Return newItem

        End If

        ' Runs on cache hits as well, each time a truncated entry is served.
        If newItem.IsMaxRows Then Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(newItem)

        Return newItem.ApplyLinq(AddedByUID, ClientID, IsCurrent, IsOurStock, LocationID, MovementTypeID, ProductID, StockLocationID, StockTypeID, PurchaseOrderNo, ProductTypeID)

      Finally
        Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

  Public Class CacheExpiry

  End Class

End Namespace
