Imports System.Data.SqlClient
Imports System.Threading
Imports System.ComponentModel

Namespace DAL.Silos.DeliveryMethod_List

  Public Class API

#Region "Properties"

    Friend property CacheItemList As new Concurrent.BlockingCollection(Of CacheItem)
    Friend property CacheName As String = "DeliveryMethod_List"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Public readonly Property CacheExists( Byval id As Long ) As Boolean
      Get
        Return CacheItemList.Where( Function( item ) item.CacheItemID = id ).Any()
      End Get
    End Property

    Private ReadOnly _appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials

#End Region

#Region "Constructors"

    Public Sub New( appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials )
      _appDbCredentials = appDbCredentials
    End Sub


#End Region

#Region "Methods"

    ''' <summary>
    ''' For a Boolean, Nothing means False, so calling without an argument is the same as passing
    ''' False.
    ''' </summary>
    Public Function [Get]( Optional IsActive As Boolean = Nothing ) As CacheItem

   	  'declare variables
      Dim adapter As SqlDataAdapter
      Dim DT As DataTable
      Dim conn As QUAVIRA.Common.DAL.Framework.Connection
      Dim cmd As SqlCommand
      Dim ProfilingID As Long

      Dim CacheItem As New CacheItem( IsActive )

      'setup the Silo variables
      CacheItem.ProcName = "usp_GetDeliveryMethod_List"
      CacheItem.RootName = "DeliveryMethod_List"
      CacheItem.RootDisplayName = "DeliveryMethod_List"

      Dim ErrorMessage As String = Nothing

      'we only want to clean the cache periodically
      QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        'clean any expired items
        Dim PendingCount As Integer = CacheItemList.Count
        For i As Integer = 1 To PendingCount
          Dim TakenItem As CacheItem = Nothing
          If Not CacheItemList.TryTake( TakenItem ) Then Exit For
          If TakenItem.ExpiryDateTime <= DateTime.Now Then Continue For
          CacheItemList.Add( TakenItem )
        Next

        'they could be more than one entry, but the specified one or the max rows one
        For Each item In (From x In CacheItemList
                          Order By x.ExpiryDateTime Descending)
          'dont check database values for max rows
          If item.IsMaxRows Then
            'if the Max rows is within the cache time
            If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch( item.IsActive, IsActive ) Then
              ' Entries are visited newest expiry first, so the most recently loaded match is the
              ' one reused. A truncated entry is reused only for the exact same IsActive value.
              CacheItem = item
              Exit For
            End If
          Else
            'ccheck matching parameters (if any)
            If item.IsActive Then
              ' An entry loaded with IsActive False is reused for any request. ApplyLinq applies
              ' the requested IsActive filter afterwards.
              If item.IsActive <> IsActive Then Continue For
            End If
            CacheItem = item
            Exit For
          End If
        Next

        ' MasterData is still Nothing only when no cached entry matched.
        If CacheItem.MasterData Is Nothing Then

          'setup the timer and profiling details
          CacheItem.CacheItemID = DateTime.Now.Ticks

          ' The same setting key is passed for timeout, expiry and max rows.
          CacheItem.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout( Constants.Enums.DBProcData.usp_GetDeliveryMethod_List )
          CacheItem.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins( Constants.Enums.DBProcData.usp_GetDeliveryMethod_List )
          CacheItem.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows( Constants.Enums.DBProcData.usp_GetDeliveryMethod_List )

          conn = New QUAVIRA.Common.DAL.Framework.Connection
          adapter = New SqlDataAdapter
          DT = New DataTable
          ProfilingID = DateTime.Now.Ticks


          CacheItem.Parameters = CacheItem.SQLParameters

          Try
            QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.
              Invoke()

            'open the connection
            If Not conn.OpenConn( _appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password ) Then Throw New Exception( conn.ConnectionError )

            'setup the command
            cmd = New SqlCommand With {
             .Connection = conn.Conn,
             .CommandType = CommandType.StoredProcedure,
             .CommandTimeout = CacheItem.QueryTimeout,
             .CommandText = CacheItem.ProcName}
            cmd.Parameters.AddRange( CacheItem.SQLParameters.ToArray )

            'setup the adapter
            adapter.SelectCommand = cmd

            'load the data
            DT.BeginLoadData()
            adapter.Fill( DT )
            DT.EndLoadData()

            'dont cache the whole thing if were over max rows
            If DT.Rows.Count > CacheItem.MaxRows Then
              ' If MaxRows is Nothing, the comparison above gives Nothing, which If treats as
              ' False, so nothing is truncated. Example: 1,200 rows with MaxRows 1,000 keeps the
              ' first 1,000 rows and marks the entry as truncated.
              CacheItem.IsMaxRows = True
              DT = If(CacheItem.MaxRows.Value > 0, DT.AsEnumerable.Take( CacheItem.MaxRows.Value ).CopyToDataTable, DT.Clone())
            End If

            'copy the dt to the cache item
            CacheItem.MasterData = DT

            ' Reached only after a successful fill, so a failed load is never cached and the next
            ' call queries the database again.
            CacheItemList.Add( CacheItem )

            CacheItem.Finalise( ErrorMessage, ProfilingID, Nothing, Nothing, Nothing, False )
          Catch SQLex As SqlException
            CacheItem.Finalise( ErrorMessage, ProfilingID, Nothing, Nothing, SQLex, False )
          Catch ex As Exception
            CacheItem.Finalise( ErrorMessage, ProfilingID, Nothing, ex, Nothing, False )
          Finally
            If conn IsNot Nothing Then conn.CloseConn()
            conn.Dispose()
            adapter.Dispose()
          End Try

          ' On failure the uncached item is returned with its error, skipping the max rows handler
          ' and ApplyLinq.
          If Not CacheItem.Success Then Return CacheItem

        End If

        If CacheItem.IsMaxRows Then
          ' Raised for cache hits as well as fresh loads whenever the entry was truncated.
          QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke( CacheItem )
        End If

        'standard cache return to the client
        Return CacheItem.ApplyLinq( IsActive )

      Finally
        ' Runs on every path, including cache hits where ShowDALHourGlass was never invoked.
        QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.
          Invoke()

      End Try

    End Function
#End Region

  End Class

  Public Class CacheExpiry

  End Class

End Namespace
