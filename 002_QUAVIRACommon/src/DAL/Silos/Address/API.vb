' Reads, saves and deletes Address rows through stored procedures and keeps read results in an
' in-memory cache shared by every Get call on one API instance. Get first drops expired items from
' the cache, then reuses the newest item whose AddressID matches. Only on a miss does it open a
' connection, fill a DataTable, cut it down to MaxRows and add it to the cache. Save and Delete
' always run their procedure and then, whatever the outcome, call CacheExpiry to expire related
' cached data. Errors raised while talking to the database are caught and recorded on the returned
' item through Finalise, so callers must check the result rather than expect an exception.
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Address
    Public Class API

#Region " Properties & Accessors "

        ''' <summary>
        ''' Thread-safe store of loaded results; an item stays here until a later Get finds its
        ''' ExpiryDateTime has passed.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Address"

        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Any()
            End Get
        End Property


#End Region

#Region " Constructor & Private Variables "

        ''' <summary>
        ''' Set once in the constructor and used for every connection that Get, Save and Delete
        ''' open.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region " Data Access Procedures "

        ''' <summary>
        ''' Returns either a cached item or a freshly loaded one for AddressID; a failed load comes
        ''' back with Success False instead of throwing.
        ''' </summary>
        Public Function [Get](
                    Optional ByVal AddressID As Int32? = Nothing
                    ) As CacheItem

            ' This new item has no data yet; if a cached match replaces it, the MasterData check
            ' below skips the database.
            Dim requiredCacheItem As New CacheItem(AddressID)
            requiredCacheItem.ProcName = "usp_GetAddress"
            requiredCacheItem.RootName = "Address"
            requiredCacheItem.RootDisplayName = "Address"

            ' Stays Nothing and is passed to every Finalise call.
            Dim webUserName As String = Nothing


            'Write the Date to the Last Activity file 
            RENNONOR.LastActivityDateTime = DateTime.Now

            ' The outer Try exists so that HideDALHourGlass runs on every exit, including a cache
            ' hit and the early return on failure.
            Try


                'Read cache, Expire stale and remove out of date!
                For pass As Integer = 1 To CacheItemList.Count
                    ' One rotation of the queue-backed collection: each pass takes the front item
                    ' and re-adds only unexpired ones at the back, and the For bound is fixed at
                    ' the start, so every item is checked once; for example, 3 items with 1
                    ' expired gives 3 passes and 2 re-adds.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next


                'Locate cached result that matches
                For Each result In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                    'Obtains the Cache result for the most accurate use, 
                    'Give the paramters supplied.

                    If result.IsMaxRows Then
                        'check if what i want lies within the range
                        If (GeneralHelpers.ExactMatch(result.AddressID, AddressID)) Then
                            ' A truncated item is still reused when its AddressID matches, so
                            ' later calls do not re-query for the missing rows; the IsMaxRows
                            ' callback below fires again instead.
                            requiredCacheItem = result
                            Exit For
                        End If
                    Else
                        ' Items are ordered by ExpiryDateTime descending, so the first match is
                        ' the one that expires last.
                        If Not (GeneralHelpers.ExactMatch(result.AddressID, AddressID)) Then
                            'that will not do!
                            Continue For
                        End If

                        requiredCacheItem = result
                        Exit For
                    End If

                Next


                'Check Result Found is not nothing.
                If requiredCacheItem.MasterData Is Nothing Then


                    'Generate a cache id for the item, 
                    'defining and open its values as we enter the DAL Request.
                    requiredCacheItem.CacheItemID = DateTime.Now.Ticks
                    ' Cache miss: the item gets a tick-based ID, and its timeout, expiry minutes
                    ' and row limit are read per procedure from RENNONOR.DataLayer.
                    requiredCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAddress)
                    requiredCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAddress)
                    requiredCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAddress)

                    'connect, copy data, stop connection.
                    Dim conn As New Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    ' Marks the start of the database work and is handed to each Finalise call
                    ' below.
                    Dim startTicks As Long = DateTime.Now.Ticks

                    'Add the parameters found by our list to the object giving the call.
                    requiredCacheItem.Parameters = requiredCacheItem.SQLParameters


                    ' Any exception inside is recorded through Finalise and not rethrown; Success
                    ' is checked after the Finally.
                    Try

                        'Show hour glass
                        RENNONOR.ShowDALHourGlass?.Invoke

                        With conn

                            ' A False from OpenConn is turned into an exception carrying
                            ' ConnectionError, so it reaches the general Catch.
                            If (Not .OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then Throw New Exception(.ConnectionError)

                            cmd = New SqlClient.SqlCommand With {
                                    .Connection = conn.Conn,
                                    .CommandType = CommandType.StoredProcedure,
                                    .CommandTimeout = requiredCacheItem.QueryTimeout,
                                    .CommandText = requiredCacheItem.ProcName
                                }

                            cmd.Parameters.AddRange(requiredCacheItem.SQLParameters.ToArray)

                            adapter.SelectCommand = cmd

                            ' Suspends notifications, index upkeep and constraint checks while
                            ' Fill loads the rows.
                            dt.BeginLoadData()
                            adapter.Fill(dt)
                            dt.EndLoadData()

                            ' Only strictly more rows than MaxRows counts as truncated; with
                            ' MaxRows 500, 620 rows are cut to the first 500 and flagged, while
                            ' exactly 500 rows are kept unflagged.
                            If dt.Rows.Count > requiredCacheItem.MaxRows Then
                                requiredCacheItem.IsMaxRows = True
                                ' With MaxRows of zero or less, an empty table with the same
                                ' columns is kept.
                                dt = If(requiredCacheItem.MaxRows > 0, dt.AsEnumerable().Take(requiredCacheItem.MaxRows).CopyToDataTable(), dt.Clone())
                            End If

                        End With

                        ' The data is set before the item is cached, so cached items pass the
                        ' MasterData check as hits; a failure in open or Fill leaves the item out
                        ' of the cache.
                        requiredCacheItem.MasterData = dt

                        'Add our new result to our cache store
                        CacheItemList.Add(requiredCacheItem)

                        ' Finalise runs on the same object that was cached and is returned to the
                        ' caller.
                        requiredCacheItem.Finalise(webUserName, startTicks)

                    Catch ex As SqlClient.SqlException
                        ' A SqlException and any other exception are passed in separate argument
                        ' positions.
                        requiredCacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
                    Catch ex As Exception
                        requiredCacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing)
                    Finally
                        'Disconnect from Database, destroy all leftover structures
                        If conn IsNot Nothing Then conn.CloseConn()

                        conn.Dispose()
                        adapter.Dispose()

                    End Try

                    'We had a problem retrieving this database request, so break out of loop 
                    '   and get back to the calling function to handle this
                    If Not requiredCacheItem.Success Then
                        ' Failed items are returned at once without the IsMaxRows callback, and
                        ' since they were never cached, the next Get retries the database.
                        Return requiredCacheItem
                    End If

                End If

                'Finally, if we have some data, but not quite enough then check the Max Row
                'status and run a dal event as we rebound the function to the API
                If requiredCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(requiredCacheItem)

                ' The IsMaxRows callback above fires for both cache hits and fresh loads.
                Return requiredCacheItem

            Finally
                RENNONOR.HideDALHourGlass?.Invoke
            End Try

        End Function


        ''' <summary>
        ''' Writes one address through usp_SaveAddress; AddressID is sent in and read back, and the
        ''' value read back becomes ReturnValue.
        ''' </summary>
        Public Function Save(
                    ByVal Address1 As String,
                    ByVal Address2 As String,
                    ByVal Address3 As String,
                    ByVal AddressID As Int32?,
                    ByVal Country As String,
                    ByVal County As String,
                    ByVal Postcode As String,
                    ByVal Town As String,
                    ByVal ClientID As Int32?,
                    ByVal IsMainDeliveryAddress As Boolean,
                    ByVal IsMainInvoiceAddress As Boolean
                    ) As Framework.ProcResult

            Dim Parameters As New List(Of SqlClient.SqlParameter)
            Dim webUserName As String = Nothing


            'Write the Date to the Last Activity file 
            RENNONOR.LastActivityDateTime = DateTime.Now

            ' This outer Try has no Catch, so an error while building parameters escapes to the
            ' caller; its only job is to hide the hour glass.
            Try

                Parameters.Add(Helpers.ParameterHelper.CreateParameter("Address1", SqlDbType.VarChar, ParameterDirection.Input, Address1))
                Parameters.Add(Helpers.ParameterHelper.CreateParameter("Address2", SqlDbType.VarChar, ParameterDirection.Input, Address2))
                Parameters.Add(Helpers.ParameterHelper.CreateParameter("Address3", SqlDbType.VarChar, ParameterDirection.Input, Address3))
                ' The read after execution looks this parameter up as @AddressID, so the name
                ' built here must end up as that parameter name.
                Parameters.Add(Helpers.ParameterHelper.CreateParameter("AddressID", SqlDbType.Int, ParameterDirection.InputOutput, AddressID))
                Parameters.Add(Helpers.ParameterHelper.CreateParameter("Country", SqlDbType.VarChar, ParameterDirection.Input, Country))
                Parameters.Add(Helpers.ParameterHelper.CreateParameter("County", SqlDbType.VarChar, ParameterDirection.Input, County))
                Parameters.Add(Helpers.ParameterHelper.CreateParameter("Postcode", SqlDbType.VarChar, ParameterDirection.Input, Postcode))
                Parameters.Add(Helpers.ParameterHelper.CreateParameter("Town", SqlDbType.VarChar, ParameterDirection.Input, Town))
                Parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                Parameters.Add(Helpers.ParameterHelper.CreateParameter("IsMainDeliveryAddress", SqlDbType.Bit, ParameterDirection.Input, IsMainDeliveryAddress))
                Parameters.Add(Helpers.ParameterHelper.CreateParameter("IsMainInvoiceAddress", SqlDbType.Bit, ParameterDirection.Input, IsMainInvoiceAddress))

                ' The result carries the procedure name, root, parameters and ProcType SAVE, and
                ' Finalise later records how the call went.
                Dim result As New Framework.ProcResult With {
                                                                .ProcName = "usp_SaveAddress",
                                                                .RootName = "Address",
                                                                .Parameters = Parameters,
                                                                .ProcType = Constants.Enums.ProcType.SAVE
                                                            }


                'Show hour glass
                RENNONOR.ShowDALHourGlass?.Invoke

                Dim conn As New Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                ' The Finally below expires save-related cached data and closes the connection on
                ' success and on failure alike, so a failed save also clears cached reads.
                Try

                    With conn

                        If (Not .OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then Throw New Exception(.ConnectionError)

                        ' The timeout is looked up for usp_SaveAddress on every call; the read
                        ' cache plays no part in saves.
                        cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveAddress), .CommandText = result.ProcName}
                        cmd.Parameters.AddRange(Parameters.ToArray)

                        cmd.ExecuteNonQuery()


                        ' A DBNull output becomes an exception caught below, so the result reports
                        ' failure and ReturnValue is left unset.
                        If cmd.Parameters("@AddressID").Value Is DBNull.Value Then Throw New Exception("No value was returned for AddressID")
                        result.ReturnValue = cmd.Parameters("@AddressID").Value

                        result.Finalise(webUserName, startTicks)

                    End With

                Catch ex As SqlClient.SqlException
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, Nothing, ex, Nothing)
                Finally
                    'Expire cache for environment as data has been updated!
                    CacheExpiry.ExpireSaveRelatedCache()

                    'Disconnect from Database, destroy all leftover structures
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()

                End Try

                ' Returned after the Finally has expired the cache, and before the outer Finally
                ' hides the hour glass.
                Return result

            Finally
                RENNONOR.HideDALHourGlass?.Invoke
            End Try

        End Function


        ''' <summary>
        ''' Removes one address through usp_DeleteAddress; the returned ProcResult reports success
        ''' or the recorded exception.
        ''' </summary>
        Public Function Delete(
                    ByVal AddressID As Int32?
                    ) As Framework.ProcResult

            Dim Parameters As New List(Of SqlClient.SqlParameter)
            Dim webUserName As String = Nothing


            'Write the Date to the Last Activity file 
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' AddressID is input only here, and no output value is read back after execution.
                Parameters.Add(Helpers.ParameterHelper.CreateParameter("AddressID", SqlDbType.Int, ParameterDirection.Input, AddressID))

                Dim result As New Framework.ProcResult With {
                                                                .ProcName = "usp_DeleteAddress",
                                                                .RootName = "Address",
                                                                .Parameters = Parameters,
                                                                .ProcType = Constants.Enums.ProcType.DELETE
                                                            }


                'Show hour glass
                RENNONOR.ShowDALHourGlass?.Invoke

                Dim conn As New Framework.Connection
                Dim cmd As SqlClient.SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                ' As in Save, the Finally expires delete-related cached data and closes the
                ' connection whatever the outcome.
                Try

                    With conn

                        If (Not .OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then Throw New Exception(.ConnectionError)

                        cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteAddress), .CommandText = result.ProcName}
                        cmd.Parameters.AddRange(Parameters.ToArray)

                        ' No value is read back, so ReturnValue on the result is never set.
                        cmd.ExecuteNonQuery()


                        result.Finalise(webUserName, startTicks)

                    End With

                Catch ex As SqlClient.SqlException
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, Nothing, ex, Nothing)
                Finally
                    'Expire cache for environment as data has been updated!
                    CacheExpiry.ExpireDeleteRelatedCache()

                    'Disconnect from Database, destroy all leftover structures
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()

                End Try

                ' Callers check this result for the outcome, because database errors are recorded
                ' on it rather than thrown.
                Return result

            Finally
                RENNONOR.HideDALHourGlass?.Invoke
            End Try

        End Function


#End Region

    End Class
End Namespace
