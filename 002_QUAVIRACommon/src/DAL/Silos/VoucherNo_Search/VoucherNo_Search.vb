' Runs a voucher search stored procedure for a given search text and keeps each result table in an
' in-memory list of cache items on the API instance. Get first drops expired items, then reuses
' the live item with the latest expiry whose search text matches. Only on a miss does it open a
' connection, fill a DataTable, trim it to the configured row limit and add the item to the list.
' Success or failure is passed to Finalise and returned on the CacheItem rather than thrown, so
' callers check Success.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.VoucherNo_Search

  Public Class API

    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

#Region " ----- Properties ----- "

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "VoucherNo_Search"

    ''' <summary>
    ''' Default property, so api(id) reports whether any item in the list carries that CacheItemID,
    ''' which is the tick count taken when the item was loaded.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property

#End Region

#Region " ----- Constructor ----- "

    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " ----- Methods ----- "

    Public Function [Get](Optional ByVal DBSearchText As String = Nothing) As CacheItem

      Dim ci = New CacheItem(DBSearchText)
      ci.ProcName = "usp_GetVoucherNo_Search"
      ci.RootName = "VoucherNo_Search"
      ci.RootDisplayName = "VoucherNo_Search"
      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try

        ' Remove any cache items that have expired
        For i As Integer = 1 To CacheItemList.Count
          ' The loop bound is read once, so each item present at the start is taken exactly once.
          ' The default backing store is a queue, so unexpired items go back at the end and
          ' expired ones are simply not re-added.
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        ' The match test is the same as the cache item keys
        For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

          ' An item that was cut off at the row limit is matched through ExactMatch, while a
          ' complete item needs plain string equality; because the list is ordered by descending
          ' expiry, the match with the latest expiry wins.
          If cachedItem.IsMaxRows Then

            If GeneralHelpers.ExactMatch(cachedItem.DBSearchText, DBSearchText) Then
              ci = cachedItem
              Exit For
            End If

          Else

            If cachedItem.DBSearchText = DBSearchText Then
              ci = cachedItem
              Exit For
            End If

          End If

        Next

        ' A cache hit already has a filled MasterData, so only a miss reaches the database.
        If ci.MasterData Is Nothing Then

          ' Instantiate the cache item
          ci.CacheItemID = Date.Now.Ticks
          ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetVoucherNo_Search)
          ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetVoucherNo_Search)
          ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetVoucherNo_Search)

          ' Load the data
          Dim conn As New DAL.Framework.Connection
          Dim cmd As SqlCommand
          Dim adapter As New SqlDataAdapter
          Dim dt As New DataTable
          Dim startTicks As Long = Date.Now.Ticks
          ' SQLParameters builds a new list on each read, so the command below receives a
          ' different list from the one stored on the item.
          ci.Parameters = ci.SQLParameters

          Try

            ' Each hook is invoked only when it is set; the matching hide call sits in the outer
            ' Finally, so it runs on every exit, cache hits included.
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' Open the database connection
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                               _appDbCredentials.UserName, _appDbCredentials.Password) Then
              ' A failed connection becomes an exception so that it takes the same Finalise path
              ' as query errors.
              Throw New Exception(conn.ConnectionError)
            End If

            ' Create the command object
            cmd = New SqlCommand With {
              .Connection = conn.Conn,
              .CommandType = Global.System.Data.CommandType.StoredProcedure,
              .CommandTimeout = ci.QueryTimeout,
              .CommandText = ci.ProcName
            }

            ' Add the parameters to the proc
            cmd.Parameters.AddRange(ci.SQLParameters.ToArray())

            ' Execute the procedure and fill the data table
            ' (completely replaces any data that was previously in the table).
            adapter.SelectCommand = cmd
            ' BeginLoadData suspends notifications, index maintenance and constraint checks while
            ' the adapter fills the table.
            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()

            ' Adjust the table if the max row count has been exceeded.
            Dim rowCount As Integer = dt.Rows.Count
            ' MaxRows is nullable, so with no value the comparison is not True and nothing is
            ' trimmed. Example: MaxRows 500 with 650 rows keeps the first 500 and sets IsMaxRows;
            ' MaxRows 0 gives an empty clone, because CopyToDataTable throws on no rows.
            If rowCount > ci.MaxRows Then
              ci.IsMaxRows = True
              dt = If(ci.MaxRows.Value > 0, dt.AsEnumerable.Take(ci.MaxRows.Value).CopyToDataTable, dt.Clone())
            End If

            ' Set up the cache item
            ci.MasterData = dt
            ' Only a fully loaded table enters the cache; an exception before this line leaves the
            ' list unchanged.
            CacheItemList.Add(ci)

            ' Success!
            ci.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

          Catch sqlex As SqlException
            ' SQL errors and other errors go to different Finalise arguments, and neither is
            ' rethrown.
            ci.Finalise(webUserName, startTicks, Nothing, Nothing, sqlex, False)
          Catch ex As Exception
            ci.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
          Finally
            If Not (conn Is Nothing) Then conn.CloseConn()
            conn.Dispose()
            adapter.Dispose()
          End Try

          If Not ci.Success Then
            Return ci
          End If

        End If

        If ci.IsMaxRows Then
          ' Runs for truncated items served from the cache as well as for fresh loads.
          RENNONOR.HandleDALIsMaxRows?.Invoke(ci)
        End If

        Return ci

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

#End Region

  End Class

  Public Class CacheExpiry

  End Class

  Public Class CacheItem

    Inherits DAL.Framework.CacheItem

#Region " ----- Properties ----- "

    ''' <summary>
    ''' Serves both as the only procedure parameter and as the key that Get compares when matching
    ''' cached items.
    ''' </summary>
    Public Property DBSearchText As String

#End Region

#Region " ----- SQL Parameters ----- "

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)

      Get

        Dim parameters = New List(Of SqlParameter)
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))

        Return parameters

      End Get

    End Property

#End Region

#Region " ----- LINQ Parameters ----- "

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)

      Get

        Dim parameters = New List(Of SqlParameter)
        parameters.AddRange(SQLParameters)

        Return parameters

      End Get

    End Property

#End Region

#Region " ----- Constructors ----- "

    Public Sub New()
    End Sub

    Public Sub New(DBSearchText As String)
      Me.DBSearchText = DBSearchText
    End Sub

#End Region

  End Class

  Public Module Fields

    Public CLIENTNAME As String = "CLIENTNAME"
    Public VALUEREMAINING As String = "VALUEREMAINING"
    Public VOUCHERNO As String = "VOUCHERNO"
    Public VOUCHERNOTEXT As String = "VOUCHERNOTEXT"
    Public VOUCHERVALUE As String = "VOUCHERVALUE"
    Public WOOCOMMERCEVOUCHERNO As String = "WOOCOMMERCEVOUCHERNO"

  End Module

End Namespace
