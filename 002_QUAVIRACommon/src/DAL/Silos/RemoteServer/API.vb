Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.GeneralHelpers

Namespace DAL.Silos.RemoteServer
Public Class API
#Region "Global Members"
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "RemoteServer"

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
    ''' new one from usp_System_GetRemoteServer. Expired items are purged first. Errors are recorded on the item
    ''' through Finalise; the caller checks Success.
    ''' </summary>
    Public Function [Get](Optional ByVal RemoteServerID As Integer? = Nothing, Optional ByVal RemoteServerTypeID As Integer? = Nothing) As CacheItem

        Dim objCacheItem As New CacheItem(RemoteServerID, RemoteServerTypeID)
        With objCacheItem
            .ProcName = "usp_System_GetRemoteServer"
            .RootName = "RemoteServer"
            .RootDisplayName = "RemoteServer"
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
                If ExactMatch(objItem.RemoteServerID, RemoteServerID) AndAlso
                    ExactMatch(objItem.RemoteServerTypeID, RemoteServerTypeID) Then
                    objCacheItem = objItem
                    Exit For
                End If
            Next

            ' Cached items always hold MasterData, so Nothing here means the database is queried.
            If objCacheItem.MasterData Is Nothing Then
                objCacheItem.CacheItemID = DateTime.Now.Ticks
                objCacheItem.QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetRemoteServer)
                objCacheItem.CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetRemoteServer)
                objCacheItem.MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetRemoteServer)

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

#Region "Save Functions"
    ''' <summary>
    ''' Adds (RemoteServerID Nothing) or updates a remote server; ReturnValue is its RemoteServerID.
    ''' The cached server lists are dropped, saved or not, so the next Get reads the table again.
    ''' </summary>
    Public Function Save(RemoteServerID As Integer?, ServerTypeID As Integer?, RemoteServerName As String, ServerName As String, DisplayName As String,
                         UserName As String, LoginPassword As String, Port As Integer?, IsSecure As Boolean, EmailSignature As String) As ProcResult

        Dim parameters As New List(Of SqlParameter)
        Dim result As ProcResult
        Dim webUserName As String = Nothing
        LastActivityDateTime = DateTime.Now

        Try
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("RemoteServerID", SqlDbType.Int, ParameterDirection.InputOutput, RemoteServerID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ServerTypeID", SqlDbType.Int, ParameterDirection.Input, ServerTypeID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("RemoteServerName", SqlDbType.VarChar, ParameterDirection.Input, RemoteServerName))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ServerName", SqlDbType.VarChar, ParameterDirection.Input, ServerName))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DisplayName", SqlDbType.VarChar, ParameterDirection.Input, DisplayName))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("UserName", SqlDbType.VarChar, ParameterDirection.Input, UserName))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("LoginPassword", SqlDbType.VarChar, ParameterDirection.Input, LoginPassword))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("Port", SqlDbType.Int, ParameterDirection.Input, Port))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsSecure", SqlDbType.Bit, ParameterDirection.Input, IsSecure))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("EmailSignature", SqlDbType.VarChar, ParameterDirection.Input, EmailSignature))

            result = New ProcResult With {.ProcName = "usp_System_SaveRemoteServer", .RootName = "RemoteServer", .Parameters = parameters, .ProcType = DAL.Constants.Enums.ProcType.SAVE}

            ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As SqlCommand
            Dim startTicks As Long = DateTime.Now.Ticks

            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_SaveRemoteServer), .CommandText = result.ProcName}
                cmd.Parameters.AddRange(parameters.ToArray)
                cmd.ExecuteNonQuery()

                If cmd.Parameters("@RemoteServerID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for RemoteServerID")
                End If
                result.ReturnValue = CType(cmd.Parameters("@RemoteServerID").Value, Integer?)

                result.Finalise(webUserName, startTicks)
            Catch ex As SqlException
                result.Finalise(webUserName, startTicks, SqlException:=ex)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, Exception:=ex)
            Finally
                Dim staleItem As CacheItem = Nothing
                While CacheItemList.TryTake(staleItem)
                End While
                If conn IsNot Nothing Then conn.CloseConn()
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
