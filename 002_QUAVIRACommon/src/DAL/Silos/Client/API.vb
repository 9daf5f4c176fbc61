' Wraps three client stored procedures: a cached read through usp_GetClient, a save through
' usp_SaveClient and a delete through usp_DeleteClient. Get first drops expired entries from an
' in-memory list of CacheItem objects, reuses a remaining entry whose client ID matches, and only
' queries the database on a miss, adding the new item to the list. Save and Delete call the
' procedure directly, then call the CacheExpiry methods in their Finally blocks. Each public
' method updates RENNONOR.LastActivityDateTime and calls the hide-hourglass callback in an outer
' Finally. Exceptions raised while connecting or running a procedure are caught and passed to
' Finalise on the returned object rather than rethrown.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Client
Public Class API

    ''' <summary>
    ''' Supplied once by the constructor and read by every OpenConn call, so all three procedures
    ''' run against the same server, database and login.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' The cache for this instance, shared by every Get call on it. BlockingCollection allows
    ''' concurrent Add and TryTake without extra locking.
    ''' </summary>
    Friend Property CacheItemList() As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName() As String = "Client"

    ''' <summary>
    ''' Default property, so callers can write api(id). The id is compared with CacheItemID, which
    ''' Get sets from DateTime.Now.Ticks, and not with the client ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#Region " Get "
    ''' <summary>
    ''' ClientID may be Nothing. Returns a cached item when one matches, otherwise a newly queried
    ''' item. On failure it returns the unfinished item, whose Success is read before returning.
    ''' </summary>
    Public Function [Get](Optional ClientID As Integer? = Nothing) As CacheItem

        ' Built up front as the fallback result. Its MasterData stays Nothing unless a cached item
        ' replaces it, and that Nothing is what triggers the database query below.
        Dim CacheItem As New CacheItem(ClientID)
        CacheItem.ProcName = "usp_GetClient"
        CacheItem.RootName = "Client"
        CacheItem.RootDisplayName = "Client"
        ' Never assigned in this method, so Finalise always receives Nothing for the user name
        ' here.
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            'Purge cache of expired items
            For i As Integer = 1 To Me.CacheItemList.Count
                ' The loop runs once for each item present when it starts. The collection's
                ' default store is first-in first-out and kept items are re-added at the back, so
                ' each original item is taken once. Example: three items with one expired leaves
                ' two. TryTake returning False means the list ran empty and ends the loop.
                Dim item As CacheItem = Nothing
                If Not Me.CacheItemList.TryTake(item) Then Exit For
                'Put the cache item back unless it has expired
                If item.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(item)
            Next

            'Check if the data is available in cache
            For Each ci In Me.CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime) 'This ensures that if more than one cache item is found the ones with the closest expiration date are checked first
                If ci.IsMaxRows Then
                    'If cache item has max rows active then any request should match
                    If GeneralHelpers.ExactMatch(ci.ClientID, ClientID) Then
                        ' The first match in the sorted order replaces the fallback item. Its
                        ' MasterData is already set, so the database query is skipped.
                        CacheItem = ci
                        Exit For
                    End If
                Else
                    'If the cache item has all rows in cache then the request should also have all rows
                    If GeneralHelpers.ExactMatch(ci.ClientID, ClientID) Then
                        CacheItem = ci
                        Exit For
                    End If
                End If
            Next

            'If data isn't in cache then query DB
            If CacheItem.MasterData Is Nothing Then

                'Create CacheItemID
                CacheItem.CacheItemID = DateTime.Now.Ticks

                'Calculate cache sttings
                CacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClient)
                ' These three settings come from RENNONOR.DataLayer, keyed by the usp_GetClient
                ' entry. QueryTimeout becomes the command timeout and MaxRows controls trimming
                ' below. CacheItemID, set just above, is the value CacheExists looks up.
                CacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClient)
                CacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClient)

                Dim Conn As New Connection
                Dim cmd As SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter
                Dim DT As New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks

                ' The same SQLParameters list is both recorded on the item and added to the
                ' command below.
                CacheItem.Parameters = CacheItem.SQLParameters

                Try

                    ' Shown only on a cache miss, while the hide callback in the outer Finally
                    ' runs on every call.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' OpenConn returning False is turned into an exception carrying
                    ' ConnectionError. That exception is caught by the general handler, so a
                    ' connection failure reaches the caller through Finalise.
                    If Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                        cmd = New SqlCommand() With {
                            .Connection = Conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = CacheItem.QueryTimeout,
                            .CommandText = CacheItem.ProcName
                        }

                        cmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)

                        adapter.SelectCommand = cmd

                        ' BeginLoadData suspends notifications, index upkeep and constraint checks
                        ' while Fill loads rows. EndLoadData restores them.
                        DT.BeginLoadData()
                        adapter.Fill(DT)
                        DT.EndLoadData()

                        'Set any flags and trim DT if neccessary
                        If DT.Rows.Count > CacheItem.MaxRows Then
                            CacheItem.IsMaxRows = True
                            ' MaxRows is nullable, so if it is Nothing the comparison above is not
                            ' True and nothing is trimmed. Example: MaxRows 500 with 520 rows
                            ' fetched keeps the first 500 and flags IsMaxRows. A MaxRows of 0
                            ' keeps an empty table with the same columns.
                            DT = If(CacheItem.MaxRows.Value > 0, DT.AsEnumerable.Take(CacheItem.MaxRows.Value).CopyToDataTable(), DT.Clone())
                        End If

                        ' MasterData is set only on this success path. A failed query leaves it
                        ' Nothing, and the item is never added to the cache.
                        CacheItem.MasterData = DT

                        ' The item is cached before Finalise runs, so a later Get can reuse it
                        ' until its ExpiryDateTime passes.
                        Me.CacheItemList.Add(CacheItem)

                        CacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                    Else
                        Throw New Exception(Conn.ConnectionError)
                    End If

                Catch ex As SqlException
                    ' SQL errors go in the fifth argument and other errors in the fourth, so
                    ' Finalise can tell the two kinds apart.
                    CacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex2 As Exception
                    CacheItem.Finalise(webUserName, startTicks, Nothing, ex2, Nothing, False)
                Finally
                    ' Runs whether the query succeeded or failed, so the connection and adapter
                    ' are released on every path.
                    If Conn IsNot Nothing Then Conn.CloseConn()
                    Conn.Dispose()
                    adapter.Dispose()
                End Try

                ' Success is read after Finalise. A failed query returns here and skips the
                ' max-rows callback.
                If Not CacheItem.Success Then Return CacheItem

            End If

            ' Reached for a cache hit as well as for a fresh query, so the callback fires each
            ' time trimmed data is handed out.
            If CacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(CacheItem)

            Return CacheItem

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function
#End Region

#Region " Save "
    ''' <summary>
    ''' Sends every client field to usp_SaveClient in a single call. ClientID is the only two-way
    ''' parameter, and its value after the call becomes ReturnValue.
    ''' </summary>
    Public Function Save(AccountManagerUID As Integer?, ClientID As Integer?, ClientName As String, ClientPriceGroupID As Integer?, ClientShortName As String, ClientTypeID As Integer?, CreditDays As Integer?, CreditDaysGrace As Integer?, CreditFromTypeID As Integer?, CreditLimit As Decimal?, CreditLimitGrace As Decimal?, DefaultMargin As Decimal?, DeliveryDayOfWeekID As Integer?, DirectDebitScheduleTypeID As Integer?, DiscPercent As Decimal?, IsActive As Boolean, IsAllowedSales As Boolean, IsSentStatements As Boolean, MainPhone As String, Notes As String, VATNo As String, IsWWAgency As Boolean, DefaultDeliveryMethodID As Integer?, PickListAndDispatchNotes As String) As Framework.ProcResult

        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            'Create parameters
            parameters.Add(Helpers.ParameterHelper.CreateParameter("AccountManagerUID", SqlDbType.Int, ParameterDirection.Input, AccountManagerUID))
            ' InputOutput, so the value the procedure leaves in @ClientID can be read back after
            ' ExecuteNonQuery.
            parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.InputOutput, ClientID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientName", SqlDbType.VarChar, ParameterDirection.Input, ClientName))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientPriceGroupID", SqlDbType.Int, ParameterDirection.Input, ClientPriceGroupID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientShortName", SqlDbType.VarChar, ParameterDirection.Input, ClientShortName))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientTypeID", SqlDbType.Int, ParameterDirection.Input, ClientTypeID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("CreditDays", SqlDbType.Int, ParameterDirection.Input, CreditDays))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("CreditDaysGrace", SqlDbType.Int, ParameterDirection.Input, CreditDaysGrace))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("CreditFromTypeID", SqlDbType.Int, ParameterDirection.Input, CreditFromTypeID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("CreditLimit", SqlDbType.Money, ParameterDirection.Input, CreditLimit))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("CreditLimitGrace", SqlDbType.Money, ParameterDirection.Input, CreditLimitGrace))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("DefaultMargin", SqlDbType.Decimal, ParameterDirection.Input, DefaultMargin))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("DeliveryDayOfWeekID", SqlDbType.Int, ParameterDirection.Input, DeliveryDayOfWeekID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("DirectDebitScheduleTypeID", SqlDbType.Int, ParameterDirection.Input, DirectDebitScheduleTypeID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("DiscPercent", SqlDbType.Decimal, ParameterDirection.Input, DiscPercent))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("IsAllowedSales", SqlDbType.Bit, ParameterDirection.Input, IsAllowedSales))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("IsSentStatements", SqlDbType.Bit, ParameterDirection.Input, IsSentStatements))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("MainPhone", SqlDbType.VarChar, ParameterDirection.Input, MainPhone))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("VATNo", SqlDbType.VarChar, ParameterDirection.Input, VATNo))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("IsWWAgency", SqlDbType.Bit, ParameterDirection.Input, IsWWAgency))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("DefaultDeliveryMethodID", SqlDbType.Int, ParameterDirection.Input, DefaultDeliveryMethodID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("PickListAndDispatchNotes", SqlDbType.VarChar, ParameterDirection.Input, PickListAndDispatchNotes))

            ' Carries the parameter list and procedure type with the result, so the caller can
            ' inspect what was sent.
            Dim ProcResult As New Framework.ProcResult With {
                .ProcName = "usp_SaveClient",
                .RootName = "Client",
                .Parameters = parameters,
                .ProcType = Constants.Enums.ProcType.SAVE
            }

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim Conn As New Connection
            Dim cmd As SqlCommand
            Dim startTicks As Long = DateTime.Now.Ticks

            Try

                If Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                    ' The timeout comes from RENNONOR.DataLayer, keyed by the usp_SaveClient
                    ' entry.
                    cmd = New SqlCommand() With {
                        .Connection = Conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveClient),
                        .CommandText = ProcResult.ProcName
                    }

                    cmd.Parameters.AddRange(parameters.ToArray)

                    cmd.ExecuteNonQuery()

                    'Check return value has been set
                    If cmd.Parameters("@ClientID").Value Is DBNull.Value Then
                        ' A DBNull output means the procedure set no ClientID. Throwing here sends
                        ' the case to the general handler, so it reaches Finalise as a failure.
                        Throw New Exception("No value was returned for ClientID")
                    Else
                        ' The output arrives as Object and is converted to Integer?, which becomes
                        ' ReturnValue on the result.
                        ProcResult.ReturnValue = CType(cmd.Parameters("@ClientID").Value, Integer?)
                    End If

                    ProcResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Else
                    Throw New Exception(Conn.ConnectionError)
                End If

            Catch ex As System.Data.SqlClient.SqlException
                ProcResult.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
            Catch ex2 As Exception
                ProcResult.Finalise(webUserName, startTicks, Nothing, ex2, Nothing, False)
            Finally
                'Blanket expiry
                CacheExpiry.ExpireSaveRelatedCache()
                ' The cache expiry above and this cleanup both sit in Finally, so related caches
                ' are expired even when the save failed or the connection never opened.
                If Conn IsNot Nothing Then Conn.CloseConn()
                Conn.Dispose()
            End Try

            Return ProcResult

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function
#End Region

#Region " Delete "
    ''' <summary>
    ''' Sends only ClientID as input. Success depends only on the procedure completing without an
    ''' exception, because the affected row count is not read.
    ''' </summary>
    Public Function Delete(ClientID As Integer?) As Framework.ProcResult

        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            'Create parameters
            parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))

            Dim ProcResult As New Framework.ProcResult With {
                .ProcName = "usp_DeleteClient",
                .RootName = "Client",
                .Parameters = parameters,
                .ProcType = Constants.Enums.ProcType.DELETE
            }

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim Conn As New Connection
            Dim cmd As SqlCommand
            Dim startTicks As Long = DateTime.Now.Ticks

            Try

                If Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                    cmd = New SqlCommand() With {
                        .Connection = Conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteClient),
                        .CommandText = ProcResult.ProcName
                    }

                    cmd.Parameters.AddRange(parameters.ToArray)

                    cmd.ExecuteNonQuery()
                    ' Finalise receives no exceptions only once ExecuteNonQuery has returned.
                    ProcResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                Else
                    Throw New Exception(Conn.ConnectionError)
                End If

            Catch ex As System.Data.SqlClient.SqlException
                ProcResult.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
            Catch ex2 As Exception
                ProcResult.Finalise(webUserName, startTicks, Nothing, ex2, Nothing, False)
            Finally
                'Blanket expiry
                CacheExpiry.ExpireDeleteRelatedCache()
                ' As in Save, the delete-related cache expiry above runs on every path before the
                ' connection is closed.
                If Conn IsNot Nothing Then Conn.CloseConn()
                Conn.Dispose()
            End Try

            Return ProcResult

        Finally
            ' Runs even if building the parameters throws before the hourglass was shown.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function
#End Region

End Class
End Namespace
