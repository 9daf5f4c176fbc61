' Fetches locations for a bonded pick-list type through a stored procedure and keeps the results
' in an in-memory cache that belongs to each API instance. Get first drops expired items and
' reuses a cached item whose BondedPickListTypeID matches. Only on a miss does it run
' usp_GetLocation_ByBondedPickListType, cap the rows at MaxRows, cache the item and finalise it.
' The hourglass and max-rows callbacks on RENNONOR are skipped when they are unset.
Namespace DAL.Silos.Location_ByBondedPickListType


    Public Class API

#Region "Member Variables"

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#End Region

#Region "Properties"

        ''' <summary>
        ''' Thread-safe store of loaded items. Get removes expired items from it and adds each new
        ''' load.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Location_ByBondedPickListType"

        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        ReadOnly Property CacheExists(id As Long) As Boolean
            Get

                Return (From item In CacheItemList Where item.CacheItemID = id).Any()

            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Functions"

        ''' <summary>
        ''' A cache hit returns the stored item itself, so changes a caller makes to its MasterData
        ''' are seen by later hits.
        ''' </summary>
        Public Function [Get](Optional BondedPickListTypeID As Integer? = Nothing) As CacheItem

            Dim result As New CacheItem(BondedPickListTypeID)
            result.ProcName = "usp_GetLocation_ByBondedPickListType"
            result.RootName = "Location_ByBondedPickListType"
            result.RootDisplayName = "Location_ByBondedPickListType"

            Dim webUserName As String = Nothing

            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try

                ' Takes each item out once, using the count at loop start, and puts back only
                ' those whose ExpiryDateTime is still in the future. The default backing store is
                ' a queue, so items put back go to the end; when no other thread touches the list,
                ' each item is checked once per pass.
                For attempt As Integer = 1 To CacheItemList.Count
                    Dim discard As CacheItem = Nothing
                    If CacheItemList.TryTake(discard) AndAlso discard.ExpiryDateTime > Date.Now Then CacheItemList.Add(discard)
                Next

                ' Searches from the latest expiry first, so the most recent matching load wins.
                ' Both branches pick the first item whose ID passes ExactMatch, so IsMaxRows does
                ' not change the choice.
                For Each cached In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                    If cached.IsMaxRows Then
                        If QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cached.BondedPickListTypeID, BondedPickListTypeID) Then
                            result = cached
                            Exit For
                        End If
                    ElseIf Not QUAVIRA.Common.Helpers.GeneralHelpers.ExactMatch(cached.BondedPickListTypeID, BondedPickListTypeID) Then
                        Continue For
                    Else
                        result = cached
                        Exit For
                    End If
                Next

                ' Items enter the cache only after MasterData is set, so a hit reaches this point
                ' with a table and skips the database.
                If result.MasterData Is Nothing Then

                    ' The tick count serves as the ID that CacheExists looks for.
                    result.CacheItemID = Date.Now.Ticks

                    result.QueryTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetLocation_ByBondedPickListType)
                    result.CacheExpiryMins = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetLocation_ByBondedPickListType)
                    result.MaxRows = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetLocation_ByBondedPickListType)

                    Dim conn As New Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Long = Date.Now.Ticks

                    result.Parameters = result.SQLParameters

                    Try

                        QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes an exception that the general catch below passes
                        ' to Finalise as a non-SQL error carrying the connection's message.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        Else

                            cmd = New SqlClient.SqlCommand With {
                                .Connection = conn.Conn,
                                .CommandType = CommandType.StoredProcedure,
                                .CommandTimeout = result.QueryTimeout,
                                .CommandText = result.ProcName
                            }
                            cmd.Parameters.AddRange(result.SQLParameters.ToArray)

                            adapter.SelectCommand = cmd

                            ' Suspends notifications, index upkeep and constraints while Fill
                            ' loads the rows.
                            dt.BeginLoadData()
                            adapter.Fill(dt)
                            dt.EndLoadData()

                            Dim rowCount As Integer = dt.Rows.Count
                            ' Keeps only the first MaxRows rows and flags the item. For example,
                            ' MaxRows 500 and 620 returned rows leave 500 rows with IsMaxRows
                            ' True. If MaxRows is Nothing, the comparison yields Nothing, which If
                            ' treats as False, so no rows are cut.
                            If rowCount > result.MaxRows Then
                                result.IsMaxRows = True
                                Dim capped As DataTable = dt.Clone()
                                For Each row In dt.AsEnumerable().Take(result.MaxRows.Value)
                                    capped.ImportRow(row)
                                Next
                                dt = capped
                            End If

                            result.MasterData = dt

                            ' The item is added before Finalise, so other calls on this instance
                            ' can already see it while it is being finalised.
                            CacheItemList.Add(result)

                            result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                        End If

                    Catch ex As SqlClient.SqlException
                        ' SQL errors and other errors go to different Finalise arguments. An error
                        ' raised before the Add keeps the item out of the cache.
                        result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        ' Runs on both success and failure, so the connection is closed and
                        ' released even when Fill throws.
                        If conn IsNot Nothing Then
                            conn.CloseConn()
                        End If
                        conn.Dispose()
                        adapter.Dispose()
                    End Try

                    ' Only a fresh load reaches this check, and a failed load returns here before
                    ' the max-rows callback.
                    If Not result.Success Then
                        Return result
                    End If

                End If

                ' Also raised on cache hits, so the handler sees a capped result each time one is
                ' served.
                If result.IsMaxRows Then
                    QUAVIRA.Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(result)
                End If

                Return result
            Finally
                ' Runs on every return, including cache hits, where the hourglass was never shown.
                QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

    End Class

    Public Class CacheExpiry

    End Class

    Public Class CacheItem
        Inherits QUAVIRA.Common.DAL.Framework.CacheItem


#Region "Properties"


        Property BondedPickListTypeID As Integer?

#End Region

#Region "Read Only Properties"

        ''' <summary>
        ''' A single Int parameter; a BondedPickListTypeID of Nothing is passed to CreateParameter
        ''' unchanged.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)

                parameters.Add(Helpers.ParameterHelper.CreateParameter("BondedPickListTypeID", SqlDbType.Int, ParameterDirection.Input, BondedPickListTypeID))

                Return parameters
            End Get
        End Property


        ''' <summary>
        ''' A new list holding the items of one SQLParameters call, kept apart from the item's own
        ''' state.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)

                parameters.AddRange(SQLParameters)

                Return parameters
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New()
        End Sub

        Public Sub New(BondedPickListTypeID As Integer?)
            Me.New()

            Me.BondedPickListTypeID = BondedPickListTypeID

        End Sub

#End Region

    End Class


    ''' <summary>
    ''' Column names of the procedure's result set, for code that reads MasterData rows.
    ''' </summary>
    Public Module Fields
        Public BONDEDPICKLISTTYPEID As String = "BONDEDPICKLISTTYPEID"
        Public LOCATIONID As String = "LOCATIONID"
        Public LOCATIONNAME As String = "LOCATIONNAME"
    End Module


End Namespace
