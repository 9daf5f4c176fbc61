Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.GeneralHelpers

Namespace DAL.Silos.DBScheduleJob_Reset
Public Class API
#Region "Global Members"
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DBScheduleJob_Reset"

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

#Region "Execute Functions"
    ''' <summary>
    ''' Runs usp_System_ProcessDBScheduleJob_Reset. Errors are reported through the returned ProcResult rather than thrown, and
    ''' related caches are expired whether or not it succeeded.
    ''' </summary>
    Public Function Execute(Optional ByVal JobID As Integer? = Nothing) As ProcResult
        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing
        LastActivityDateTime = DateTime.Now
        Try
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))

            Dim result As New ProcResult With {
                .ProcName = "usp_System_ProcessDBScheduleJob_Reset",
                .RootName = "DBScheduleJob_Reset",
                .Parameters = parameters,
                .ProcType = Constants.Enums.ProcType.PROCESS
            }

            ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As SqlCommand = Nothing
            Dim StartTicks As Long = DateTime.Now.Ticks
            Try
                ' Reset per call so Information holds only this run's messages.
                _infoMessage = New StringBuilder
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessDBScheduleJob_Reset),
                    .CommandText = result.ProcName
                }
                cmd.Parameters.AddRange(parameters.ToArray)
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                cmd.ExecuteNonQuery()
                result.Finalise(webUserName, StartTicks)
            Catch ex As SqlException
                result.Finalise(webUserName, StartTicks, , , ex)
            Catch ex As Exception
                result.Finalise(webUserName, StartTicks, , ex)
            Finally
                result.Information = _infoMessage
                If cmd IsNot Nothing AndAlso cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                CacheExpiry.ExpireProcessRelatedCache()

                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return result
        Finally
            HideDALHourGlass?.Invoke()
        End Try
    End Function
#End Region

#Region "Log ADO InfoMessage"
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
#End Region

End Class
End Namespace
