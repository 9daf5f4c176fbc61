' Loads sales order line lookup data for an optional product and sales order through a stored
' procedure, and caches each result on the API instance. Get drops expired items and reuses the
' newest-expiring item whose two keys both match. Only on a miss does it open a connection, fill a
' table, trim it to the configured row limit and add it to the cache before finalising. CacheItem
' carries the two keys and builds the command's SQL parameters from them, and hiding the hourglass
' sits in an outer Finally that runs on every return.
Namespace DAL.Silos.SalesOrderLine_LookUpInfo

  Public Class API
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' Every Get call on this instance shares this collection. BlockingCollection lets concurrent
    ''' callers take and add items without a lock.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_LookUpInfo"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ProductID As Integer? = Nothing, Optional SalesOrderID As Integer? = Nothing) As CacheItem
      Dim result As New CacheItem(ProductID, SalesOrderID)
      result.ProcName = "usp_GetSalesOrderLine_LookUpInfo"
      result.RootName = "SalesOrderLine_LookUpInfo"
      result.RootDisplayName = "SalesOrderLine_LookUpInfo"
      Dim webUserName As String = Nothing
      QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
      Try
        ' Count is read once, so each item present at the start is taken once. It is put back only
        ' if its ExpiryDateTime is still later than now, so with three items and one expired, two
        ' remain.
        For i As Integer = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso DateTime.Compare(taken.ExpiryDateTime, DateTime.Now) > 0 Then CacheItemList.Add(taken)
        Next

        ' Items are ordered newest expiry first, so the latest cached match wins. Both branches
        ' accept only an exact match on both keys, so a truncated item is reused just like a full
        ' one.
        For Each cached As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          If cached.IsMaxRows Then
            If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cached.ProductID, ProductID) AndAlso QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cached.SalesOrderID, SalesOrderID) Then
              result = cached
              Exit For
            End If
          Else
            If Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cached.ProductID, ProductID) Then Continue For
            If Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cached.SalesOrderID, SalesOrderID) Then Continue For
            result = cached
            Exit For
          End If
        Next

        ' Only items that already hold MasterData are added to the cache. Nothing here therefore
        ' means no match was found, and result is still the new item.
        If result.MasterData Is Nothing Then
          result.CacheItemID = DateTime.Now.Ticks
          result.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_LookUpInfo)
          result.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_LookUpInfo)
          result.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_LookUpInfo)
          Dim conn As New Framework.Connection()
          Dim cmd As SqlClient.SqlCommand
          Dim adapter As New SqlClient.SqlDataAdapter()
          Dim table As New DataTable()
          Dim startTicks As Long = DateTime.Now.Ticks
          ' SQLParameters builds new SqlParameter objects on each read. The list kept in
          ' Parameters and the one added to the command are therefore separate instances, since a
          ' SqlParameter cannot sit in two collections.
          result.Parameters = result.SQLParameters
          Try
            QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            ' A failed open becomes a general Exception carrying the connection's error text. The
            ' second Catch passes it to Finalise rather than letting it escape.
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
            cmd = New SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
            cmd.Parameters.AddRange(result.SQLParameters.ToArray())
            adapter.SelectCommand = cmd
            table.BeginLoadData()
            adapter.Fill(table)
            table.EndLoadData()
            ' A Nothing MaxRows makes this comparison Nothing, so no trimming happens. With
            ' MaxRows 500 and 750 rows, the first 500 are kept and IsMaxRows is set. With MaxRows
            ' 0, an empty clone with the same columns is used, because CopyToDataTable throws on
            ' an empty sequence.
            If table.Rows.Count > result.MaxRows Then
              result.IsMaxRows = True
              table = If(result.MaxRows.Value > 0, table.AsEnumerable().Take(result.MaxRows.Value).CopyToDataTable(), table.Clone())
            End If
            result.MasterData = table
            CacheItemList.Add(result)
            result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
          Catch ex As SqlClient.SqlException
            result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
          Catch ex As Exception
            result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
          Finally
            If conn IsNot Nothing Then conn.CloseConn()
            conn.Dispose()
            adapter.Dispose()
          End Try
          If Not result.Success Then
            Return result
          End If
        End If

        ' This runs for cache hits as well as fresh loads, so the callback fires each time a
        ' truncated result is handed out.
        If result.IsMaxRows Then QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(result)
        Return result
      Finally
        ' Runs on every exit, including cache hits where ShowDALHourGlass was never invoked.
        QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function
  End Class

  Public Class CacheExpiry
  End Class

  Public Class CacheItem : Inherits Framework.CacheItem
    Public Property ProductID As Integer?
    Public Property SalesOrderID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim parameters As New List(Of SqlClient.SqlParameter)
        ' Parameter names and Int types must line up with the procedure's parameters. Each key is
        ' passed unchanged to CreateParameter, Nothing included.
        parameters.Add(Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
        Return parameters
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim parameters As New List(Of SqlClient.SqlParameter)
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ProductID As Integer?, SalesOrderID As Integer?)
      Me.ProductID = ProductID
      Me.SalesOrderID = SalesOrderID
    End Sub
  End Class

  Public Module Fields
    Public BATCHSIZE As String = "BATCHSIZE"
    Public BROKINGITEMPRICE As String = "BROKINGITEMPRICE"
    Public CLIENTPRICEID As String = "CLIENTPRICEID"
    Public DEFAULTDISCPERCENT As String = "DEFAULTDISCPERCENT"
    Public ITEMLISTPRICE As String = "ITEMLISTPRICE"
    Public ITEMPRICE As String = "ITEMPRICE"
    Public PRODUCTID As String = "PRODUCTID"
    Public SALESORDERID As String = "SALESORDERID"
    Public STOCKQTY As String = "STOCKQTY"
    Public TOTALOUTSTANDINGQTY As String = "TOTALOUTSTANDINGQTY"
    Public STOCKQTYTRAFFICLIGHTID As String = "STOCKQTYTRAFFICLIGHTID"
  End Module

End Namespace
