Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.GeneralHelpers

Namespace DAL.Silos.DBUser_Options
Public Class API
#Region "Global Members"
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBUser_Options"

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

#Region "Save Functions"
    ''' <summary>
    ''' Runs usp_Permissions_SaveDBUser_Options. Errors are reported through the returned ProcResult rather than thrown, and
    ''' related caches are expired whether or not it succeeded.
    ''' </summary>
    Public Function Save(Optional ByVal DBUserID As Integer? = Nothing, Optional ByVal IsAutoCollapseLeftMenu As Boolean? = Nothing, Optional ByVal IsAutoCollapseFilterPanel As Boolean? = Nothing, Optional ByVal HasChangeLog As Boolean? = Nothing) As ProcResult
        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing
        LastActivityDateTime = DateTime.Now
        Try
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsAutoCollapseLeftMenu", SqlDbType.Bit, ParameterDirection.Input, IsAutoCollapseLeftMenu))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsAutoCollapseFilterPanel", SqlDbType.Bit, ParameterDirection.Input, IsAutoCollapseFilterPanel))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("HasChangeLog", SqlDbType.Bit, ParameterDirection.Input, HasChangeLog))

            Dim result As New ProcResult With {
                .ProcName = "usp_Permissions_SaveDBUser_Options",
                .RootName = "DBUser_Options",
                .Parameters = parameters,
                .ProcType = Constants.Enums.ProcType.SAVE
            }

            ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As SqlCommand = Nothing
            Dim StartTicks As Long = DateTime.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_SaveDBUser_Options),
                    .CommandText = result.ProcName
                }
                cmd.Parameters.AddRange(parameters.ToArray)
                cmd.ExecuteNonQuery()
                ' A DBNull output is treated as a failure.
                If cmd.Parameters("@DBUserID").Value Is System.DBNull.Value Then
                    Throw New Exception("No value was returned for DBUserID")
                Else
                    result.ReturnValue = CType(cmd.Parameters("@DBUserID").Value, Integer?)
                End If
                result.Finalise(webUserName, StartTicks)
            Catch ex As SqlException
                result.Finalise(webUserName, StartTicks, , , ex)
            Catch ex As Exception
                result.Finalise(webUserName, StartTicks, , ex)
            Finally
                CacheExpiry.ExpireSaveRelatedCache()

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
