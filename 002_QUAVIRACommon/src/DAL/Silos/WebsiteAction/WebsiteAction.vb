' Reads the website action table through a stored procedure that takes no parameters and caches it
' in an in-memory list on the API instance. Get drops expired items and returns the remaining item
' with the latest expiry. If none is left, it loads the table, trims it to the configured row
' limit, adds it to the list and passes the outcome to Finalise. Errors are recorded on the
' returned item, not thrown, so callers must check Success.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.WebsiteAction

  Public Class API

    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

#Region " ----- Properties ----- "

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "WebsiteAction"

    ''' <summary>
    ''' Default property, so api(id) reports whether any item in the list has that CacheItemID,
    ''' which is the tick count taken at load time.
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

    Public Function [Get]() As CacheItem

      Dim ci = New CacheItem()
      ci.ProcName = "usp_System_GetWebsiteAction"
      ci.RootName = "WebsiteAction"
      ci.RootDisplayName = "WebsiteAction"
      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try

        ' Remove any cache items that have expired
        For i As Integer = 1 To CacheItemList.Count
          ' The bound is read once, and items come from the front of the default queue, so each
          ' starting item is checked once and only unexpired ones are put back.
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next

        ' Only one cache item should exist here.
        For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

          ' With no parameters every item answers the same query, so the first item in descending
          ' expiry order is reused unconditionally.
          ci = cachedItem

          Exit For

        Next

        ' A freshly constructed item has no MasterData, so reaching this block means the list held
        ' nothing reusable.
        If ci.MasterData Is Nothing Then

          ' Instantiate the cache item
          ci.CacheItemID = Date.Now.Ticks
          ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetWebsiteAction)
          ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetWebsiteAction)
          ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetWebsiteAction)

          ' Load the data
          Dim conn As New DAL.Framework.Connection
          Dim cmd As SqlCommand
          Dim adapter As New SqlDataAdapter
          Dim dt As New DataTable
          Dim startTicks As Long = Date.Now.Ticks
          ci.Parameters = ci.SQLParameters

          Try

            ' The hide call is in the outer Finally, so it also runs when Get returns early on
            ' failure.
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' Open the database connection
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                               _appDbCredentials.UserName, _appDbCredentials.Password) Then
              ' A failed connection is turned into an exception so that Finalise records it like
              ' any query error.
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
            dt.BeginLoadData()
            adapter.Fill(dt)
            dt.EndLoadData()

            ' Adjust the table if the max row count has been exceeded.
            Dim rowCount As Integer = dt.Rows.Count
            ' A MaxRows with no value makes this test not True, so nothing is trimmed; a value of
            ' 0 gives an empty clone, since CopyToDataTable throws on no rows.
            If rowCount > ci.MaxRows Then
              ci.IsMaxRows = True
              dt = If(ci.MaxRows.Value > 0, dt.AsEnumerable.Take(ci.MaxRows.Value).CopyToDataTable, dt.Clone())
            End If

            ' Set up the cache item
            ci.MasterData = dt
            ' The item is cached only after a successful fill; any exception skips this line and
            ' leaves the list as it was.
            CacheItemList.Add(ci)

            ' Success!
            ci.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

          Catch sqlex As SqlException
            ci.Finalise(webUserName, startTicks, Nothing, Nothing, sqlex, False)
          Catch ex As Exception
            ci.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
          Finally
            If Not (conn Is Nothing) Then conn.CloseConn()
            conn.Dispose()
            adapter.Dispose()
          End Try

          ' A failed load skips the max-rows hook and returns the item with its recorded error.
          If Not ci.Success Then
            Return ci
          End If

        End If

        If ci.IsMaxRows Then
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

#Region " ----- SQL Parameters ----- "

    ''' <summary>
    ''' Returns a new empty list, so the procedure is called with no parameters and ci.Parameters is
    ''' always empty.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)

      Get

        Return New List(Of SqlParameter)

      End Get

    End Property

#End Region

#Region " ----- LINQ Parameters ----- "

    ''' <summary>
    ''' Always empty, because it is filled only from SQLParameters.
    ''' </summary>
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

#End Region

  End Class

  ''' <summary>
  ''' Column names of the table the procedure returns, for reading rows from MasterData.
  ''' </summary>
  Public Module Fields

    Public ADDEDBYUSERDISPLAYNAME As String = "ADDEDBYUSERDISPLAYNAME"
    Public ADDEDDATETIME As String = "ADDEDDATETIME"
    Public ISWEBSITEOFFLINE As String = "ISWEBSITEOFFLINE"

  End Module

End Namespace
