Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers


Namespace DAL.Silos.ProductSelection
    ''' <summary>
    ''' Product-selection data access for one set of database credentials, with its own in-memory
    ''' cache. Each instance keeps a separate CacheItemList, so instances never share cached
    ''' results.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ProductSelection"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        ' constructor: allows multiple instances of this class with different credentials
        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional DBSearchText As String = Nothing, Optional IsActive As Boolean = False, Optional ProductID As Integer? = Nothing, Optional ChildProductID As Integer? = Nothing) As CacheItem

            Dim cacheItemFromGet As New CacheItem(DBSearchText, IsActive, ProductID, ChildProductID)
            cacheItemFromGet.ProcName = "usp_GetProductSelection"
            cacheItemFromGet.RootName = "ProductSelection"
            cacheItemFromGet.RootDisplayName = "ProductSelection"
            Dim webUserName As String = Nothing

            ' track last activity for the api
            RENNONOR.LastActivityDateTime = Date.Now

            ' There is no Catch here, so errors from the cache scan reach the caller. Only
            ' database errors below are turned into an unsuccessful CacheItem.
            Try

                '///////////////////////////////////////////////////////////////////////////////////////////////
                '  remove all expired items from the cache
                Dim expiredItems = CacheItemList.Where(Function(cached) cached.ExpiryDateTime <= Date.Now).ToList()
                If expiredItems.Count > 0 Then
                    For i As Integer = 1 To CacheItemList.Count
                        Dim taken As CacheItem = Nothing
                        If CacheItemList.TryTake(taken) AndAlso Not expiredItems.Contains(taken) Then
                            CacheItemList.Add(taken)
                        End If
                    Next
                End If

                '///////////////////////////////////////////////////////////////////////////////////////////////
                '  TASK: see if this cacheItemFromGet already exist in the cache and, if so, get it

                ' iterate through all cached items in descending order of ExpiryDateTime
                For Each item In (From row In CacheItemList Order By row.ExpiryDateTime Descending)
                    ' if the cache contains the maxRows item 
                    If item.IsMaxRows = True Then
                        ' check whether all stored parameters match those in this get
                        If GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) AndAlso
                            GeneralHelpers.ExactMatch(item.IsActive, IsActive) AndAlso
                            GeneralHelpers.ExactMatch(item.ProductID, ProductID) AndAlso
                            GeneralHelpers.ExactMatch(item.ChildProductID, ChildProductID) Then

                            ' return the maxRows item
                            cacheItemFromGet = item
                            ' A capped item lacks the rows beyond MaxRows, so it is reused only
                            ' when all four parameters match exactly. A narrower request could
                            ' otherwise miss rows.
                            Exit For
                        End If
                    Else
                        ' skip this item if the source text doesn't match
                        If item.DBSearchText <> DBSearchText Then
                            ' VB string comparison treats Nothing and "" as equal, so a get with
                            ' no search text reuses an item cached with an empty one.
                            Continue For
                        End If

                        ' skip this item if the item has IsActive=True and the get has a different IsActive
                        If item.IsActive = True AndAlso item.IsActive <> IsActive Then
                            ' An item loaded with IsActive False is reused for either IsActive
                            ' value. ApplyLinq below receives the get's IsActive to narrow it.
                            Continue For
                        End If

                        ' skip this item if the item has ID and it doesn't match the get ID
                        If item.ProductID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ProductID, ProductID) Then
                            ' An item with no ProductID covers all products and can serve a get
                            ' for one product. An item with a ProductID serves only that ID.
                            Continue For
                        End If

                        ' skip this item if the ChildProductID doesn't match the get ChildProductID
                        If Not GeneralHelpers.ExactMatch(item.ChildProductID, ChildProductID) Then
                            ' ChildProductID is never widened and must match exactly.
                            Continue For
                        End If

                        ' return this item
                        cacheItemFromGet = item
                        ' The first match wins. The loop runs in descending ExpiryDateTime order,
                        ' so this is the item with the latest expiry.
                        Exit For
                    End If
                Next

                '///////////////////////////////////////////////////////////////////////////////////////////////
                '  TASK: if the item doesn't exist in the cache, load it from the database 
                If cacheItemFromGet.MasterData Is Nothing Then

                    ' assign the ID to the CacheItemID 
                    cacheItemFromGet.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry and row cap are read on each load, so changed settings apply
                    ' to the next load.
                    cacheItemFromGet.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProductSelection)
                    cacheItemFromGet.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProductSelection)
                    cacheItemFromGet.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProductSelection)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim dbDataTable As New DataTable

                    ' track performance
                    Dim startTicks As Long = Date.Now.Ticks

                    ' assign parameters
                    cacheItemFromGet.Parameters = cacheItemFromGet.SQLParameters

                    Try
                        ' show the hourglass
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' open db connection
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then : Throw New Exception(conn.ConnectionError) : End If
                        cmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheItemFromGet.QueryTimeout,
                            .CommandText = cacheItemFromGet.ProcName
                        }
                        cmd.Parameters.AddRange(cacheItemFromGet.SQLParameters.ToArray)
                        adapter.SelectCommand = cmd

                        ' load and process results
                        dbDataTable.BeginLoadData()
                        adapter.Fill(dbDataTable)
                        ' EndLoadData re-enables the constraints suspended by BeginLoadData and
                        ' throws if the filled rows violate them.
                        dbDataTable.EndLoadData()

                        ' if row count>maxrows then return only maxrows
                        If dbDataTable.Rows.Count > cacheItemFromGet.MaxRows Then
                            ' With MaxRows 500 and 620 rows returned, the first 500 are kept and
                            ' the item is flagged. If MaxRows is 0, an empty table with the same
                            ' columns is kept.
                            cacheItemFromGet.IsMaxRows = True
                            dbDataTable = If(cacheItemFromGet.MaxRows > 0, dbDataTable.AsEnumerable.Take(cacheItemFromGet.MaxRows).CopyToDataTable, dbDataTable.Clone())
                        End If

                        ' add to cache
                        cacheItemFromGet.MasterData = dbDataTable
                        ' Only loads that reach this line are cached. A failed load leaves the
                        ' cache unchanged, so the next call retries the database.
                        CacheItemList.Add(cacheItemFromGet)

                        ' finalise the get
                        cacheItemFromGet.Finalise(webUserName, startTicks)

                    Catch ex As SqlException
                        ' SqlException must be caught before Exception, because it derives from
                        ' it. It is passed in its own Finalise slot.
                        cacheItemFromGet.Finalise(webUserName, startTicks, , , ex)
                    Catch ex As Exception
                        cacheItemFromGet.Finalise(webUserName, startTicks, , ex)
                    Finally
                        ' close the connection
                        If conn IsNot Nothing Then : conn.CloseConn()
                        End If
                        conn.Dispose()
                        adapter.Dispose()
                    End Try

                    ' if the get was not successful, then return the Get with the Success <> true, LastException and ExceptionMessage values set
                    If Not cacheItemFromGet.Success Then
                        ' A failed load skips the max-rows warning and ApplyLinq. The outer
                        ' Finally still hides the hourglass.
                        Return cacheItemFromGet
                    End If

                End If

                ' The warning is raised again on every cache hit of a capped item, not only when
                ' it is loaded.
                If cacheItemFromGet.IsMaxRows Then
                    ' warn client that data is only partial
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemFromGet)
                End If

                ' return required items
                Return cacheItemFromGet.ApplyLinq(IsActive, ProductID)

            Finally
                ' hide the hourglass in the event of success or failure
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' ProductID is InputOutput. The procedure's value is returned as ReturnValue, and a NULL
        ''' comes back as a failed ProcResult, not a thrown error.
        ''' </summary>
        Public Function Save(
                  ByVal IsActive As Boolean,
                  ByVal LongTastingNote As String,
                  ByVal ProductID As Integer?,
                  ByVal ProductName As String,
                  ByVal ShortTastingNote As String) As ProcResult


            ' populate ProcResult params
            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing

            ' track last activity for the api
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                parameters.Add(ParameterHelper.CreateParameter("LongTastingNote", SqlDbType.VarChar, ParameterDirection.Input, LongTastingNote))
                ' The value is read back as @ProductID after execution, so its direction must stay
                ' InputOutput.
                parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.InputOutput, ProductID))
                parameters.Add(ParameterHelper.CreateParameter("ProductName", SqlDbType.VarChar, ParameterDirection.Input, ProductName))
                parameters.Add(ParameterHelper.CreateParameter("ShortTastingNote", SqlDbType.VarChar, ParameterDirection.Input, ShortTastingNote))

                Dim result As New ProcResult With {
                .ProcName = "usp_SaveProductSelection",
                .RootName = "ProductSelection",
                .Parameters = parameters,
                .ProcType = Enums.ProcType.SAVE
            }

                ' show the hourglass
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim startTicks As Long = Date.Now.Ticks


                Try
                    ' open the database
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProductSelection),
                    .CommandText = result.ProcName
                }

                    cmd.Parameters.AddRange(parameters.ToArray)

                    ' save the data
                    cmd.ExecuteNonQuery()

                    ' if an ID was passed or created assign it
                    If cmd.Parameters("@ProductID").Value Is DBNull.Value Then
                        ' Throwing here routes a missing ID through the same Finalise path as
                        ' database errors.
                        Throw New Exception("No value was returned for ProductID")
                    Else
                        result.ReturnValue = cmd.Parameters("@ProductID").Value
                    End If

                    ' finalise the procResult
                    result.Finalise(webUserName, startTicks)

                Catch ex As SqlException
                    result.Finalise(webUserName, startTicks, , , ex)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, , ex)
                Finally
                    ' in all cases:
                    ' expire the relevant cache
                    CacheExpiry.ExpireSaveRelatedCache()

                    ' close the connection
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                End Try

                ' return the procResult
                Return result

            Finally
                ' hide the hourglass in the event of success or failure
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace
