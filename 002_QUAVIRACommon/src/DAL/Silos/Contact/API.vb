' Serves contact reads from an in-memory cache that is filled from the usp_GetContact stored
' procedure, and writes and deletes contacts through usp_SaveContact and usp_DeleteContact. Get
' first purges expired entries, then looks for a cached result whose filters cover the request.
' Only on a miss does it open a connection with the credentials given at construction, fill a
' DataTable, cap it at the configured row limit and cache it. Save and Delete build their
' parameter lists, run the procedure and record the outcome on a ProcResult. Both call CacheExpiry
' in their Finally blocks, so cached reads are dropped whatever the outcome. Get, Save and Delete
' each stamp RENNONOR.LastActivityDateTime on entry and invoke RENNONOR.HideDALHourGlass on every
' exit.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Contact
Public Class API
    ''' <summary>
    ''' Server, database, user name and password from this object are used for every connection this
    ''' class opens; it is fixed at construction.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Holds one CacheItem per database fetch made by Get, which removes expired items and appends
    ''' new ones; Friend access lets cache-expiry routines elsewhere in the assembly clear it, as
    ''' ContactLog_Supplier.CacheExpiry does for other silos.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Contact"

    Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    ''' <summary>
    ''' Returns contact data filtered by any mix of the four optional arguments, reusing a cached
    ''' fetch when one covers the request. Integer filters left out stay Nothing, but IsActive
    ''' defaults to False, because a Boolean given Nothing takes its default value.
    ''' </summary>
    Public Function [Get](Optional ByVal ClientID As Integer? = Nothing, Optional ByVal ContactID As Integer? = Nothing, Optional ByVal IsActive As Boolean = Nothing, Optional ByVal SupplierID As Integer? = Nothing) As CacheItem
        ' Starts as the candidate for a fresh fetch and is replaced by a cached item if one
        ' matches; whether its MasterData is still Nothing afterwards decides if the database is
        ' queried.
        Dim myCacheItem As New CacheItem(ClientID, ContactID, IsActive, SupplierID)
        Dim webUserName As String = Nothing

        myCacheItem.ProcName = "usp_GetContact"
        myCacheItem.RootName = "Contact"
        myCacheItem.RootDisplayName = "Contact"

        ' Recorded before any cache or database work, so a pure cache hit also counts as activity.
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            'Locate and eliminate RowIDs that have expired:
            If CacheItemList.Any(Function(item) item.ExpiryDateTime <= DateTime.Now) Then
                ' Drains every item with TryTake and re-adds only those whose expiry is still in
                ' the future. For example, items expiring at 10:00 and 10:30, checked at 10:15,
                ' leave just the 10:30 item.
                Dim takenItem As CacheItem = Nothing
                Dim keptItems As New List(Of CacheItem)
                While CacheItemList.TryTake(takenItem)
                    If takenItem.ExpiryDateTime > DateTime.Now Then
                        keptItems.Add(takenItem)
                    End If
                End While
                For Each keptItem As CacheItem In keptItems
                    CacheItemList.Add(keptItem)
                Next
            End If

            ' Find the nearest match:
            ' Get the newest item that satisfies the request:
            For Each myItem As CacheItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                'If IsMaxRows is true then use exact match otherwise Contains match applies:

                If myItem.IsMaxRows Then
                    'Exact match has to apply:
                    If GeneralHelpers.ExactMatch(myItem.ClientID, ClientID) AndAlso
                        GeneralHelpers.ExactMatch(myItem.ContactID, ContactID) AndAlso
                        GeneralHelpers.ExactMatch(myItem.IsActive, IsActive) AndAlso
                        GeneralHelpers.ExactMatch(myItem.SupplierID, SupplierID) Then

                        ' A capped item (IsMaxRows) holds only the first MaxRows rows of its
                        ' fetch, so it is reused only when all four filters equal the request's
                        ' exactly.
                        myCacheItem = myItem
                        Exit For
                    End If

                Else
                    'Perform a simple bool match:
                    If myItem.ClientID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(myItem.ClientID, ClientID) Then
                        'Next
                    ElseIf myItem.ContactID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(myItem.ContactID, ContactID) Then
                        'Next
                    ElseIf myItem.IsActive AndAlso myItem.IsActive <> IsActive Then
                        'Next
                    ElseIf myItem.SupplierID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(myItem.SupplierID, SupplierID) Then
                        'Next
                    Else
                        ' An uncapped item is reused when each filter it was fetched with is
                        ' either unset or equal to the request's. For example, an item fetched
                        ' with only ClientID 5 serves a request for ClientID 5 and ContactID 12.
                        ' IsActive counts as unset when False, so an item fetched with IsActive
                        ' True is skipped for a request with IsActive False.
                        myCacheItem = myItem
                        ' Items are visited by descending ExpiryDateTime, so the first match taken
                        ' is the one that stays valid longest.
                        Exit For
                    End If
                End If

            Next

            ' No match found and MasterData not retrieved from DB.  Populate a new CacheItem, cache it, and return to user:
            If myCacheItem.MasterData Is Nothing Then
                ' Miss path: the current time in ticks becomes the ID that CacheExists looks up.
                myCacheItem.CacheItemID = DateTime.Now.Ticks
                ' Timeout, cache lifetime and row cap are read for this procedure from
                ' RENNONOR.DataLayer before the query runs; the timeout goes onto the command
                ' below.
                myCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetContact)
                myCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetContact)
                myCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetContact)

                Using conn As New Connection

                    Dim cmd As SqlClient.SqlCommand
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Long = DateTime.Now.Ticks

                    myCacheItem.Parameters = myCacheItem.SQLParameters

                    Try
                        ' The hourglass is shown only on the miss path, but it is hidden in the
                        ' outer Finally on every exit, including cache hits.
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' A failed open is turned into an exception so that it reaches Finalise
                        ' through the same catch as a query error.
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If
                        cmd = New SqlClient.SqlCommand() With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = myCacheItem.QueryTimeout,
                            .CommandText = myCacheItem.ProcName
                        }
                        cmd.Parameters.AddRange(myCacheItem.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd

                        ' BeginLoadData suspends notifications, index maintenance and constraint
                        ' checks while Fill loads the rows; EndLoadData restores them.
                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()

                        Dim rowCount As Integer = dt.Rows.Count
                        ' Rows beyond MaxRows are dropped and the item is flagged. For example,
                        ' 620 rows with MaxRows 500 keeps the first 500 and sets IsMaxRows, which
                        ' later limits reuse to exact matches and raises HandleDALIsMaxRows.
                        If rowCount > myCacheItem.MaxRows Then
                            myCacheItem.IsMaxRows = True
                            dt = (From myRow As DataRow In dt.AsEnumerable Take myCacheItem.MaxRows).CopyToDataTable
                        End If

                        ' Save MasterData to Cache:
                        myCacheItem.MasterData = dt
                        ' Added only after Fill has succeeded, so a failed query leaves nothing in
                        ' the cache and the next call queries again.
                        CacheItemList.Add(myCacheItem)

                        ' Wrap up the Save Process:
                        myCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlClient.SqlException
                        ' SQL errors and other errors go to different Finalise arguments; the
                        ' exception is not rethrown, so the outcome travels on the item.
                        myCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        myCacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                    Finally
                        ' Runs after success or failure; CloseConn is called explicitly before the
                        ' Using block disposes conn.
                        conn?.CloseConn()
                        adapter?.Dispose()
                    End Try

                End Using

                ' A failed fetch is returned as it stands, skipping the max-rows handler and
                ' ApplyLinq.
                If Not myCacheItem.Success Then
                    Return myCacheItem
                End If
            End If

            ' Reached for cache hits and fresh fetches alike, so a capped cached item raises the
            ' handler each time it is served.
            If myCacheItem.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(myCacheItem)
            End If

            ' The request's own filters go to ApplyLinq on every successful path, including reuse
            ' of an item that was fetched with broader filters.
            Return myCacheItem.ApplyLinq(ClientID, ContactID, IsActive, SupplierID)
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Inserts or updates one contact through usp_SaveContact and returns a ProcResult whose
    ''' ReturnValue is the ContactID the procedure hands back.
    ''' </summary>
    Public Function Save(ByVal ClientID As Integer?, ByVal ContactID As Integer?, ByVal EmailAddress As String, ByVal FirstName As String, ByVal HomePhone As String, ByVal IsActive As Boolean, ByVal IsInvoiceContact As Boolean, ByVal IsKeyContact As Boolean, ByVal IsPOContact As Boolean, ByVal LastName As String, ByVal MobilePhone As String, ByVal Notes As String, ByVal OfficePhone As String, ByVal Position As String, ByVal SupplierID As Integer?, ByVal TitleID As Integer?, ByVal IsStatementContact As Boolean) As ProcResult
        Const CallingMemberName As String = NameOf(Save)
        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            'Set up parameters
            parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            ' ContactID is the only InputOutput parameter; its value after execution becomes the
            ' result's ReturnValue.
            parameters.Add(ParameterHelper.CreateParameter("ContactID", SqlDbType.Int, ParameterDirection.InputOutput, ContactID))
            parameters.Add(ParameterHelper.CreateParameter("EmailAddress", SqlDbType.VarChar, ParameterDirection.Input, EmailAddress))
            parameters.Add(ParameterHelper.CreateParameter("FirstName", SqlDbType.VarChar, ParameterDirection.Input, FirstName))
            parameters.Add(ParameterHelper.CreateParameter("HomePhone", SqlDbType.VarChar, ParameterDirection.Input, HomePhone))
            parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            parameters.Add(ParameterHelper.CreateParameter("IsInvoiceContact", SqlDbType.Bit, ParameterDirection.Input, IsInvoiceContact))
            parameters.Add(ParameterHelper.CreateParameter("IsKeyContact", SqlDbType.Bit, ParameterDirection.Input, IsKeyContact))
            parameters.Add(ParameterHelper.CreateParameter("IsPOContact", SqlDbType.Bit, ParameterDirection.Input, IsPOContact))
            parameters.Add(ParameterHelper.CreateParameter("LastName", SqlDbType.VarChar, ParameterDirection.Input, LastName))
            parameters.Add(ParameterHelper.CreateParameter("MobilePhone", SqlDbType.VarChar, ParameterDirection.Input, MobilePhone))
            parameters.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
            parameters.Add(ParameterHelper.CreateParameter("OfficePhone", SqlDbType.VarChar, ParameterDirection.Input, OfficePhone))
            parameters.Add(ParameterHelper.CreateParameter("Position", SqlDbType.VarChar, ParameterDirection.Input, Position))
            parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
            parameters.Add(ParameterHelper.CreateParameter("TitleID", SqlDbType.Int, ParameterDirection.Input, TitleID))
            parameters.Add(ParameterHelper.CreateParameter("IsStatementContact", SqlDbType.Bit, ParameterDirection.Input, IsStatementContact))

            'Set up ProcResult object
            Dim result As New ProcResult() With {
                .ProcName = "usp_SaveContact",
                .RootName = "Contact",
                .Parameters = parameters,
                .ProcType = Constants.Enums.ProcType.SAVE}

            ' Shown before the connection opens and hidden in the outer Finally, so every exit
            ' path clears it.
            RENNONOR.ShowDALHourGlass?.Invoke()

            Using conn As New Connection
                Dim cmd As SqlClient.SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                Try
                    ' A failed open is raised as an exception so that Finalise records it like any
                    ' other error.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlClient.SqlCommand() With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveContact),
                        .CommandText = result.ProcName
                    }
                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()
                    ' A DBNull output counts as a failure and is recorded through the general
                    ' Exception branch.
                    If cmd.Parameters("@ContactID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for ContactID")
                    End If

                    ' Set only when a non-null ID came back, because the DBNull check above throws
                    ' first.
                    result.ReturnValue = CType(cmd.Parameters("@ContactID").Value, Integer?)
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Expire the cache:
                    CacheExpiry.ExpireSaveRelatedCache()
                    ' The save-related cache clearing above runs whether the save succeeded or
                    ' failed, before the connection is closed.
                    conn?.CloseConn()
                End Try

            End Using

            ' Errors are carried on result rather than thrown, so callers learn of a failure only
            ' by inspecting it.
            Return result

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Deletes one contact through usp_DeleteContact. ContactID is input only, so no ReturnValue is
    ''' set, and Finalise records the outcome on the ProcResult.
    ''' </summary>
    Public Function Delete(ByVal ContactID As Integer?) As ProcResult
        Const CallingMemberName As String = NameOf(Delete)
        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            'Set up parameters
            parameters.Add(ParameterHelper.CreateParameter("ContactID", SqlDbType.Int, ParameterDirection.Input, ContactID))

            'Set up ProcResult object
            Dim result As New ProcResult() With {
                .ProcName = "usp_DeleteContact",
                .RootName = "Contact",
                .Parameters = parameters,
                .ProcType = Constants.Enums.ProcType.DELETE}

            RENNONOR.ShowDALHourGlass?.Invoke()
            Using conn As New Connection
                Dim cmd As SqlClient.SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                Try
                    ' As in Save, a failed open becomes an exception that Finalise records.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlClient.SqlCommand() With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteContact),
                        .CommandText = result.ProcName
                    }
                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Expire the cache:
                    CacheExpiry.ExpireDeleteRelatedCache()
                    ' The delete-related caches are cleared above whether or not the delete
                    ' succeeded.
                    conn?.CloseConn()
                End Try

            End Using

            ' Failures are recorded on result, not thrown.
            Return result

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
