Imports QUAVIRA.Common.Helpers
Imports System.Data.SqlClient
Imports System.Data

Namespace DAL.Silos.SalesOrder_Report
Public Class CacheExpiry
#Region "Constructor"
    Public Sub New()
    End Sub
#End Region
End Class
Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem
#Region "Query Variables"
    Property SalesOrderID As Integer?
#End Region

#Region "Query Properties"
    ''' <summary>
    ''' Returns a collection of SQL parameters based on the fields marked as inputs in stored procedure. E.g. @FeedID
    ''' </summary>
    ''' <value>Collection of SQL parameters</value>
    ''' <returns></returns>
    ''' <remarks>Code is NOT vulnerable to SQL injection as it uses parameterisation.  Used by DAL.Get and CacheItem.ExactMatch</remarks>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
            Return parameters
        End Get
    End Property
    ''' <summary>
    ''' Returns a collection of SQL parameters associated with the smallest subset of inputs. E.g. @FeedID to get all outlets with same owner. Defaults to all SQLParameters if SQLParameters.Count = LinqParameters.Count
    ''' </summary>
    ''' <value>Collection of SQL parameters</value>
    ''' <returns></returns>
    ''' <remarks>Code is NOT vulnerable to SQL injection as it uses parameterisation.  Used by DAL.Get</remarks>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parameters As New List(Of SqlParameter)
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property
#End Region

    Public Sub New()
    End Sub
    Public Sub New(ByVal SalesOrderID As Integer?)

        Me.SalesOrderID = SalesOrderID
    End Sub
End Class
''' <summary>
''' Data Access Layer that maintains a default in-memory cache of objects filled by sp. Cache is checked for exact matches prior to database calls. Substantially improves performance as default cache operates in Microsoft's concurrent collection: Blocking Collection and refreshed out of hours  
''' </summary>
Public Class API
#Region "Variables configured by user"
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    'Can be utilised by code outside the DAL for direct iteration through Get results
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrder_Report"
#End Region

#Region "Classes"
#End Region

#Region "Property Identifier"
    ''' <summary>
    ''' Returns true if a cache item with this unique identifier exists
    ''' </summary>
    ''' <param name="id">Unique cache identifier</param>
    ''' <value>True if a cache item with this unique identifier exists</value>
    ''' <returns></returns>
    ''' <remarks>Enables cachable messaging in worker</remarks>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property
#End Region


    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' Returns data from cached dataset if unexpired and exact-match lookup values. Result is copied from rows of first table if more than 1 table is returned
    ''' </summary>
    ''' <param name="SalesOrderID">Used to bound query, if Null or ommitted then all rows returned</param>
    ''' <returns>CacheItem</returns>
    ''' <remarks>Overload is valid as input parameters are not mandatory parameters of the stored procedure</remarks>
    Public Overloads Function [Get](Optional ByVal SalesOrderID As Integer? = Nothing) As CacheItem

        ' A fresh item carrying the query input is kept only when no cached entry matches. Its
        ' MasterData check below is what triggers the database load.
        Dim response As New CacheItem(SalesOrderID)
        response.ProcName = "usp_GetSalesOrder_Report"
        response.RootName = "SalesOrder_Report"
        response.RootDisplayName = "SalesOrder_Report"
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now
        Try
            'Purge elapsed items from list
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Entries are scanned latest expiry first, so the first match taken is the entry that
            ' stays valid longest.
            For Each item In CacheItemList.OrderByDescending(Function(cacheEntry) cacheEntry.ExpiryDateTime)
                If item.IsMaxRows Then
                    If item.SalesOrderID.ExactMatch(SalesOrderID) Then
                        response = item
                        Exit For
                    End If
                Else
                    If item.SalesOrderID.ExactMatch(SalesOrderID) Then
                        response = item
                        Exit For
                    End If
                End If
            Next

            If response.MasterData Is Nothing Then
                'Populate the parameters for the Cache reference
                response.CacheItemID = Date.Now.Ticks
                ' The query timeout, expiry and row cap are all read per load with the same key,
                ' so they stay consistent for one entry.
                response.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrder_Report)
                response.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrder_Report)
                response.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrder_Report)
                Dim connection As New Framework.Connection
                Dim sqlCommand As SqlCommand
                Dim sqlDataAdapter As New SqlDataAdapter
                Dim dataTable As New DataTable
                ' Captured before the connection opens, so the duration handed to Finalise covers
                ' both connect and fill.
                Dim startTicks As Long = Date.Now.Ticks
                'Required to assign database parameter types correctly
                response.Parameters = response.SQLParameters

                'Pick up profile config and populate data to cache
                Try
                    ' The busy indicator is shown only on a cache miss. The outer Finally hides it
                    ' on every path, including cache hits and early returns.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' OpenConn reports failure by returning False rather than throwing. Raising
                    ' here routes it through the general Catch so Finalise records it.
                    If connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(connection.ConnectionError)
                    sqlCommand = New SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = response.QueryTimeout, .CommandText = response.ProcName}
                    ' A fresh list is built rather than reusing response.Parameters, because a
                    ' SqlParameter cannot belong to two parameter collections at once.
                    sqlCommand.Parameters.AddRange(response.SQLParameters.ToArray)
                    sqlDataAdapter.SelectCommand = sqlCommand
                    ' Notifications, index upkeep and constraints are suspended during Fill.
                    ' EndLoadData re-enables them and can raise a constraint error into the Catch
                    ' below.
                    dataTable.BeginLoadData()
                    sqlDataAdapter.Fill(dataTable)
                    dataTable.EndLoadData()
                    ' MaxRows is nullable, and a Nothing cap makes this test False, so nothing is
                    ' truncated. Example: 1,250 rows with a cap of 1,000 keeps the first 1,000 and
                    ' flags IsMaxRows.
                    If dataTable.Rows.Count > response.MaxRows Then
                        response.IsMaxRows = True
                        dataTable = If(response.MaxRows.Value > 0, dataTable.AsEnumerable.Take(response.MaxRows.Value).CopyToDataTable, dataTable.Clone())
                    End If
                    ' The item is cached only after a complete fill. A failed load never enters
                    ' the cache, so the next call queries again.
                    response.MasterData = dataTable
                    'Add table to cache
                    CacheItemList.Add(response)
                    response.Finalise(webUserName, startTicks)

                Catch ex As SqlException
                    ' SqlException must be caught before Exception. It goes into a different
                    ' Finalise argument than other errors, keeping them distinguishable.
                    response.Finalise(webUserName, startTicks, , , ex)
                Catch ex As Exception
                    response.Finalise(webUserName, startTicks, , ex)
                Finally
                    connection?.CloseConn()
                    connection.Dispose()
                    sqlDataAdapter.Dispose()

                End Try
                'Couldn't get SQL connection
                If response.Success = False Then Return response
            End If

            ' IsMaxRows is stored on the cached item, so the truncation callback also fires when
            ' truncated data comes from cache.
            If response.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(response)

            Return response
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function


End Class
End Namespace
