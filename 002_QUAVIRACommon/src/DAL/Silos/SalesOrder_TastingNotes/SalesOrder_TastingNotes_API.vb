Imports QUAVIRA.Common.Helpers
Imports System.Data.SqlClient
Imports System.Data

Namespace DAL.Silos.SalesOrder_TastingNotes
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
    Friend Property CacheName As String = "SalesOrder_TastingNotes"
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
        ' A fresh item carrying the query input survives only when no cached entry matches. Its
        ' empty MasterData then causes the database load.
        Dim response As New CacheItem(SalesOrderID)
        response.ProcName = "usp_GetSalesOrder_TastingNotes"
        response.RootName = "SalesOrder_TastingNotes"
        response.RootDisplayName = "SalesOrder_TastingNotes"
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now
        Try
            'Purge elapsed items from list
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Ordering by latest expiry means the first matching entry is the one that remains
            ' valid longest.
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
                ' The timeout, expiry minutes and row cap share one key and are read on each load.
                response.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrder_TastingNotes)
                response.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrder_TastingNotes)
                response.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrder_TastingNotes)
                Dim connection As New Framework.Connection
                Dim sqlCommand As SqlCommand
                Dim sqlDataAdapter As New SqlDataAdapter
                Dim dataTable As New DataTable
                ' Taken before opening the connection, so the elapsed time given to Finalise
                ' includes both connecting and filling.
                Dim startTicks As Long = Date.Now.Ticks
                'Required to assign database parameter types correctly
                response.Parameters = response.SQLParameters

                'Pick up profile config and populate data to cache
                Try
                    ' The indicator appears only when the database is hit. The outer Finally hides
                    ' it whether the result came from cache, failure or a load.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' A False return from OpenConn is turned into an exception so the general
                    ' Catch passes it to Finalise.
                    If connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(connection.ConnectionError)
                    sqlCommand = New SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = response.QueryTimeout, .CommandText = response.ProcName}
                    ' New parameter objects are required here, because a SqlParameter already held
                    ' by another collection cannot be added again.
                    sqlCommand.Parameters.AddRange(response.SQLParameters.ToArray)
                    sqlDataAdapter.SelectCommand = sqlCommand
                    ' Constraint checks and index maintenance pause during Fill. EndLoadData can
                    ' then raise a constraint error that the Catch records.
                    dataTable.BeginLoadData()
                    sqlDataAdapter.Fill(dataTable)
                    dataTable.EndLoadData()
                    ' A Nothing MaxRows makes the comparison False, leaving all rows. Example: 600
                    ' rows with a cap of 500 keeps rows 1 to 500 and sets IsMaxRows.
                    If dataTable.Rows.Count > response.MaxRows Then
                        response.IsMaxRows = True
                        dataTable = If(response.MaxRows.Value > 0, dataTable.AsEnumerable.Take(response.MaxRows.Value).CopyToDataTable, dataTable.Clone())
                    End If
                    ' Caching happens only after a successful fill, so errors are never cached and
                    ' the next call retries.
                    response.MasterData = dataTable
                    'Add table to cache
                    CacheItemList.Add(response)
                    response.Finalise(webUserName, startTicks)

                Catch ex As SqlException
                    ' This Catch must precede the general one. SQL errors fill a separate Finalise
                    ' argument from other exceptions.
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

            ' The flag travels with the cached item, so users are told about truncation on cache
            ' hits as well.
            If response.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(response)

            Return response
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function


End Class
End Namespace
