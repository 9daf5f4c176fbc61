' Caches the result of usp_GetBondedPickListType, which takes no parameters. The CacheItem
' subclass supplies an empty parameter list, and API.Get reuses any live cached item before
' querying. When nothing is cached, Get fetches the rows, trims them to MaxRows, caches them and
' reports the outcome through Finalise. Expired items are purged first by draining the collection
' and re-adding survivors.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BondedPickListType
''' <summary>
''' Cache entry for the type list. Both parameter properties yield empty lists because the procedure
''' takes no arguments.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Properties "

        ''' <summary>
        ''' Shadows the base member by name. It returns a new empty list on each read, so the
        ''' procedure is called with no arguments.
        ''' </summary>
        Public Overloads ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Copies SQLParameters, so this list is empty too.
        ''' </summary>
        Public Overloads ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)
                parameters.AddRange(SQLParameters)
                Return parameters
            End Get
        End Property

#End Region

End Class   

''' <summary>
''' Holds the BondedPickListType cache for this instance and serves Get from it.
''' </summary>
Public Class API

#Region " Properties For Caching "

    ''' <summary>
    ''' Each API object has its own cache. Items are only added after a successful fill.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "BondedPickListType"
    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

#End Region

#Region " Public Functions And Subs "

    Private ReadOnly _appDbCredentials As AppDBCredentials


    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns a cached or freshly loaded item. Query failures come back recorded on the item, not
    ''' thrown.
    ''' </summary>
    Public Function [Get]() As CacheItem

        'Set Defaults
        Dim procName As String = "usp_GetBondedPickListType"
        ' No ID is passed, because every call asks for the same unparameterised result.
        Dim masterCacheItem As New CacheItem()
        masterCacheItem.ProcName = procName
        masterCacheItem.RootName = "BondedPickListType"
        masterCacheItem.RootDisplayName = "BondedPickListType"
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now

        Try

            'Remove any cache items that has expired
            Dim toDelete = From item In CacheItemList
                           Where item.ExpiryDateTime <= Date.Now
            ' The purge runs only when at least one item has expired. It then drains the whole
            ' collection, so during the drain other callers see an empty cache.
            If toDelete.Any() Then
                Dim keepItems As New List(Of CacheItem)
                Dim takenItem As CacheItem = Nothing
                While CacheItemList.TryTake(takenItem)
                    ' Expiry is checked again against a fresh Date.Now, so an item that expires
                    ' between the check above and the drain is dropped too.
                    If takenItem.ExpiryDateTime > Date.Now Then keepItems.Add(takenItem)
                End While
                For Each kItem In keepItems
                    CacheItemList.Add(kItem)
                Next
            End If

            'Get the first successful cache item ordered by ExpiryDateTime, ensuring succesful caches take preference
            Dim cacheItems = From item In CacheItemList
                             Order By item.ExpiryDateTime Descending
            ' With no parameters any cached item fits, so the one with the latest expiry is taken.
            For Each item In cacheItems
                masterCacheItem = item
                Exit For
            Next

            'Check if we have something in the cache
            If masterCacheItem.MasterData Is Nothing Then

                ' The tick count gives the new entry the ID that CacheExists looks for.
                masterCacheItem.CacheItemID = Date.Now.Ticks
                masterCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetBondedPickListType)
                masterCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetBondedPickListType)
                masterCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetBondedPickListType)

                ' Nothing in the cache - reload data from the database
                Dim conn As New Framework.Connection
                Dim cmd As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim tblDB As New DataTable
                Dim startTicks As Long = Date.Now.Ticks

                masterCacheItem.Parameters = masterCacheItem.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' Create DB connection object 
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    ' Create command and parameters
                    cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = masterCacheItem.QueryTimeout, .CommandText = masterCacheItem.ProcName}
                    cmd.Parameters.AddRange(masterCacheItem.SQLParameters.ToArray)
                    adapter.SelectCommand = cmd

                    tblDB.BeginLoadData()
                    adapter.Fill(tblDB)
                    tblDB.EndLoadData()

                    Dim rowCount As Integer = tblDB.Rows.Count

                    'Check if too many rows are being returned, and if so, don't return all rows, just the allowable amount
                    If rowCount > masterCacheItem.MaxRows Then
                        masterCacheItem.IsMaxRows = True
                        ' For example, MaxRows 100 with 120 rows keeps the first 100. MaxRows 0
                        ' keeps only the column layout.
                        tblDB = If(masterCacheItem.MaxRows > 0, tblDB.AsEnumerable.Take(masterCacheItem.MaxRows).CopyToDataTable, tblDB.Clone())
                    End If

                    ' MasterData is assigned before the Add, so a cached item is always a hit on
                    ' the next call.
                    masterCacheItem.MasterData = tblDB

                    'cache the item
                    CacheItemList.Add(masterCacheItem)

                    'Finalise the cache item
                    masterCacheItem.Finalise(webUserName, startTicks)

                Catch ex As SqlException
                    masterCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
                Catch ex As Exception
                    masterCacheItem.Finalise(webUserName, startTicks, Nothing, ex)
                Finally
                    ' Free resources
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' A failed load is returned without the max-rows callback and is not in the cache.
                If Not masterCacheItem.Success Then Return masterCacheItem

            End If

            ' Cache hits also raise this, so a truncated cached result is reported on every call.
            If masterCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(masterCacheItem)

            Return masterCacheItem

        Finally
            ' This runs even on cache hits, where the hourglass was never shown.
            RENNONOR.HideDALHourGlass?.Invoke
        End Try

    End Function
#End Region

End Class
End Namespace
