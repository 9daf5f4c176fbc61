' Serves the location stock list for an optional product ID through an in-process cache that sits
' in front of the usp_GetMovement_LocationStockList stored procedure. Get first drops expired
' entries from CacheItemList. It then reuses the cached entry with the latest expiry whose
' ProductID matches. Only on a miss does it open a connection, run the procedure, cap the rows at
' MaxRows and add the new entry to the shared list. CacheItem carries the request's ProductID and
' turns it into the procedure's parameter list, while Fields exposes a set of upper-case name
' strings.
Namespace DAL.Silos.Movement_LocationStockList
Public Class API

  ''' <summary>
  ''' Connection details used by every database load in Get, fixed at construction.
  ''' </summary>
  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

  Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' Shared store of loaded entries, swept and searched by Get on every call. A BlockingCollection
  ''' created this way is backed by a ConcurrentQueue, so TryTake removes the oldest-added entry and
  ''' Add appends at the end.
  ''' </summary>
  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "Movement_LocationStockList"

  ''' <summary>
  ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' As the Default property it is reached as api(id), and each call scans every entry in the
      ' list.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
    End Get
  End Property


#Region "Cache Management, Data Entity Retrieval"

  ''' <summary>
  ''' Retrieve the Movement_LocationStockList list.
  ''' </summary>
  Public Function [Get](Optional ByVal ProductID? As Integer = Nothing) As CacheItem
    ' Starts as an empty entry holding the request's ProductID, including Nothing. It is either
    ' replaced by a cached hit below or filled from the database.
    Dim result As New CacheItem(ProductID)

    result.ProcName = "usp_GetMovement_LocationStockList"
    result.RootName = "Movement_LocationStockList"
    result.RootDisplayName = "Movement_LocationStockList"
    Dim webUserName As String = Nothing

    ' Recorded on every call, whether it is a hit or a miss, before any cache work.
    Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

    Try
      ' Evict expired cache items.
      Dim pendingCount As Integer = CacheItemList.Count
      ' Count is read once, so while no other thread touches the list, each entry present at the
      ' start is taken once from the front and put back at the end only if its ExpiryDateTime is
      ' still after now. A failed TryTake ends the sweep early.
      For i As Integer = 1 To pendingCount
        Dim expiredItem As CacheItem = Nothing
        If Not CacheItemList.TryTake(expiredItem) Then Exit For
        If expiredItem.ExpiryDateTime > DateTime.Now Then
          CacheItemList.Add(expiredItem)
        End If
      Next

      ' Attempt to retrieve existing latest cache item.
      For Each item In CacheItemList.OrderByDescending(Function(city) city.ExpiryDateTime)
        ' Entries are tried from latest expiry down. Both branches accept the same condition, an
        ' exact ProductID match, so the first matching entry is reused whether or not it was
        ' truncated.
        If item.IsMaxRows _
        AndAlso (
          Common.Helpers.GeneralHelpers.ExactMatch(item.ProductID, ProductID)
          ) Then
          result = item
          Exit For
        Else
          If Common.Helpers.GeneralHelpers.ExactMatch(item.ProductID, ProductID) Then
            result = item
            Exit For
          End If
        End If
      Next

      ' Retrieve from the DB if required.
      If result.MasterData Is Nothing Then
        ' Ticks serve as the cache id. Two loads in the same tick would share an id, and CacheExists
        ' still reports True for it.
        result.CacheItemID = DateTime.Now.Ticks

        ' Timeout, expiry minutes and row cap are looked up per procedure, so each entry records
        ' the settings that were in force when it was loaded.
        result.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement_LocationStockList)
        result.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement_LocationStockList)
        result.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement_LocationStockList)

        ' Using disposes the connection and the adapter. The inner Finally also closes the
        ' connection explicitly.
        Using conn As New Framework.Connection, adapter As New SqlClient.SqlDataAdapter
          Dim cmd As SqlClient.SqlCommand
          Dim dt As New DataTable

          ' Start time handed to Finalise on success and on both failure paths.
          Dim startTicks As Long = DateTime.Now.Ticks

          ' The getter builds a fresh list on each read, so the parameters kept on the entry are
          ' separate objects from those added to the command below. An SqlParameter can belong to
          ' only one SqlParameterCollection.
          result.Parameters = result.SQLParameters

          Try
            ' Invoked only on a cache miss, whereas the hide callback in the outer Finally runs on
            ' every call.
            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            ' A failed open becomes an exception carrying ConnectionError, which the general Catch
            ' passes to Finalise.
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If

            cmd = New SqlClient.SqlCommand
            cmd.Connection = conn.Conn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = result.QueryTimeout

            ' Add parameters, ready to execute.
            cmd.CommandText = result.ProcName

            cmd.Parameters.AddRange(result.SQLParameters.ToArray)

            '' Execute query.
            adapter.SelectCommand = cmd
            ' BeginLoadData suspends notifications, index upkeep and constraints while Fill adds
            ' rows, and EndLoadData restores them.
            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()

            ' Trim the number of rows to the maximum specified, otherwise the system could run out of memory!
            If dt.Rows.Count > result.MaxRows Then
              ' Example: with MaxRows 500 and 620 returned rows, the first 500 are kept and the
              ' entry is marked truncated. With MaxRows 0, any non-empty result becomes an empty
              ' copy of the schema, because CopyToDataTable throws on an empty sequence.
              result.IsMaxRows = True
              dt = If(result.MaxRows > 0, dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable, dt.Clone())
            End If

            ' Set before the entry is cached, so a cached entry found later already has MasterData
            ' and skips the database branch.
            result.MasterData = dt

            ' Add the master data to the cache store.
            CacheItemList.Add(result)

            ' Finalise data access operation.
            result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
          Catch ex As SqlClient.SqlException
            ' SQL errors go in Finalise's fifth argument and all others in its fourth, and neither
            ' is rethrown. An exception from the open, Fill or trimming steps leaves the entry out
            ' of the cache.
            result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
          Catch ex As Exception
            result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
          Finally
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If
          End Try
        End Using

        ' A failed load returns at once and skips the max-rows callback.
        If Not result.Success Then
          Return result
        End If
      End If

      If result.IsMaxRows Then
        ' Raised for truncated entries, whether they were freshly loaded or served from the cache.
        Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(result)
      End If

      Return result
    Finally
      ' Runs on every exit path, including the early return and exceptions from the sweep or the
      ' lookup.
      Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

#End Region

End Class

''' <summary>
''' Request key and result holder. ProductID identifies the cached data set, and the other members
''' that API uses come from Framework.CacheItem.
''' </summary>
Public Class CacheItem
  Inherits Framework.CacheItem

  Public Property ProductID As Integer?

  ''' <summary>
  ''' Overloads hides the base member of the same name. A new list holding one ProductID input
  ''' parameter is built on each read.
  ''' </summary>
  Public Overloads ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim parameters As New List(Of SqlClient.SqlParameter)

      parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, Me.ProductID))

      Return parameters
    End Get
  End Property

  ''' <summary>
  ''' Returns a separate list copied from a fresh SQLParameters read.
  ''' </summary>
  Public Overloads ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim parameters As New List(Of SqlClient.SqlParameter)

      parameters.AddRange(SQLParameters)

      Return parameters
    End Get
  End Property

#Region "CRUD"

  Public Sub New()
    ' Default constructor.
  End Sub

  Public Sub New(ByVal ProductID As Integer?)
    Me.ProductID = ProductID
  End Sub

#End Region

End Class

''' <summary>
''' Each field holds its own name as a string.
''' </summary>
Public Module Fields

  Public CURRENTSTOCKQTY As String = "CURRENTSTOCKQTY"
  Public DAYSSINCELASTSALE As String = "DAYSSINCELASTSALE"
  Public ISOURLOCATION As String = "ISOURLOCATION"
  Public LOCATIONID As String = "LOCATIONID"
  Public LOCATIONNAME As String = "LOCATIONNAME"
  Public NETSTOCKQTY As String = "NETSTOCKQTY"
  Public PENDINGSALEQTY As String = "PENDINGSALEQTY"
  Public PRODUCTFULLNAME As String = "PRODUCTFULLNAME"
  Public PRODUCTID As String = "PRODUCTID"
  Public SALESDAYS As String = "SALESDAYS"
  Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
  Public STOCKTYPEID As String = "STOCKTYPEID"
  Public STOCKTYPENAME As String = "STOCKTYPENAME"
  Public ISBONDED As String = "ISBONDED"

End Module

End Namespace
