' Reads, saves and deletes supplier records in SQL Server through stored procedures, opening a new
' connection for each call with the credentials given to the constructor. Get first drops expired
' entries from a shared thread-safe list, then returns the matching cached entry that expires
' last, and only on a miss runs the read procedure, caps the rows at the configured limit and adds
' the result to the list. Save and Delete run their procedures directly and, whether they succeed
' or not, then call the CacheExpiry routines. Each public method stamps
' RENNONOR.LastActivityDateTime first and invokes the hide-hourglass callback on the way out.
' Database errors are passed to Finalise on the returned object rather than rethrown.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Supplier
Public Class API

#Region "DataMembers"

    ''' <summary>
    ''' Kept for the life of the instance; every method opens its own connection with these values.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' A BlockingCollection lets parallel Get calls take and re-add entries safely. Entries are
    ''' removed and re-added during expiry, so their order in the list carries no meaning.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "Supplier"

    ''' <summary>
    ''' IDs are the DateTime.Now.Ticks values that Get gives each entry when it loads from the
    ''' database.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

#End Region

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#Region "Load"

    ''' <summary>
    ''' The CacheItem built from SupplierID is the default result. A cache hit replaces it, and only
    ''' on a miss is it filled from the database.
    ''' </summary>
    Public Function [Get](Optional SupplierID As Int32? = Nothing) As CacheItem
        Dim cacheItemToLoad As New CacheItem(SupplierID)
        cacheItemToLoad.ProcName = "usp_GetSupplier"
        cacheItemToLoad.RootName = "Supplier"
        cacheItemToLoad.RootDisplayName = "Supplier"

        Dim webUserName As String = Nothing

        ' Stamped before the cache lookup, so a call served from cache still counts as activity.
        RENNONOR.LastActivityDateTime = Date.Now()

        Try
            ''STEP 1. Expire cache.
            For i As Integer = 1 To CacheItemList.Count
                ' Count is read once, so the loop makes exactly that many take-and-re-add passes.
                ' Example: with 3 entries and 1 expired, each entry is taken once and 2 are put
                ' back.
                Dim taken As CacheItem = Nothing
                ' If TryTake finds the list empty because another thread emptied it, nothing is
                ' re-added on that pass.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ''STEP 2. Check if there exists a valid match.
            For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                ' Both branches keep only the first entry whose SupplierID matches through
                ' ExactMatch. Because the list is sorted by descending ExpiryDateTime, the match
                ' that expires last wins.
                If item.IsMaxRows Then
                    If (GeneralHelpers.ExactMatch(item.SupplierID, SupplierID)) Then
                        cacheItemToLoad = item
                        Exit For
                    End If
                Else
                    If (Not GeneralHelpers.ExactMatch(item.SupplierID, SupplierID)) Then
                        Continue For
                    End If
                    cacheItemToLoad = item
                    Exit For
                End If
            Next

            ''STEP 3. Get data from DB.
            If cacheItemToLoad.MasterData Is Nothing Then
                ' A MasterData of Nothing marks a cache miss. The tick value set here becomes the
                ' ID that CacheExists looks for.
                cacheItemToLoad.CacheItemID = DateTime.Now.Ticks
                ' The timeout, expiry minutes and row cap are all looked up for usp_GetSupplier
                ' before the query runs.
                cacheItemToLoad.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSupplier)
                cacheItemToLoad.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSupplier)
                cacheItemToLoad.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSupplier)

                Dim conn As New Framework.Connection
                Dim cmd As SqlCommand = Nothing
                Dim adapter As New SqlDataAdapter
                Dim tmpDataTable As New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks

                cacheItemToLoad.Parameters = cacheItemToLoad.SQLParameters

                Try
                    ' The hourglass is shown only on a cache miss, but the outer Finally hides it
                    ' on every path.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A failed open is turned into an Exception carrying ConnectionError, which
                    ' the general Catch below passes to Finalise.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheItemToLoad.QueryTimeout,
                        .CommandText = cacheItemToLoad.ProcName
                    }
                    cmd.Parameters.AddRange(cacheItemToLoad.SQLParameters.ToArray())
                    adapter.SelectCommand = cmd

                    ' BeginLoadData suspends notifications, index upkeep and constraints while
                    ' Fill adds rows, and EndLoadData turns them back on.
                    tmpDataTable.BeginLoadData()
                    adapter.Fill(tmpDataTable)
                    tmpDataTable.EndLoadData()

                    Dim actualRowCount As Int32 = tmpDataTable.Rows.Count()
                    ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows becomes True and
                    ' only the first 500 rows are kept. Exactly 500 rows sets no flag. If MaxRows
                    ' is Nothing, the comparison yields Nothing, which If treats as False, so
                    ' nothing is trimmed.
                    If (actualRowCount > cacheItemToLoad.MaxRows) Then
                        cacheItemToLoad.IsMaxRows = True
                        ' A MaxRows of 0 keeps an empty table with the same columns.
                        tmpDataTable = If(cacheItemToLoad.MaxRows.Value > 0, tmpDataTable.AsEnumerable.Take(cacheItemToLoad.MaxRows.Value).CopyToDataTable(), tmpDataTable.Clone())
                    End If

                    ' These lines are reached only after Fill succeeds, so a failed load is never
                    ' added to the cache.
                    cacheItemToLoad.MasterData = tmpDataTable
                    CacheItemList.Add(cacheItemToLoad)

                    ' On success Finalise receives no exception. A SqlException goes in the fifth
                    ' argument and any other exception in the fourth.
                    cacheItemToLoad.Finalise(webUserName, startTicks)
                Catch ex As SqlException
                    cacheItemToLoad.Finalise(webUserName, startTicks, , , ex)
                Catch ex As Exception
                    cacheItemToLoad.Finalise(webUserName, startTicks, , ex)
                Finally
                    ' The connection is closed and disposed even when the query throws. The
                    ' adapter is also disposed here.
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    adapter.Dispose()
                End Try

                ' A failed load returns at once and skips the max-rows handler. The outer Finally
                ' still hides the hourglass.
                If Not cacheItemToLoad.Success() Then
                    Return cacheItemToLoad
                End If
            End If

            ' Runs for fresh loads and for cache hits alike, because IsMaxRows is stored on the
            ' cached entry.
            If cacheItemToLoad.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItemToLoad)
            End If
            Return cacheItemToLoad
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

#End Region

#Region "Save"

    ''' <summary>
    ''' SupplierID is the only InputOutput parameter, so the procedure's value for it is read back
    ''' as ReturnValue. Every other argument is input only.
    ''' </summary>
    Public Function Save(
    BankAccountNo As String,
    BankAddress As String,
    BankName As String,
    BankSortCode As String,
    ClientID As Int32?,
    CurrencyID As Int32?,
    IsActive As Boolean,
    MainAddressID As Int32?,
    Notes As String,
    OperationCountryID As Int32?,
    SupplierID As Int32?,
    SupplierName As String,
    SupplierShortName As String,
    SupplierTypeID As Int32?,
    VATCountryID As Int32?,
    VATNo As String,
    AWRSCode As String) As Framework.ProcResult

        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now()

        Try
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("BankAccountNo", SqlDbType.VarChar, ParameterDirection.Input, BankAccountNo))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("BankAddress", SqlDbType.VarChar, ParameterDirection.Input, BankAddress))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("BankName", SqlDbType.VarChar, ParameterDirection.Input, BankName))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("BankSortCode", SqlDbType.VarChar, ParameterDirection.Input, BankSortCode))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, CurrencyID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("MainAddressID", SqlDbType.Int, ParameterDirection.Input, MainAddressID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("OperationCountryID", SqlDbType.Int, ParameterDirection.Input, OperationCountryID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.InputOutput, SupplierID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("SupplierName", SqlDbType.VarChar, ParameterDirection.Input, SupplierName))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("SupplierShortName", SqlDbType.VarChar, ParameterDirection.Input, SupplierShortName))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("SupplierTypeID", SqlDbType.Int, ParameterDirection.Input, SupplierTypeID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("VATCountryID", SqlDbType.Int, ParameterDirection.Input, VATCountryID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("VATNo", SqlDbType.VarChar, ParameterDirection.Input, VATNo))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("AWRSCode", SqlDbType.VarChar, ParameterDirection.Input, AWRSCode))

            ' Save does not use the instance cache list. The ProcResult carries the procedure
            ' name, parameters and type, and it is returned whatever the outcome.
            Dim procResult = New Framework.ProcResult() With {
            .ProcName = "usp_SaveSupplier",
            .RootName = "Supplier",
            .Parameters = parameters,
            .ProcType = DAL.Constants.Enums.ProcType.SAVE
            }

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As New Framework.Connection
            Dim cmd As SqlCommand
            Dim startTicks As Long

            ' The start ticks are taken just before the connection opens, so the timing given to
            ' Finalise includes the connection setup.
            startTicks = DateTime.Now.Ticks

            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                ' The timeout comes from the configuration for usp_SaveSupplier, looked up on
                ' every call.
                cmd = New SqlCommand With {
                .Connection = conn.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveSupplier),
                .CommandText = procResult.ProcName
                }
                cmd.Parameters.AddRange(parameters.ToArray())
                cmd.ExecuteNonQuery()

                ' A DBNull output is turned into an exception, so the general Catch records the
                ' call as failed instead of setting a ReturnValue.
                Dim returnID = cmd.Parameters("@SupplierID").Value
                If returnID Is DBNull.Value Then
                    Throw New Exception("No value was returned for SupplierID")
                Else
                    ' The non-null output is converted to Int32? to become the result's
                    ' ReturnValue.
                    procResult.ReturnValue = CType(returnID, Nullable(Of Int32))
                End If

                procResult.Finalise(webUserName, startTicks)
            Catch ex As SqlException
                procResult.Finalise(webUserName, startTicks, , , ex)
            Catch ex As Exception
                procResult.Finalise(webUserName, startTicks, , ex)
            Finally
                ' Placed in Finally so the related caches are expired even after a failed or
                ' partial save.
                CacheExpiry.ExpireSaveRelatedCache()

                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try

            Return procResult
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

#End Region

#Region "Delete"

    ''' <summary>
    ''' Follows the same steps as Save with a single input parameter; no output value is read back.
    ''' </summary>
    Public Function Delete(SupplierID As Int32?) As Framework.ProcResult
        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now()

        Try
            ' Unlike Save, SupplierID here is input only, so nothing is expected back from the
            ' procedure.
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))

            Dim procResult = New Framework.ProcResult() With {
            .ProcName = "usp_DeleteSupplier",
            .RootName = "Supplier",
            .Parameters = parameters,
            .ProcType = DAL.Constants.Enums.ProcType.DELETE
            }

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As New Framework.Connection
            Dim cmd As SqlCommand
            Dim startTicks As Long

            startTicks = DateTime.Now.Ticks

            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd = New SqlCommand With {
                .Connection = conn.Conn,
                .CommandType = CommandType.StoredProcedure,
                .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteSupplier),
                .CommandText = procResult.ProcName
                }
                cmd.Parameters.AddRange(parameters.ToArray())
                ' ExecuteNonQuery's returned row count is not checked, so a delete that matches no
                ' rows still reaches Finalise as a success.
                cmd.ExecuteNonQuery()

                procResult.Finalise(webUserName, startTicks)
            Catch ex As SqlException
                procResult.Finalise(webUserName, startTicks, , , ex)
            Catch ex As Exception
                procResult.Finalise(webUserName, startTicks, , ex)
            Finally
                ' Runs whether the delete succeeded or failed, as Save does with its own expiry
                ' routine.
                CacheExpiry.ExpireDeleteRelatedCache()

                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try

            ' Errors are recorded by Finalise on procResult, so callers must inspect it rather
            ' than rely on an exception.
            Return procResult
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

#End Region

End Class
End Namespace
