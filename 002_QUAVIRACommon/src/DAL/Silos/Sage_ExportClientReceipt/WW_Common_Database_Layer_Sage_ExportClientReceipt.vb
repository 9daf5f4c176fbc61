' Loads the rows of one parameterless stored procedure for a client-receipt export and caches them
' on the API instance until they expire. Each Get call first sweeps expired entries out of the
' cache, then returns the entry that expires last. Only when no entry is left does it query the
' database, cap the rows at the configured limit and store the new entry. Load errors are recorded
' on the returned item through Finalise and Success instead of being thrown. The nested CacheItem
' provides empty parameter lists, and Fields holds name strings.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Sage_ExportClientReceipt
Public Class API

#Region "Global Variables"
    Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region
#Region "Properties"
    ''' <summary>
    ''' Holds the entries shared by all Get calls on this instance; thread-safe takes and adds let
    ''' concurrent callers sweep and refill it.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Sage_ExportClientReceipt"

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
    ''' Hands back a cached or newly loaded item and never throws for load errors; the caller must
    ''' check Success, and the hourglass is hidden in the outer Finally whichever path is taken.
    ''' </summary>
    Public Function [Get]() As CacheItem

        Dim result As New CacheItem With {
                                            .ProcName = "usp_GetSage_ExportClientReceipt",
                                            .RootName = "Sage_ExportClientReceipt",
                                            .RootDisplayName = "Sage_ExportClientReceipt"
                                            }
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now

        Try
#Region "Get object from cache if exists and valid"
            'Expire Items in the future cache collection.
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' One pass per item present when the loop began: with the default queue ordering,
                ' each item is removed from the front and put back at the end only if its
                ' ExpiryDateTime is still ahead of now, so expired items drop out.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'Find newest item
            For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Taking only the first item of the descending sort selects the entry with the
                ' latest expiry; callers then share that same instance.
                result = cachedItem
                Exit For
            Next
#End Region
#Region "Get object from db if not in cache"
            ' A cache hit already has MasterData, so this branch runs only for the new, empty item
            ' built at the top.
            If result.MasterData Is Nothing Then
                'Define processing variables
                result.CacheItemID = Date.Now.Ticks
                ' Per-procedure settings from the data layer decide the command timeout, how long
                ' the entry stays cached, and the row cap.
                result.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSage_ExportClientReceipt)
                result.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSage_ExportClientReceipt)
                result.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSage_ExportClientReceipt)
                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim SQLDataAdapter As New SqlDataAdapter
                Dim SQLDataTable = New DataTable
                Dim startTicks As Long = Date.Now.Ticks
#Region " Parameters "
                ' SQLParameters returns a new empty list on every read, so this list and the one
                ' later copied into the command are distinct objects.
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
                    ' Notifications, index maintenance and constraints are paused during Fill and
                    ' resumed by EndLoadData.
                    SQLDataTable.BeginLoadData()
                    SQLDataAdapter.Fill(SQLDataTable)
                    SQLDataTable.EndLoadData()
                    Dim totalRows As Integer = SQLDataTable.Rows.Count
                    ' A Nothing MaxRows compares as Nothing and trims nothing. For example, 5,000
                    ' rows with a MaxRows of 2,000 keeps the first 2,000 rows and sets IsMaxRows.
                    ' With a MaxRows of 0, an empty table with the same columns is kept.
                    If totalRows > result.MaxRows Then
                        result.IsMaxRows = True
                        ' With a positive cap the first rows are copied into a new table;
                        ' CopyToDataTable cannot take an empty sequence, so a cap of zero falls
                        ' back to a schema-only Clone.
                        SQLDataTable = If(result.MaxRows.Value > 0, SQLDataTable.AsEnumerable().Take(result.MaxRows.Value).CopyToDataTable(), SQLDataTable.Clone())
                    End If
                    result.MasterData = SQLDataTable
                    ' The entry enters the cache only once the fill has completed; any exception
                    ' earlier jumps to a catch and nothing is stored.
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
                ' On failure the item returns early without reaching the max-rows handler; the
                ' hourglass is still hidden by the outer Finally.
                If result.Success = False Then
                    Return result
                End If
            End If
#End Region
            ' Cached items keep the IsMaxRows flag set at load time, so a trimmed cached entry
            ' triggers the handler again.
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
    ''' Each read creates a new, empty list, so the command receives no parameters.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Copies SQLParameters into a separate list that can be changed without affecting others.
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
    ''' Each constant's value matches its member name.
    ''' </summary>
    Public ACCOUNT_REF As String = "ACCOUNT_REF"
    Public BANK_CODE As String = "BANK_CODE"
    ''' <summary>
    ''' The brackets let Date, a Visual Basic keyword, serve as a member name.
    ''' </summary>
    Public [DATE] As String = "DATE"
    Public DEPT_NUMBER As String = "DEPT_NUMBER"
    Public DETAILS As String = "DETAILS"
    Public ERRORTEXT As String = "ERRORTEXT"
    Public ID As String = "ID"
    Public INTERNAL_REF As String = "INTERNAL_REF"
    Public INV_REF As String = "INV_REF"
    Public ISFAILED As String = "ISFAILED"
    Public NET_AMOUNT As String = "NET_AMOUNT"
    Public NOMINAL_CODE As String = "NOMINAL_CODE"
    Public RECEIPTDATE As String = "RECEIPTDATE"
    Public TAX_CODE As String = "TAX_CODE"
    Public TYPE As String = "TYPE"
End Module
End Namespace
