Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.GeneralHelpers

Namespace DAL.Silos.EventLog
Partial Public Class API

#Region "Save Functions"
    ''' <summary>
    ''' Runs usp_System_SaveEventLog: writes the EventLog record of a job run (JobManager, through
    ''' JobExecution.SaveEventLog) and returns its EventLogID in ReturnValue. Errors are reported
    ''' through the returned ProcResult rather than thrown.
    ''' </summary>
    Public Function Save(Optional ByVal JobID As Integer? = Nothing, Optional ByVal EventTypeID As Integer? = Nothing, Optional ByVal EventStatusID As Integer? = Nothing, Optional ByVal ScheduleID As Integer? = Nothing, Optional ByVal SchedulerID As Integer? = Nothing, Optional ByVal ScheduleDateTime As DateTime? = Nothing, Optional ByVal SchedulerName As String = Nothing, Optional ByVal ScheduleName As String = Nothing, Optional ByVal RequestedByUID As Integer? = Nothing, Optional ByVal ParameterText As String = Nothing, Optional ByVal EventLogID As Integer? = Nothing) As ProcResult
        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing
        LastActivityDateTime = DateTime.Now
        Try
            ' InputOutput lets the procedure write the record's ID back into this same parameter
            ' object. The later lookup by "@EventLogID" relies on CreateParameter giving it that
            ' name, so keep the two names in step.
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("EventLogID", SqlDbType.Int, ParameterDirection.InputOutput, EventLogID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("EventTypeID", SqlDbType.Int, ParameterDirection.Input, EventTypeID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("EventStatusID", SqlDbType.Int, ParameterDirection.Input, EventStatusID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ScheduleID", SqlDbType.Int, ParameterDirection.Input, ScheduleID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("SchedulerID", SqlDbType.Int, ParameterDirection.Input, SchedulerID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ScheduleDateTime", SqlDbType.DateTime, ParameterDirection.Input, ScheduleDateTime))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("SchedulerName", SqlDbType.VarChar, ParameterDirection.Input, SchedulerName))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ScheduleName", SqlDbType.VarChar, ParameterDirection.Input, ScheduleName))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("RequestedByUID", SqlDbType.Int, ParameterDirection.Input, RequestedByUID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ParameterText", SqlDbType.VarChar, ParameterDirection.Input, ParameterText))

            ' The result is built before the connection opens, so every failure below still comes
            ' back with ProcName and the full parameter list attached.
            Dim result As New ProcResult With {
                .ProcName = "usp_System_SaveEventLog",
                .RootName = "EventLog",
                .Parameters = parameters,
                .ProcType = Constants.Enums.ProcType.SAVE
            }

            ' The ?. call does nothing when no handler is attached; the matching HideDALHourGlass
            ' runs in the outer Finally.
            ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As SqlCommand = Nothing
            ' Ticks are taken before OpenConn, so the start time passed to every Finalise call
            ' includes the time spent connecting.
            Dim StartTicks As Long = DateTime.Now.Ticks
            Try
                ' OpenConn reports failure by returning False, so it is turned into an exception
                ' here and the general Catch records ConnectionError.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_SaveEventLog),
                    .CommandText = result.ProcName
                }
                ' The same SqlParameter objects are shared by cmd.Parameters and
                ' result.Parameters, so the output value is visible through both after execution.
                cmd.Parameters.AddRange(parameters.ToArray)
                cmd.ExecuteNonQuery()
                ' A DBNull output is treated as a failure.
                If cmd.Parameters("@EventLogID").Value Is System.DBNull.Value Then
                    Throw New Exception("No value was returned for EventLogID")
                Else
                    ' For example, if the procedure sets @EventLogID to 42, ReturnValue becomes
                    ' 42. A value that cannot convert to Integer? throws here and is recorded by
                    ' the general Catch.
                    result.ReturnValue = CType(cmd.Parameters("@EventLogID").Value, Integer?)
                End If
                ' Reached only after ReturnValue is set, so a result finalised without an
                ' exception always carries an EventLogID.
                result.Finalise(webUserName, StartTicks)
            Catch ex As SqlException
                ' A SqlException goes in the fifth argument and any other exception in the fourth,
                ' so Finalise receives database errors apart from other failures.
                result.Finalise(webUserName, StartTicks, , , ex)
            Catch ex As Exception
                result.Finalise(webUserName, StartTicks, , ex)
            Finally
                ' conn was created with New, so it is closed and disposed on every path, whether
                ' the save succeeded or failed.
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            ' The result is returned even after a failure, so callers inspect it rather than
            ' catching exceptions.
            Return result
        Finally
            HideDALHourGlass?.Invoke()
        End Try
    End Function
#End Region

End Class
End Namespace
