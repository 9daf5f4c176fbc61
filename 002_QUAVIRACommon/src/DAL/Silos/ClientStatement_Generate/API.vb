' Runs the statement-generation stored procedure as a process call and reports the outcome in a
' ProcResult; it caches no data. Execute passes ClientID as input and ClientStatementID as
' input-output. While the procedure runs, Proc_InfoMessage collects server messages into a builder
' created for that call. Execute then reads the output ClientStatementID back as the return value.
' Whether the call succeeds or fails, it calls CacheExpiry.ExpireProcessRelatedCache before
' closing the connection.
Imports System.Data.Common
Imports QUAVIRA.Common.DAL.Constants.Enums

Namespace DAL.Silos.ClientStatement_Generate
Public Class API

#Region "Cache"

    Private ReadOnly _appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials

    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of QUAVIRA.Common.DAL.Framework.CacheItem)
    Friend Property CacheName As String = "ClientStatement_Generate"
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

#End Region

#Region "Properties"

    Public Sub New(ByVal appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Private Members"

    ''' <summary>
    ''' Replaced at the start of each Execute and written by Proc_InfoMessage only while the handler
    ''' is attached; the finished builder is handed to the result.
    ''' </summary>
    Private _infoMessage As System.Text.StringBuilder

#End Region

    Public Function Execute(
        Optional ClientID As Integer? = Nothing,
        Optional ClientStatementID As Integer? = Nothing) As QUAVIRA.Common.DAL.Framework.ProcResult

        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing
        Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            ' Add the parameters.
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            ' InputOutput lets the procedure send an ID back. The same parameter objects go into
            ' procResult.Parameters and into the command, so after execution the result's list
            ' also holds the returned value.
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientStatementID", SqlDbType.Int, ParameterDirection.InputOutput, ClientStatementID))

            ' Create the procresult for this method call.
            Dim procResult As New DAL.Framework.ProcResult With {
                .ProcName = "usp_ProcessClientStatement_Generate",
                .RootName = "ClientStatement_Generate",
                .Parameters = parameters,
                .ProcType = ProcType.PROCESS
            }
            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As New DAL.Framework.Connection()
            Dim cmd As New SqlClient.SqlCommand
            Dim startTicks As Long = DateTime.Now.Ticks

            Try
                _infoMessage = New System.Text.StringBuilder()
                ' Call the procedure on the database.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                ' Read from the data layer's setting for this procedure on every call.
                cmd.CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClientStatement_Generate)
                cmd.CommandText = procResult.ProcName
                cmd.Parameters.AddRange(parameters.ToArray)

                ' The open connection raises InfoMessage for server messages such as PRINT output,
                ' which are appended to this call's builder.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                cmd.ExecuteNonQuery()

                ' DBNull becomes Nothing; otherwise the value is converted to Integer?. Example:
                ' the procedure sets the parameter to 17, so ReturnValue is 17.
                If cmd.Parameters("@ClientStatementID").Value Is DBNull.Value Then
                    procResult.ReturnValue = Nothing
                Else
                    procResult.ReturnValue = CType(cmd.Parameters("@ClientStatementID").Value, Integer?)
                End If

                procResult.Finalise(webUserName, startTicks)

            Catch sqlex As SqlClient.SqlException
                procResult.Finalise(webUserName, startTicks, sqlexception:=sqlex)

            Catch ex As Exception
                procResult.Finalise(webUserName, startTicks, exception:=ex)

            Finally
                ' Set even on failure, so messages printed before an error still reach the caller.
                procResult.Information = _infoMessage
                ' cmd.Connection stays Nothing when OpenConn failed, in which case no handler was
                ' attached and none is removed.
                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Runs whether the procedure succeeded or failed.
                CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return procResult
        Finally
            ' Exceptions raised while building parameters escape to the caller, but the hide
            ' callback still runs.
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Each server message becomes its own line.
    ''' </summary>
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
