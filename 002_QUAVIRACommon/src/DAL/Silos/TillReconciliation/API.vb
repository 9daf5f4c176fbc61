' Reads, saves and deletes till reconciliation records through stored procedures, keeping fetched
' results in CacheItemList. Get drops expired items, reuses the matching cached item with the
' latest expiry, and only on a miss opens a Connection, fills a DataTable, caps it at the
' configured row limit and caches it. Save and Delete always go to the database, and from their
' Finally blocks call CacheExpiry to clear the TillReconciliation and TillReconciliation_List
' caches. Each result is passed through Finalise, and callers read Success from it rather than
' catching exceptions.
Option Explicit On
Imports System.Collections.Concurrent, System.Collections.Generic, System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.TillReconciliation

  Public Class API

#Region " Properties "
    ''' <summary>
    ''' Server, database, user name and password handed to Connection.OpenConn on every database
    ''' call; set once by the constructor.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TillReconciliation"
#End Region

#Region " CacheExists "
    ''' <summary>
    ''' Default property, so api(id) reads it. True when at least one cached item has this ID, so a
    ''' duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' CacheItemID comes from DateTime.Now.Ticks in Get, so an item is looked up by the tick
        ' value it was stored with.
        Return (From item In CacheItemList Where item.CacheItemID = id).Any()
      End Get
    End Property
#End Region

#Region " Constructors "
    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region " Get: Get a single TillReconciliation record "
    ''' <summary>
    ''' A Nothing ID is matched and sent like any other value. A failed fetch returns its item with
    ''' Success False and is not cached.
    ''' </summary>
    Public Function [Get](Optional TillReconciliationID As Integer? = Nothing) As CacheItem

      ' Fresh item for a miss; the search below swaps in the cached item on a hit.
      Dim ci As CacheItem = New CacheItem(TillReconciliationID)
      ci.ProcName = "usp_GetTillReconciliation"

      ci.RootName = "TillReconciliation"
      ci.RootDisplayName = "TillReconciliation"


      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      ' The outer Try makes HideDALHourGlass run on every exit, including cache hits that never
      ' showed it.
      Try


        ' Expire items in cache that have passed their expiry time

        For i As Integer = 1 To CacheItemList.Count
          Dim taken As CacheItem = Nothing
          ' BlockingCollection is FIFO by default, so taking Count items cycles each once and
          ' re-adds only those whose ExpiryDateTime is still ahead, e.g. three items with one
          ' expired leave two.
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next


        ' Check whether the method results already exist

        For Each item In From x In Me.CacheItemList Order By x.ExpiryDateTime Descending

          ' Both branches match on ID alone through GeneralHelpers.ExactMatch, so a truncated
          ' result is reused like a complete one; the match with the latest ExpiryDateTime wins.
          If item.IsMaxRows Then

            If GeneralHelpers.ExactMatch(item.TillReconciliationID, TillReconciliationID) Then

              ci = item

              Exit For

            End If

          Else

            If GeneralHelpers.ExactMatch(item.TillReconciliationID, TillReconciliationID) Then

              ci = item

              Exit For

            End If

          End If

        Next


        ' If method result doesn't already exist, call the DB

        If ci.MasterData Is Nothing Then

          ' Prepare for the call

          ci.CacheItemID = DateTime.Now.Ticks
          ' Timeout, expiry minutes and row cap are looked up for this procedure in
          ' RENNONOR.DataLayer; the tick-based CacheItemID set above is the key CacheExists tests.
          ci.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTillReconciliation)
          ci.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTillReconciliation)
          ci.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTillReconciliation)

          Dim conn As New Connection
          Dim cmd As SqlCommand
          Dim adapter As New SqlDataAdapter
          Dim l_DataTable As New DataTable

          ' Taken before the connection opens, so the span given to Finalise includes opening it.
          Dim startTicks As Long = DateTime.Now.Ticks

          ' SQLParameters builds a new list on each read, so this list and the one added to the
          ' command are separate.
          ci.Parameters = ci.SQLParameters

          Try
            ' Shown only on a cache miss; the null-conditional call does nothing when no handler
            ' is set.
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' Open the DB connection

            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                                         _appDbCredentials.UserName, _appDbCredentials.Password) Then

              ' A failed open becomes a general Exception carrying ConnectionError, so Finalise
              ' records it and the fetch returns unsuccessful.
              Throw New Exception(conn.ConnectionError)

            End If


            ' Prepare and call the procedure

            cmd = New SqlCommand With
              {
                .Connection = conn.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = ci.QueryTimeout,
                .CommandText = ci.ProcName
              }

            cmd.Parameters.AddRange(ci.SQLParameters.ToArray)

            adapter.SelectCommand = cmd

            l_DataTable.BeginLoadData()
            adapter.Fill(l_DataTable)
            l_DataTable.EndLoadData()

            ' Deal with returned rows

            Dim l_ReturnedRows As Integer = l_DataTable.Rows.Count

            ' With MaxRows 500 and 620 rows returned, IsMaxRows is set and the first 500 are kept;
            ' exactly 500 rows is not flagged.
            If l_ReturnedRows > ci.MaxRows Then

              ci.IsMaxRows = True
              ' CopyToDataTable throws on an empty sequence, so a MaxRows of 0 with any rows
              ' returned ends in the general catch.
              l_DataTable = (From r In l_DataTable.AsEnumerable Take ci.MaxRows).CopyToDataTable
            End If

            ' Save the method result, and add cache item

            ci.MasterData = l_DataTable
            ' Added before Finalise, so only a fetch that got this far is cached; earlier failures
            ' leave the list untouched.
            Me.CacheItemList.Add(ci)

            ' Finalise

            ci.Finalise(webUserName, startTicks)

          Catch ex As SqlException
            ' A SqlException goes in Finalise's fifth argument, any other exception in the fourth.
            ci.Finalise(webUserName, startTicks, , , ex)

          Catch ex As Exception
            ci.Finalise(webUserName, startTicks, , ex)

          Finally

            ' Close the DB connection and tidy up
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If
            conn.Dispose()
            adapter.Dispose()

          End Try


          ' If the procedure failed, return the result to the caller

          If Not ci.Success Then

            ' Returns before the max-rows handler, with nothing added to the cache.
            Return ci
          End If

        End If


        ' Handle data truncation

        If ci.IsMaxRows Then
          ' Runs for fresh and cached truncated results alike.
          RENNONOR.HandleDALIsMaxRows?.Invoke(ci)
        End If

        ' Return the results

        Return ci

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function
#End Region

#Region " Save: Save a single TillReconciliation record "
    ''' <summary>
    ''' Sends all ten values to usp_SaveTillReconciliation; ReturnValue is the ID the procedure
    ''' writes back.
    ''' </summary>
    Public Function Save(CardsActualBalance As Decimal?,
                         CashActualBalance As Decimal?,
                         CashBanked As Decimal?,
                         CashFromSafe As Decimal?,
                         CashSpent As Decimal?,
                         CashToSafe As Decimal?,
                         ChequesActualBalance As Decimal?,
                         ChequesBanked As Decimal?,
                         Notes As String,
                         TillReconciliationID As Integer?) As ProcResult

      Dim parameters As New List(Of SqlParameter)

      Const cl_ProcName As String = "usp_SaveTillReconciliation"

      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try

        parameters.Add(Helpers.ParameterHelper.CreateParameter("CardsActualBalance", SqlDbType.Money, ParameterDirection.Input, CardsActualBalance))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("CashActualBalance", SqlDbType.Money, ParameterDirection.Input, CashActualBalance))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("CashBanked", SqlDbType.Money, ParameterDirection.Input, CashBanked))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("CashFromSafe", SqlDbType.Money, ParameterDirection.Input, CashFromSafe))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("CashSpent", SqlDbType.Money, ParameterDirection.Input, CashSpent))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("CashToSafe", SqlDbType.Money, ParameterDirection.Input, CashToSafe))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("ChequesActualBalance", SqlDbType.Money, ParameterDirection.Input, ChequesActualBalance))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("ChequesBanked", SqlDbType.Money, ParameterDirection.Input, ChequesBanked))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
        ' InputOutput so the procedure can hand back the record ID, read after execution.
        parameters.Add(Helpers.ParameterHelper.CreateParameter("TillReconciliationID", SqlDbType.Int, ParameterDirection.InputOutput, TillReconciliationID))

        Dim result As New ProcResult With {.ProcName = cl_ProcName,
                                                 .RootName = "TillReconciliation",
                                                 .Parameters = parameters,
                                                 .ProcType = ProcType.SAVE}

        ' Shown only after the parameters are built, yet the outer Finally hides it on every exit.
        RENNONOR.ShowDALHourGlass?.Invoke()
        Dim conn As New Connection
        Dim cmd As SqlCommand
        Dim startTicks As Long = Date.Now.Ticks

        Try
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                                       _appDbCredentials.UserName, _appDbCredentials.Password) Then

            Throw New Exception(conn.ConnectionError)

          End If

          cmd = New SqlCommand With
            {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveTillReconciliation),
              .CommandText = result.ProcName
            }

          cmd.Parameters.AddRange(parameters.ToArray)
          cmd.ExecuteNonQuery()

          ' A DBNull ID counts as failure: the throw lands in the general catch, so Finalise
          ' records it and ReturnValue stays unset. The lookup needs the parameter to be named
          ' "@TillReconciliationID"; otherwise the indexer throws and is caught the same way.
          If cmd.Parameters("@TillReconciliationID").Value Is DBNull.Value Then

            Throw New Exception("No value was returned for TillReconciliationID")

          Else

            result.ReturnValue = cmd.Parameters("@TillReconciliationID").Value

          End If

          result.Finalise(webUserName, startTicks)

        Catch ex As SqlException
          result.Finalise(webUserName, startTicks, , , ex)

        Catch ex As Exception
          result.Finalise(webUserName, startTicks, , ex)

        Finally
          ' In Finally, so both caches are cleared even when the save failed, before the
          ' connection closes.
          CacheExpiry.ExpireSaveRelatedCache()
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()

        End Try

        Return result

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function
#End Region

#Region " Delete: Delete a single TillReconciliation record "
    ''' <summary>
    ''' The ID is the only input and nothing is read back, so success rests on ExecuteNonQuery not
    ''' throwing.
    ''' </summary>
    Public Function Delete(ByVal TillReconciliationID As Integer?) As ProcResult

      Dim parameters As New List(Of SqlParameter)

      Const cl_ProcName As String = "usp_DeleteTillReconciliation"

      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try

        parameters.Add(Helpers.ParameterHelper.CreateParameter("TillReconciliationID", SqlDbType.Int, ParameterDirection.Input, TillReconciliationID))

        Dim result As New ProcResult With {.ProcName = cl_ProcName,
                                                 .RootName = "TillReconciliation",
                                                 .Parameters = parameters,
                                                 .ProcType = ProcType.DELETE}

        RENNONOR.ShowDALHourGlass?.Invoke()
        Dim conn As New Connection

        Dim cmd As SqlCommand
        Dim startTicks As Long = Date.Now.Ticks

        Try
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                                       _appDbCredentials.UserName, _appDbCredentials.Password) Then

            Throw New Exception(conn.ConnectionError)

          End If

          cmd = New SqlCommand With
            {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteTillReconciliation),
              .CommandText = result.ProcName
            }

          cmd.Parameters.AddRange(parameters.ToArray)
          cmd.ExecuteNonQuery()

          result.Finalise(webUserName, startTicks)

        Catch ex As SqlException
          result.Finalise(webUserName, startTicks, , , ex)

        Catch ex As Exception
          result.Finalise(webUserName, startTicks, , ex)

        Finally

          ' Same two caches as a save, cleared even when the delete failed.
          CacheExpiry.ExpireDeleteRelatedCache()
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()

        End Try

        Return result

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function
#End Region

  End Class

End Namespace
