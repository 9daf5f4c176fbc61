Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports Microsoft.SqlServer
Imports Microsoft.VisualBasic
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ProductTag

    ''' <summary>
    ''' Data access for product tags. Reads go through the timed CacheItemList, while Save and
    ''' Delete call their procedures directly and then clear the related caches.
    ''' </summary>
    Public Class API

#Region " Properties "

        Private ReadOnly _appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials
        ''' <summary>
        ''' Shared across calls. Save and Delete clear it through CacheExpiry, by way of
        ''' RENNONOR.DataLayer.ProductTag.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ProductTag"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True. Ids are Date.Now ticks, where one tick is 100 ns.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

#End Region

#Region " Constructor "

        Public Sub New(appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region " Get Function "
        ''' <summary>
        ''' Returns the latest unexpired cached tag list, or runs usp_GetProductTag when none is
        ''' left. Failures come back as a CacheItem with Success false, not as an exception.
        ''' </summary>
        Public Function [Get]() As CacheItem


            'Initialise CacheItem template for cache list
            Dim cacheItem As New CacheItem
            cacheItem.ProcName = "usp_GetProductTag"
            cacheItem.RootName = "ProductTag"
            cacheItem.RootDisplayName = "ProductTag"

            ' Specify UI procedures
            Dim webUserName As String = Nothing
            ' Activity time is stamped on cache hits as well as on queries.
            RENNONOR.LastActivityDateTime = DateTime.Now

            ' The Finally hides the hourglass on every exit, but Show is only invoked when the
            ' procedure actually runs. Hide handlers must therefore tolerate a hide without a
            ' matching show.
            Try
                'Remove expired cache list items
                Dim takenItem As CacheItem = Nothing
                For i As Integer = 1 To CacheItemList.Count
                    If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then
                        CacheItemList.Add(takenItem)
                    End If
                Next

                ' Find most recent cache item for request in list
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    ' Takes the item that expires last. If the list is empty, the fresh template
                    ' stays and its Nothing MasterData forces a query.
                    cacheItem = item
                    Exit For
                Next

                ' Need to query if no valid cache item
                If cacheItem.MasterData Is Nothing Then

                    ' Cache result on new cache item in list
                    cacheItem.CacheItemID = Date.Now.Ticks
                    'Below parameters not preserved in cache list item.
                    cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetProductTag)
                    ' QueryTimeout, CacheExpiryMins and MaxRows are read fresh for each query.
                    ' Only the values stored on the listed item are reused on later hits.
                    cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetProductTag)
                    cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetProductTag)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim adapter As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Long = DateTime.Now.Ticks

                    'Load dynamic sql parameters from procedure meta data
                    cacheItem.Parameters = cacheItem.SQLParameters

                    'Open conection and execute procedure
                    Try
                        ' Show HourGlass if assigned (may be called from ISP service thru DAL Facade)
                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' Open db connection
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        ' Create command object for stored procedure
                        cmd = New SqlCommand With {.Connection = conn.Conn,
                                                    .CommandType = CommandType.StoredProcedure,
                                                    .CommandTimeout = cacheItem.QueryTimeout,
                                                    .CommandText = cacheItem.ProcName}

                        ' Create sql parameters
                        cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                        ' Execute procedure, fill data table
                        adapter.SelectCommand = cmd
                        dt.BeginLoadData()
                        adapter.Fill(dt)
                        dt.EndLoadData()

                        'Check if rows returned exceeds maximum allowed
                        Dim rowCount As Integer = dt.Rows.Count
                        ' With MaxRows 500 and 620 rows returned, only the first 500 are kept and
                        ' IsMaxRows is set. If MaxRows is zero or less and rows come back, an empty
                        ' table with the same columns is kept.
                        If rowCount > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            dt = If(cacheItem.MaxRows > 0, dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable, dt.Clone())
                        End If

                        'Save data
                        cacheItem.MasterData = dt
                        ' MasterData is set before the item is listed, so a listed item always
                        ' carries data. If the fill throws, nothing is added and the next call
                        ' queries again.
                        CacheItemList.Add(cacheItem)

                        'Finalise proc result
                        cacheItem.Finalise(webUserName, startTicks)

                    Catch ex As SqlException
                        cacheItem.Finalise(webUserName, startTicks, sqlException:=ex)
                    Catch ex As Exception
                        cacheItem.Finalise(webUserName, startTicks, exception:=ex)
                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()

                        adapter.Dispose()

                    End Try

                    ' A failed item was never added to the list. It is returned before the
                    ' max-rows event is raised.
                    If Not cacheItem.Success Then
                        Return cacheItem
                    End If

                End If

                ' Raise HandleIfMaxRows Event
                If cacheItem.IsMaxRows Then
                    ' Raised on cache hits too, so every call that serves truncated data raises it
                    ' again.
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If

                Return cacheItem

            Finally

                ' Hide HourGlass if assigned (may be called from ISP service thru DAL Facade)
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function
#End Region

#Region " Save Function "
        ''' <summary>
        ''' Inserts or updates one tag. ProductTagID is InputOutput so the procedure can return the
        ''' saved id, which is read back into ReturnValue.
        ''' </summary>
        Public Function Save(ByVal ProductTagID As Integer?,
                             ByVal ProductTagName As String) As ProcResult


            'Initialise SQL parameters
            Dim parameters As New List(Of SqlClient.SqlParameter)

            'Register input parameter values
            Dim webUserName As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                ' The lookup further down uses "@ProductTagID", so the name CreateParameter
                ' produces must match it exactly.
                parameters.Add(ParameterHelper.CreateParameter("ProductTagID", SqlDbType.Int, ParameterDirection.InputOutput, ProductTagID))
                parameters.Add(ParameterHelper.CreateParameter("ProductTagName", SqlDbType.VarChar, ParameterDirection.Input, ProductTagName))

                'Instantiate proc result object
                Dim procResult As New ProcResult With {.ProcName = "usp_SaveProductTag",
                                                         .RootName = "ProductTag",
                                                         .Parameters = parameters,
                                                         .ProcType = Constants.Enums.ProcType.SAVE}

                ' Show HourGlass if assigned (may be called from ISP service thru DAL Facade)
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                'Open conection and execute procedure
                Try

                    ' Open db connection
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    ' Create command object for stored procedure
                    cmd = New SqlCommand With {.Connection = conn.Conn,
                                               .CommandType = CommandType.StoredProcedure,
                                               .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProductTag),
                                               .CommandText = procResult.ProcName}

                    ' Create sql parameters
                    cmd.Parameters.AddRange(parameters.ToArray)

                    ' Execute procedure
                    cmd.ExecuteNonQuery()

                    ' Get return value
                    If cmd.Parameters("@ProductTagID").Value Is DBNull.Value Then
                        ' A DBNull id is treated as a failure and ends in the generic catch below.
                        Throw New Exception("No value was returned for ProductTagID")
                    Else
                        procResult.ReturnValue = CType(cmd.Parameters("@ProductTagID").Value, Integer?)
                    End If

                    'Finalise proc result
                    procResult.Finalise(webUserName, startTicks)

                Catch ex As SqlException
                    procResult.Finalise(webUserName, startTicks, sqlException:=ex)
                Catch ex As Exception
                    procResult.Finalise(webUserName, startTicks, exception:=ex)
                Finally
                    'Expire cache
                    CacheExpiry.ExpireSaveRelatedCache()

                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()

                End Try

                Return procResult

            Finally

                ' Hide HourGlass if assigned (may be called from ISP service thru DAL Facade)
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function
#End Region

#Region " Delete Function "
        ''' <summary>
        ''' Deletes one tag. The result carries no return value, and failures are reported through
        ''' Finalise rather than thrown.
        ''' </summary>
        Public Function Delete(ByVal ProductTagID As Integer?) As ProcResult


            'Initialise SQL parameters
            Dim parameters As New List(Of SqlClient.SqlParameter)

            'Register input parameter values
            Dim webUserName As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                parameters.Add(ParameterHelper.CreateParameter("ProductTagID", SqlDbType.Int, ParameterDirection.Input, ProductTagID))

                'Instantiate proc result object
                Dim procResult As New ProcResult With {.ProcName = "usp_DeleteProductTag",
                                                         .RootName = "ProductTag",
                                                         .Parameters = parameters,
                                                         .ProcType = Constants.Enums.ProcType.DELETE}

                ' Show HourGlass if assigned (may be called from ISP service thru DAL Facade)
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                'Open conection and execute procedure
                Try

                    ' Open db connection
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    ' Create command object for stored procedure
                    cmd = New SqlCommand With {.Connection = conn.Conn,
                                               .CommandType = CommandType.StoredProcedure,
                                               .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteProductTag),
                                               .CommandText = procResult.ProcName}

                    ' Create sql parameters
                    cmd.Parameters.AddRange(parameters.ToArray)

                    ' Execute procedure
                    cmd.ExecuteNonQuery()

                    'Finalise proc result
                    procResult.Finalise(webUserName, startTicks)

                Catch ex As SqlException
                    procResult.Finalise(webUserName, startTicks, sqlException:=ex)
                Catch ex As Exception
                    procResult.Finalise(webUserName, startTicks, exception:=ex)
                Finally
                    'Expire cache
                    CacheExpiry.ExpireDeleteRelatedCache()

                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()

                End Try

                Return procResult

            Finally

                ' Hide HourGlass if assigned (may be called from ISP service thru DAL Facade)
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function
#End Region

    End Class

#Region " CacheExpiry "

    Public Class CacheExpiry

        Public Shared Sub ExpireSaveRelatedCache()
            RENNONOR.DataLayer.ProductTag.CacheItemList.Clear()
        End Sub

        ''' <summary>
        ''' A deleted tag can appear in stock, product and sales results, so all of those caches are
        ''' emptied, not only the tag caches.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            RENNONOR.DataLayer.Movement_CurrentStock.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_LocationStock_DutyPaidList.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_RetailStock.CacheItemList.Clear()
            RENNONOR.DataLayer.Movement_TotalStockList.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_FlagList.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Product_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductTag.CacheItemList.Clear()
            RENNONOR.DataLayer.ProductTagItem.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_SalesAnalysis_EMailAddress.CacheItemList.Clear()
            RENNONOR.DataLayer.SalesOrderLine_TradingComparison.CacheItemList.Clear()


        End Sub

    End Class

#End Region

#Region " Cache Item "

    Public Class CacheItem
        Inherits QUAVIRA.Common.DAL.Framework.CacheItem

#Region " Properties "

        ''' <summary>
        ''' Builds a new list on each read. A SqlParameter can belong to only one command's
        ''' parameter collection, so the list assigned to Parameters and the one given to the
        ''' command never share objects. The procedure takes no parameters, so the list is empty.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameters As New List(Of SqlParameter)

                '0. Check to ensure all mandatory parameters are supplied
                'None

                '1. Add values to mandatory parameters
                'None

                '2.Check max length of optional string parameters
                'None

                Return parameters
            End Get
        End Property

        ''' <summary>
        ''' Holds the same parameters as SQLParameters, as a separate new list on each read.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get

                Dim parameters As New List(Of SqlParameter)

                '0. Check to ensure all mandatory parameters are supplied
                'None

                '1. Add Values to mandatory parameters
                'None

                'Add sql parameters
                parameters.AddRange(SQLParameters)

                Return parameters
            End Get
        End Property
#End Region

#Region " Constructor "

        Public Sub New()

        End Sub

#End Region

    End Class

#End Region

#Region " Fields "

    ''' <summary>
    ''' Upper-case column names for the tag rows.
    ''' </summary>
    Public Module Fields
        Public PRODUCTTAGID As String = "PRODUCTTAGID"
        Public PRODUCTTAGNAME As String = "PRODUCTTAGNAME"
    End Module

#End Region

End Namespace
