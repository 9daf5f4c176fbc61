' Runs the usp_ProcessClientStatement_Notes stored procedure for a client statement and returns a
' ProcResult with its outcome, timing and any server info messages. Execute builds the parameters,
' shows the hourglass and opens a connection. It attaches Proc_InfoMessage so messages collect in
' _infoMessage, then finalises the result, clears related caches and closes the connection whether
' or not the call succeeded. The cache list and indexer are never filled by Execute.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Silos.ClientStatement_Notes
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ClientStatement_Notes
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Reset at the start of each Execute and appended to by Proc_InfoMessage while the procedure
    ''' runs.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        CacheName = "ClientStatement_Notes"
		_appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Failures are not thrown to the caller: SQL and other exceptions are recorded in the returned
    ''' ProcResult through Finalise, so callers must inspect it.
    ''' </summary>
    Public Function Execute(Optional ClientStatementID As Integer? = Nothing, Optional Notes As String = Nothing) As ProcResult
        Dim sqlParameters = New List (Of SqlParameter)
		Dim webUserName As String = Nothing
		RENNONOR.LastActivityDateTime = DateTime.Now	'signifies use of this API (particularly ShowHourGlass)
		Try
			'Create SQL parameters
			sqlParameters.Add(ParameterHelper.CreateParameter("ClientStatementID", SqlDbType.Int, ParameterDirection.Input, ClientStatementID))
			sqlParameters.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
			Dim procResult = New ProcResult() With {
                            .ProcName = "usp_ProcessClientStatement_Notes",
                            .RootName = "ClientStatement_Notes",
                            .Parameters = sqlParameters,
                            .ProcType = DAL.Constants.Enums.ProcType.PROCESS
                        }

			' Shown before any database work; the outer Finally hides it again on every exit path.
			RENNONOR.ShowDALHourGlass?.Invoke()

			Dim conn As New Connection
			Dim cmd As New SqlCommand
			' Taken before the connection opens, so the elapsed time passed to Finalise includes
			' connecting.
			Dim startTicks As Long = Date.Now.Ticks

			Try
				' Created before opening so the Finally can always hand it to Information, even
				' when the open fails.
				_infoMessage = new Text.StringBuilder
				If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
										_appDbCredentials.UserName, _appDbCredentials.Password) = False Then
					' Turns a failed open into an exception so the general Catch finalises it like
					' any other error.
					Throw New Exception(conn.ConnectionError)
				End If

				cmd.Connection = conn.Conn
				cmd.CommandType = CommandType.StoredProcedure
				cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClientStatement_Notes)
				cmd.CommandText = procResult.ProcName
				cmd.Parameters.AddRange(sqlParameters.ToArray)

				' Attached just before execution so informational messages raised by the procedure
				' are captured.
				AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				cmd.ExecuteNonQuery()

				procResult.Finalise(webUserName, startTicks)

			Catch sqlEx As SqlException
				procResult.Finalise(webUserName, startTicks, sqlException:=sqlEx)
			Catch ex As Exception
				procResult.Finalise(webUserName, startTicks, exception:=ex)
			Finally
				procResult.Information = _infoMessage
				If cmd.Connection IsNot Nothing Then
					RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				End If
				' Runs on success and failure alike, so dependent client statement caches are
				' always emptied.
				CacheExpiry.ExpireProcessRelatedCache
				conn?.CloseConn
				conn.Dispose
			End Try

			Return procResult
        Finally
            RENNONOR.HideDALHourGlass?.Invoke
        End Try
    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class

End Namespace
