' Reads, saves and deletes broking bonded stock records through stored procedures, and keeps read
' results in an in-memory list of CacheItem objects. Get first drops expired entries and then
' looks for a cached entry whose keys cover the request. Only when none is chosen does it open a
' connection, run usp_GetBrokingBondedStock, cap the rows at MaxRows and add the result to
' CacheItemList. Whatever the source, Get returns ApplyLinq's filtered copy rather than the cached
' table. Save and Delete run their procedures, record the outcome through ProcResult.Finalise, and
' call CacheExpiry in every case. Every public call updates RENNONOR.LastActivityDateTime and
' hides the optional hourglass delegate when it finishes.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Data.SqlClient

Namespace DAL.Silos.BrokingBondedStock
    Public Class API
        ''' <summary>
        ''' Credentials used to open a new connection on every Get that queries the database and on
        ''' every Save and Delete.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Cached query results. Get removes expired entries and appends new ones, and CacheExpiry
        ''' clears a list of the same name on RENNONOR.DataLayer. BlockingCollection lets several
        ''' threads take and add items concurrently.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "BrokingBondedStock"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns rows for the given keys, where a key left as Nothing places no restriction.
        ''' Database failures are not thrown; they are recorded on the returned item through
        ''' Finalise, so callers can check Success.
        ''' </summary>
        Public Function [Get](Optional BrokingBondedStockID As Integer? = Nothing,
                              Optional ClientID As Integer? = Nothing,
                              Optional LocationID As Integer? = Nothing,
                              Optional ProductID As Integer? = Nothing) As CacheItem

            ' Starts as the request itself. It is replaced by a cached entry when one fits, and
            ' otherwise it is filled from the database.
            Dim cacheResult As New CacheItem(BrokingBondedStockID, ClientID, LocationID, ProductID)
            cacheResult.ProcName = "usp_GetBrokingBondedStock"
            cacheResult.RootName = "BrokingBondedStock"
            cacheResult.RootDisplayName = "BrokingBondedStock"
            Dim webUserName As String = Nothing
            Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
            Try
                Dim itemX As CacheItem = Nothing
                ' BlockingCollection cannot remove a chosen item, so each entry is taken once and
                ' put back only if it has not yet expired. With the default FIFO queue, looping
                ' Count times visits each entry once. A failed TryTake means the collection
                ' emptied in the meantime, for example through a concurrent Clear.
                For i As Integer = 1 To CacheItemList.Count
                    If Not CacheItemList.TryTake(itemX) Then Exit For
                    If itemX.ExpiryDateTime > Date.Now Then CacheItemList.Add(itemX)
                Next

                Dim use As CacheItem
                ' Latest expiry first, so the most recently fetched suitable entry wins.
                For Each use In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' A truncated entry holds only the first MaxRows rows, so filtering it for a
                    ' narrower request could miss rows. It is reused only when all four keys pass
                    ' ExactMatch against the request.
                    If use.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(use.BrokingBondedStockID, BrokingBondedStockID) AndAlso
                           GeneralHelpers.ExactMatch(use.ClientID, ClientID) AndAlso
                           GeneralHelpers.ExactMatch(use.LocationID, LocationID) AndAlso
                           GeneralHelpers.ExactMatch(use.ProductID, ProductID) Then
                            cacheResult = use
                            Exit For
                        End If
                    Else
                        ' A full entry can serve any request that agrees with each key it was
                        ' fetched with, and its Nothing keys restrict nothing. Example: an entry
                        ' fetched with only ClientID 5 can serve a request for ClientID 5 and
                        ' ProductID 9, because its ProductID is Nothing and ApplyLinq later
                        ' narrows the rows to product 9.
                        If use.BrokingBondedStockID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(use.BrokingBondedStockID, BrokingBondedStockID) Then
                            Continue For
                        End If
                        If use.ClientID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(use.ClientID, ClientID) Then
                            Continue For
                        End If
                        If use.LocationID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(use.LocationID, LocationID) Then
                            Continue For
                        End If
                        If use.ProductID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(use.ProductID, ProductID) Then
                            Continue For
                        End If
                        cacheResult = use
                        Exit For
                    End If
                Next

                ' The query runs only when no entry with data was chosen.
                If cacheResult.MasterData Is Nothing Then
                    ' The current time in ticks becomes the entry's ID, which is the value
                    ' CacheExists looks up.
                    cacheResult.CacheItemID = Date.Now.Ticks
                    ' Timeout, cache lifetime and row cap all come from per-procedure settings on
                    ' RENNONOR.DataLayer.
                    cacheResult.QueryTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetBrokingBondedStock)
                    cacheResult.CacheExpiryMins = Common.Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetBrokingBondedStock)
                    cacheResult.MaxRows = Common.Helpers.RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetBrokingBondedStock)

                    Using conn As New Connection

                        Dim cmd As SqlCommand
                        Dim adapter As New SqlDataAdapter
                        Dim proxyData As New DataTable
                        Dim startTicks As Long = Now.Ticks

                        ' Each read of SQLParameters builds new SqlParameter objects. The list
                        ' kept on Parameters and the set added to the command are therefore
                        ' separate, because a SqlParameter can belong to only one collection.
                        cacheResult.Parameters = cacheResult.SQLParameters

                        Try
                            ' The hourglass is shown only on the database path. The outer Finally
                            ' hides it on every path, including cache hits.
                            RENNONOR.ShowDALHourGlass?.Invoke()
                            ' A connection failure is turned into an exception so that the catch
                            ' below records it on the result.
                            If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)
                            cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheResult.QueryTimeout, .CommandText = cacheResult.ProcName}
                            cmd.Parameters.AddRange(cacheResult.SQLParameters.ToArray)
                            adapter.SelectCommand = cmd

                            ' BeginLoadData suspends notifications, index maintenance and
                            ' constraints while Fill loads the rows, and EndLoadData restores
                            ' them.
                            proxyData.BeginLoadData()
                            adapter.Fill(proxyData)
                            proxyData.EndLoadData()

                            ' Example: with MaxRows 500 and 730 rows fetched, the first 500 are
                            ' kept and IsMaxRows is set. A cap of zero keeps only the columns,
                            ' through Clone, because CopyToDataTable cannot be called on an empty
                            ' sequence.
                            If proxyData.Rows.Count > cacheResult.MaxRows Then
                                cacheResult.IsMaxRows = True
                                proxyData = If(cacheResult.MaxRows > 0, proxyData.AsEnumerable.Take(cacheResult.MaxRows).CopyToDataTable, proxyData.Clone())
                            End If

                            ' The entry is cached only after a successful fill. A failed query
                            ' leaves MasterData unset and adds nothing to the list.
                            cacheResult.MasterData = proxyData
                            CacheItemList.Add(cacheResult)
                            cacheResult.Finalise(webUserName, startTicks)

                        Catch sqlEx As SqlException
                            ' SQL errors and other errors go to different Finalise arguments, so
                            ' the result keeps them apart.
                            cacheResult.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)
                        Catch ex As Exception
                            cacheResult.Finalise(webUserName, startTicks, Nothing, ex)
                        Finally
                            conn.CloseConn()
                            conn.Dispose()
                            adapter.Dispose()
                        End Try

                        ' A failed fetch is returned as it is, without ApplyLinq, which needs
                        ' MasterData.
                        If cacheResult.Success = False Then Return cacheResult
                    End Using
                End If
                ' Raised for truncated results whether they came from the cache or from the
                ' database.
                If cacheResult.IsMaxRows Then Common.Helpers.RENNONOR.HandleDALIsMaxRows?.Invoke(cacheResult)

                ' Callers get a new item holding a filtered copy of the rows, so changes they make
                ' do not reach the cached table.
                Return cacheResult.ApplyLinq(BrokingBondedStockID, ClientID, LocationID, ProductID)
            Finally
                Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Sends the values to usp_SaveBrokingBondedStock and returns a ProcResult whose
        ''' ReturnValue is the BrokingBondedStockID the procedure hands back. Errors raised inside
        ''' the connection block, including the exceptions thrown there on purpose, are caught and
        ''' recorded through Finalise rather than propagated.
        ''' </summary>
        Public Function Save(BatchSize As Integer?,
                             BrokingBondedStockID As Integer?,
                             ClientID As Integer?,
                             CommissionExcVAT As Decimal?,
                             ItemPriceExcVAT As Decimal?,
                             ItemQty As Decimal?,
                             LocationID As Integer?,
                             Notes As String,
                             ProductID As Integer?,
                             RotationNo As String,
                             SalesOrderLineID As Integer?) As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing

            Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
            Try
                parameters.Add(ParameterHelper.CreateParameter("BatchSize", SqlDbType.Int, ParameterDirection.Input, BatchSize))
                ' This is the only InputOutput parameter. The ID goes in, possibly as Nothing, and
                ' the procedure's value is read back after execution.
                parameters.Add(ParameterHelper.CreateParameter("BrokingBondedStockID", SqlDbType.Int, ParameterDirection.InputOutput, BrokingBondedStockID))
                parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                parameters.Add(ParameterHelper.CreateParameter("CommissionExcVAT", SqlDbType.Money, ParameterDirection.Input, CommissionExcVAT))
                parameters.Add(ParameterHelper.CreateParameter("ItemPriceExcVAT", SqlDbType.Money, ParameterDirection.Input, ItemPriceExcVAT))
                parameters.Add(ParameterHelper.CreateParameter("ItemQty", SqlDbType.Decimal, ParameterDirection.Input, ItemQty))
                parameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
                parameters.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
                parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
                parameters.Add(ParameterHelper.CreateParameter("RotationNo", SqlDbType.VarChar, ParameterDirection.Input, RotationNo))
                parameters.Add(ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))

                Dim procResult = New ProcResult With {.ProcName = "usp_SaveBrokingBondedStock", .RootName = "BrokingBondedStock", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.SAVE}

                RENNONOR.ShowDALHourGlass?.Invoke()

                Using conn As New Connection
                    Dim cmd As SqlCommand
                    Dim startTicks As Long = Now.Ticks

                    Try
                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveBrokingBondedStock), .CommandText = procResult.ProcName}
                        cmd.Parameters.AddRange(parameters.ToArray)
                        cmd.ExecuteNonQuery()

                        ' The lookup uses the "@" form of the name, so it relies on
                        ' CreateParameter naming the parameter that way. A DBNull value is
                        ' reported as an error through the catch below.
                        If cmd.Parameters("@BrokingBondedStockID").Value Is DBNull.Value Then
                            Throw New Exception("No value was returned for BrokingBondedStockID")
                        Else
                            procResult.ReturnValue = cmd.Parameters("@BrokingBondedStockID").Value
                        End If

                        procResult.Finalise(webUserName, startTicks)

                    Catch sqlEx As SqlException
                        procResult.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)
                    Catch ex As Exception
                        procResult.Finalise(webUserName, startTicks, Nothing, ex)
                    Finally
                        ' Runs on success and on failure alike, so related caches are cleared even
                        ' after a failed save.
                        CacheExpiry.ExpireSaveRelatedCache()
                        conn.CloseConn()
                    End Try
                End Using

                Return procResult
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Follows the same connect, execute and Finalise pattern as Save, with a single input key
        ''' and no value read back. Related caches are cleared in the Finally whatever the outcome.
        ''' </summary>
        Public Function Delete(BrokingBondedStockID As Integer?) As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing

            Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
            Try
                parameters.Add(ParameterHelper.CreateParameter("BrokingBondedStockID", SqlDbType.Int, ParameterDirection.Input, BrokingBondedStockID))
                Dim procResult = New ProcResult With {.ProcName = "usp_DeleteBrokingBondedStock", .RootName = "BrokingBondedStock", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.DELETE}
                RENNONOR.ShowDALHourGlass?.Invoke()
                Using conn As New Connection

                    Dim cmd As SqlCommand
                    Dim startTicks As Long = Now.Ticks

                    Try
                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)
                        cmd = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteBrokingBondedStock), .CommandText = procResult.ProcName}
                        cmd.Parameters.AddRange(parameters.ToArray)
                        cmd.ExecuteNonQuery()

                        procResult.Finalise(webUserName, startTicks)
                    Catch sqlEx As SqlException
                        procResult.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)
                    Catch ex As Exception
                        procResult.Finalise(webUserName, startTicks, Nothing, ex)
                    Finally
                        CacheExpiry.ExpireDeleteRelatedCache()
                        conn.CloseConn()
                    End Try
                End Using

                Return procResult
            Finally
                Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class
End Namespace
