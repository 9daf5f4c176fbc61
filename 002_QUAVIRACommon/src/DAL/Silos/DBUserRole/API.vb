Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.GeneralHelpers

Namespace DAL.Silos.DBUserRole
Public Class API
#Region "Global Members"
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBUserRole"

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property
#End Region

#Region "Get Functions"
    ''' <summary>
    ''' Returns a cached item with the same parameters when one has not expired, otherwise fills a
    ''' new one from usp_Permissions_GetDBUserRole. Expired items are purged first. Errors are recorded on the item
    ''' through Finalise; the caller checks Success.
    ''' </summary>
    Public Function [Get](Optional ByVal IsNotSystem As Boolean = Nothing, Optional ByVal UserRoleID As Integer? = Nothing, Optional ByVal IsWebServiceUser As Boolean = Nothing) As CacheItem

        Dim objCacheItem As New CacheItem(IsNotSystem, UserRoleID, IsWebServiceUser)
        With objCacheItem
            .ProcName = "usp_Permissions_GetDBUserRole"
            .RootName = "DBUserRole"
            .RootDisplayName = "DBUserRole"
        End With
        Dim webUserName As String = Nothing
        LastActivityDateTime = DateTime.Now
        Try

            'loop through cache items and remove originals > ExpiryMins
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'find if there is a cache item for this query
            For Each objItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                If ExactMatch(objItem.IsNotSystem, IsNotSystem) AndAlso
                    ExactMatch(objItem.UserRoleID, UserRoleID) AndAlso
                    ExactMatch(objItem.IsWebServiceUser, IsWebServiceUser) Then
                    objCacheItem = objItem
                    Exit For
                End If
            Next

            ' Cached items always hold MasterData, so Nothing here means the database is queried.
            If objCacheItem.MasterData Is Nothing Then
                objCacheItem.CacheItemID = DateTime.Now.Ticks
                objCacheItem.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUserRole)
                objCacheItem.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUserRole)
                objCacheItem.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUserRole)

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim Adapter As New SqlDataAdapter
                Dim dt As New DataTable
                Dim StartTicks As Long = DateTime.Now.Ticks

                objCacheItem.Parameters = objCacheItem.SQLParameters

                Try
                    ShowDALHourGlass?.Invoke()
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = objCacheItem.QueryTimeout,
                        .CommandText = objCacheItem.ProcName
                    }
                    cmd.Parameters.AddRange(objCacheItem.Parameters.ToArray)

                    Adapter.SelectCommand = cmd
                    dt.BeginLoadData()
                    Adapter.Fill(dt)
                    dt.EndLoadData()
                    If dt.Rows.Count > objCacheItem.MaxRows Then
                        objCacheItem.IsMaxRows = True
                        dt = If(objCacheItem.MaxRows.Value > 0, dt.AsEnumerable.Take(objCacheItem.MaxRows.Value).CopyToDataTable, dt.Clone())
                    End If
                    objCacheItem.MasterData = dt
                    CacheItemList.Add(objCacheItem)
                    objCacheItem.Finalise(webUserName, StartTicks)

                Catch ex As SqlException
                    objCacheItem.Finalise(webUserName, StartTicks, , , ex)
                Catch ex As Exception
                    objCacheItem.Finalise(webUserName, StartTicks, , ex)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    Adapter.Dispose()
                End Try

                If objCacheItem.Success = False Then Return objCacheItem

            End If

            If objCacheItem.IsMaxRows = True Then HandleDALIsMaxRows?.Invoke(objCacheItem)

            Return objCacheItem
        Finally
            HideDALHourGlass?.Invoke()
        End Try
    End Function
#End Region

#Region "Save and Delete"

    ''' <summary>
    ''' Saves a role (a new one when UserRoleID is Nothing); ReturnValue is the role's ID.
    ''' </summary>
    Public Function Save(ByVal UserRoleID As Integer?, ByVal UserRoleName As String, ByVal UserRoleTypeID As Integer?, ByVal IsWebUser As Boolean?, ByVal IsWindowsUser As Boolean?) As ProcResult
        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing
        LastActivityDateTime = Date.Now
        Try
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.InputOutput, UserRoleID))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("UserRoleName", SqlDbType.VarChar, ParameterDirection.Input, UserRoleName))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("UserRoleTypeID", SqlDbType.Int, ParameterDirection.Input, UserRoleTypeID))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsWebUser", SqlDbType.Bit, ParameterDirection.Input, IsWebUser))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsWindowsUser", SqlDbType.Bit, ParameterDirection.Input, IsWindowsUser))
            Dim result As New ProcResult With {.ProcName = "usp_Permissions_SaveDBUserRole", .RootName = "DBUserRole", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.SAVE}
            ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim startTicks = Date.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                Dim cmd As New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandText = result.ProcName,
                                                  .CommandTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_SaveDBUserRole)}
                cmd.Parameters.AddRange(parameters.ToArray)
                cmd.ExecuteNonQuery()
                If cmd.Parameters("@UserRoleID").Value Is DBNull.Value Then Throw New Exception("No value was returned for UserRoleID")
                result.ReturnValue = DirectCast(cmd.Parameters("@UserRoleID").Value, Integer?)
                result.Finalise(webUserName, startTicks)
            Catch ex As SqlException
                result.Finalise(webUserName, startTicks, , , ex)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, , ex)
            Finally
                CacheExpiry.ExpireSaveRelatedCache()
                conn.CloseConn()
                conn.Dispose()
            End Try
            Return result
        Finally
            HideDALHourGlass?.Invoke()
        End Try
    End Function

    Public Function Delete(ByVal UserRoleID As Integer?) As ProcResult
        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing
        LastActivityDateTime = Date.Now
        Try
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, UserRoleID))
            Dim result As New ProcResult With {.ProcName = "usp_Permissions_DeleteDBUserRole", .RootName = "DBUserRole", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.DELETE}
            ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim startTicks = Date.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                Dim cmd As New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandText = result.ProcName,
                                                  .CommandTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_DeleteDBUserRole)}
                cmd.Parameters.AddRange(parameters.ToArray)
                cmd.ExecuteNonQuery()
                result.Finalise(webUserName, startTicks)
            Catch ex As SqlException
                result.Finalise(webUserName, startTicks, , , ex)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, , ex)
            Finally
                CacheExpiry.ExpireDeleteRelatedCache()
                conn.CloseConn()
                conn.Dispose()
            End Try
            Return result
        Finally
            HideDALHourGlass?.Invoke()
        End Try
    End Function
#End Region

End Class
End Namespace
