Imports System.Data.SqlClient
Imports System.Text
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.GeneralHelpers

Namespace DAL.Silos.EventLog_Complete
Partial Public Class API

#Region "Execute Functions"
    ''' <summary>
    ''' Runs usp_System_ProcessEventLog_Complete for one job run (JobExecution.CompleteJob): closes
    ''' the EventLog record with its final status, notes and the run's error message. Errors are reported through the
    ''' returned ProcResult rather than thrown, and related caches are expired whether or not it
    ''' succeeded.
    ''' </summary>
    Public Function Execute(ByVal EventLogID As Integer?, ByVal EventStatusID As Integer?, ByVal Notes As String, Optional ByVal JobErrorMessage As String = Nothing) As ProcResult
        ' Parameters are built inside the outer Try, so the hourglass is still hidden if building
        ' one throws.
        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing
        LastActivityDateTime = DateTime.Now
        Try
            ' Parameter names must match the stored procedure's. The JobErrorMessage argument is
            ' sent as ErrorMessage, and Nothing arguments are handed to CreateParameter unchanged.
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("EventLogID", SqlDbType.Int, ParameterDirection.Input, EventLogID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("EventStatusID", SqlDbType.Int, ParameterDirection.Input, EventStatusID))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ErrorMessage", SqlDbType.VarChar, ParameterDirection.Input, JobErrorMessage))

            Dim result As New ProcResult With {
                .ProcName = "usp_System_ProcessEventLog_Complete",
                .RootName = "EventLog_Complete",
                .Parameters = parameters,
                .ProcType = Constants.Enums.ProcType.PROCESS
            }

            ' The outer Finally pairs this with HideDALHourGlass, so every exit path clears it,
            ' including a failed connection.
            ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As SqlCommand = Nothing
            Dim StartTicks As Long = DateTime.Now.Ticks
            Try
                ' OpenConn signals failure by returning False, so its message is thrown here to
                ' reach the general Catch and be recorded through Finalise.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                cmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessEventLog_Complete),
                    .CommandText = result.ProcName
                }
                cmd.Parameters.AddRange(parameters.ToArray)
                ' No InfoMessage handler is attached here, unlike the parameterless Execute, so
                ' Information is not set on this result.
                cmd.ExecuteNonQuery()
                result.Finalise(webUserName, StartTicks)
            Catch ex As SqlException
                result.Finalise(webUserName, StartTicks, , , ex)
            Catch ex As Exception
                result.Finalise(webUserName, StartTicks, , ex)
            Finally
                ' Cache clearing runs before the connection is closed, so an error from CloseConn
                ' cannot skip it.
                CacheExpiry.ExpireProcessRelatedCache()

                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            ' Once the parameters are built, a database failure reaches the caller as this
            ' ProcResult rather than as an exception.
            Return result
        Finally
            HideDALHourGlass?.Invoke()
        End Try
    End Function
#End Region

End Class
End Namespace
