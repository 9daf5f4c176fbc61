' Caches the full movement-type list loaded from the parameterless usp_GetMovementType procedure.
' Get sweeps expired entries out of the shared CacheItemList and returns the entry with the latest
' expiry if one remains. Otherwise it loads the table, caps it at the configured row limit and
' adds it to the list. The CacheItem subclass supplies an empty parameter list, and Fields names
' the result's two columns.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.Collections.Concurrent

Namespace DAL.Silos.MovementType

#Region "MOVEMENTTYPE_Cache"

  Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' The sweep in Get removes and re-adds entries; a hit returns the stored instance itself, so
    ''' callers share it.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "MovementType"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True. Each
    ''' entry takes its ID from Date.Now.Ticks when it is loaded.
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

    Public Function [Get]() As CacheItem
      Dim newItem As New CacheItem

      With newItem
        .ProcName = "usp_GetMovementType"
        .RootName = "MovementType"
        .RootDisplayName = "MovementType"

      End With

      Dim webUserName As String = Nothing

      Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now


      Try
        ' Takes Count entries one by one and re-adds only unexpired ones, so each entry present at
        ' the start is checked once.
        For i As Integer = 1 To CacheItemList.Count
          Dim outItem As CacheItem = Nothing
          If CacheItemList.TryTake(outItem) AndAlso outItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(outItem)
        Next
        ' With no filters, any unexpired entry answers the call, and the one with the latest
        ' expiry is taken.
        For Each item In CacheItemList.OrderByDescending(Function(i As CacheItem) i.ExpiryDateTime)
          newItem = item
          Exit For
        Next

        ' Nothing here means the list was empty after the sweep.
        If newItem.MasterData Is Nothing Then

          newItem.CacheItemID = Date.Now.Ticks
          newItem.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovementType)
          newItem.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovementType)
          newItem.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovementType)

          Dim conn As New Framework.Connection
          Dim cmd As System.Data.SqlClient.SqlCommand
          Dim adapter As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable
          Dim startTicks As Long = Date.Now.Ticks

          newItem.Parameters = newItem.SQLParameters

          Try
            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            ' A failed open becomes an exception so that Finalise records the error.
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

            ' Example: with MaxRows 200 and 250 rows, the first 200 are kept and IsMaxRows is set;
            ' later calls return that truncated entry until it expires.
            If rowCount > newItem.MaxRows Then
              newItem.IsMaxRows = True
              dt = (From row In dt.AsEnumerable Take CInt(newItem.MaxRows)).CopyToDataTable
            End If

            newItem.MasterData = dt

            ' Reached only after a successful fill, so failures are not cached.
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

          ' Failure returns without the max-rows callback; the outer Finally still hides the
          ' hourglass.
          If Not newItem.Success Then Return newItem

        End If


        If newItem.IsMaxRows Then Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(newItem)


        ' Returned as loaded or cached; unlike the movement query, no filtering follows.
        Return newItem
      Finally
        Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

  Public Class CacheExpiry

  End Class

  Public Class CacheItem : Inherits Framework.CacheItem

    ''' <summary>
    ''' Builds a new, empty list on each read, since the procedure is called without parameters.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
      Get
        Dim parameters As New List(Of SqlClient.SqlParameter)

        Return parameters
      End Get
    End Property

    ''' <summary>
    ''' Copies SQLParameters into a new list, so it is empty here too.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim parameters As New List(Of SqlClient.SqlParameter)
        parameters.AddRange(SQLParameters)
        Return parameters
      End Get
    End Property

  End Class

#End Region

  ''' <summary>
  ''' Column names used with the movement-type data table.
  ''' </summary>
  Public Module Fields

    Public MOVEMENTTYPEID As String = "MOVEMENTTYPEID"
    Public MOVEMENTTYPENAME As String = "MOVEMENTTYPENAME"

  End Module

End Namespace
