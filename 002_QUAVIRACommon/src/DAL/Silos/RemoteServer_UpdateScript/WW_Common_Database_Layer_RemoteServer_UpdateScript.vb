' Reads the result set of one parameterless stored procedure and keeps it in an in-memory
' collection on the API instance, so later calls can reuse it until it expires. Get first removes
' expired entries from the collection. It then returns the entry that expires last, if one
' remains. Otherwise it opens a connection with the stored credentials, fills a DataTable, trims
' it to the configured row limit and adds the new entry to the collection. The nested CacheItem
' supplies the parameter lists, and the show-hourglass, hide-hourglass and max-rows callbacks on
' RENNONOR are skipped when they are unset.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.RemoteServer_UpdateScript
Public Class API

#Region "Global Variables"
    Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region
#Region "Properties"
    ''' <summary>
    ''' Store shared by every Get call on this instance; as a BlockingCollection it accepts
    ''' concurrent takes and adds, and entries leave it only when Get finds them expired.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "RemoteServer_UpdateScript"

    ''' <summary>
    ''' Does cache id exist in CacheItemList
    ''' </summary>
    ''' <param name="id">MasterDetailID (Long)</param>
    ''' <value>Boolean</value>
    ''' <returns>True / False</returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

#End Region
    ''' <summary>
    ''' Constructor (With args)
    ''' </summary>
    ''' <param name="appDbCredentials">AppCredentials object</param>
    Public Sub New(appDbCredentials As AppDBCredentials)
        Me._appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns either a cached entry or a freshly loaded one; load errors are recorded through the
    ''' item's Finalise and Success rather than thrown, and the outer Finally hides the hourglass on
    ''' every exit, cache hits included.
    ''' </summary>
    Public Function [Get]() As CacheItem

        Dim result As New CacheItem With {
                                            .ProcName = "usp_System_GetRemoteServer_UpdateScript",
                                            .RootName = "RemoteServer_UpdateScript",
                                            .RootDisplayName = "RemoteServer_UpdateScript"
                                            }
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now

        Try
#Region "Get object from cache if exists and valid"
            'Expire Items in the future cache collection.
            For i As Integer = 1 To CacheItemList.Count
                ' The loop runs once per item counted at the start; a BlockingCollection is backed
                ' by a FIFO queue by default, so each item is taken from the front and re-added at
                ' the back only if unexpired. For example, three items of which one has expired
                ' leave two.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'Find newest item
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' The first item in descending ExpiryDateTime order is the one that expires last;
                ' the same object instance goes to every caller that hits the cache.
                result = cachedItem
                Exit For
            Next
#End Region
#Region "Get object from db if not in cache"
            ' A cached entry already carries MasterData, so only the freshly built item without it
            ' reaches the database.
            If result.MasterData Is Nothing Then
                'Define processing variables
                result.CacheItemID = Date.Now.Ticks
                ' Timeout, cache lifetime and row limit are all looked up per procedure from the
                ' data layer's settings.
                result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetRemoteServer_UpdateScript)
                result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetRemoteServer_UpdateScript)
                result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetRemoteServer_UpdateScript)
                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim SQLDataAdapter As New SqlDataAdapter
                Dim SQLDataTable = New DataTable
                Dim startTicks As Long = Date.Now.Ticks
#Region " Parameters "
                ' Each read of SQLParameters builds a new list, so the list stored here and the
                ' array added to the command below are separate instances, both empty.
                result.Parameters = result.SQLParameters
#End Region
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlCommand With {
                                                            .Connection = conn.Conn,
                                                            .CommandType = CommandType.StoredProcedure,
                                                            .CommandTimeout = result.QueryTimeout,
                                                            .CommandText = result.ProcName
                                                            }
                    cmd.Parameters.AddRange(result.SQLParameters.ToArray())
                    SQLDataAdapter.SelectCommand = cmd
                    ' BeginLoadData suspends notifications, index upkeep and constraint checks
                    ' while Fill loads the rows; EndLoadData restores them.
                    SQLDataTable.BeginLoadData()
                    SQLDataAdapter.Fill(SQLDataTable)
                    SQLDataTable.EndLoadData()
                    Dim totalRows As Integer = SQLDataTable.Rows.Count
                    ' If MaxRows is Nothing, the comparison is Nothing and no rows are trimmed.
                    ' For example, 1,200 rows with a MaxRows of 1,000 keeps the first 1,000 rows
                    ' and sets IsMaxRows. A MaxRows of 0 keeps an empty table with the same
                    ' columns.
                    If totalRows > result.MaxRows Then
                        result.IsMaxRows = True
                        ' CopyToDataTable throws on an empty sequence, which is why a limit of
                        ' zero uses Clone to keep only the schema.
                        SQLDataTable = If(result.MaxRows.Value > 0, SQLDataTable.AsEnumerable().Take(result.MaxRows.Value).CopyToDataTable(), SQLDataTable.Clone())
                    End If
                    result.MasterData = SQLDataTable
                    ' The item is cached only after a successful fill; an exception before this
                    ' point leaves the collection unchanged.
                    CacheItemList.Add(result)
                    result.Finalise(webUserName, startTicks)
                Catch sqlEx As SqlException
                    result.Finalise(webUserName, startTicks, , , sqlEx)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, , ex)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    SQLDataAdapter.Dispose()
                End Try
                ' A failed load returns at once and skips the max-rows handler, while the outer
                ' Finally still hides the hourglass.
                If result.Success = False Then
                    Return result
                End If
            End If
#End Region
            ' This also fires for a cached entry that was trimmed when it was first loaded.
            If result.IsMaxRows = True Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(result)
            End If
            Return result
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class

Public Class CacheExpiry

End Class

Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' Builds a new, empty list on every read, so the procedure is called without parameters.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' A separate copy of SQLParameters, so adding to it leaves other lists untouched.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

End Class

Public Module Fields
    ''' <summary>
    ''' The value matches the member's name.
    ''' </summary>
    Public UPDATESCRIPT As String = "UPDATESCRIPT"
End Module
End Namespace
