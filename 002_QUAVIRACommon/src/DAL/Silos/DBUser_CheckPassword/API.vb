' Checks a user's password by running usp_Permissions_ProcessDBUser_CheckPassword. It returns a
' ProcResult whose ReturnValue is the DBUserID the procedure writes back, or Nothing when it
' writes DBNull. Server informational messages raised during the call are gathered by
' Proc_InfoMessage into _infoMessage and attached to the result as Information. Finalise records
' success or the caught exception. Whatever the outcome, the handler is detached, process-related
' cache is expired and the connection is closed.
Namespace DAL.Silos.DBUser_CheckPassword

	Public Class API

		Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
		Private _infoMessage As System.Text.StringBuilder

		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
		Friend Property CacheName As String = "DBUser_CheckPassword"

		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return (From item As Framework.CacheItem In Me.CacheItemList _
						Where item.CacheItemID = id) _
						.Any()
			End Get
		End Property

		Public Sub New(appDbCredentials As Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function Execute(Optional DBUserID As Integer? = Nothing, Optional UserPassword As String = Nothing, Optional WebUID As Integer? = Nothing) As Framework.ProcResult
			Dim parameters As New List(Of SqlClient.SqlParameter)
			Dim webUserName As String = Nothing
			QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
			Try
				' InputOutput lets the procedure replace the passed DBUserID, which is read back
				' from this parameter after execution.
				parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
				parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("UserPassword", SqlDbType.VarChar, ParameterDirection.Input, UserPassword))
				parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
				Dim result As New Framework.ProcResult With {
					.ProcName = "usp_Permissions_ProcessDBUser_CheckPassword",
					.RootName = "DBUser_CheckPassword",
					.IsHideParameterText = True,
					.Parameters = parameters,
					.ProcType = DAL.Constants.Enums.ProcType.PROCESS
				}
				QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
				Dim conn As New Framework.Connection
				Dim cmd As New SqlClient.SqlCommand
				Dim startTicks As Long = Date.Now.Ticks
				Try
					' A new builder for each call keeps messages from an earlier call out of this
					' result.
					_infoMessage = New System.Text.StringBuilder
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw (New Exception(conn.ConnectionError))
					End If
					cmd.Connection = conn.Conn
					cmd.CommandType = CommandType.StoredProcedure
					cmd.CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_CheckPassword)
					cmd.CommandText = result.ProcName
					cmd.Parameters.AddRange(parameters.ToArray)
					' The handler must be attached before ExecuteNonQuery so that messages raised
					' while the procedure runs reach Proc_InfoMessage.
					AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					cmd.ExecuteNonQuery()
					If cmd.Parameters("@DBUserID").Value Is DBNull.Value Then
						result.ReturnValue = Nothing
					Else
						' CType cannot convert DBNull to Integer?, which is why the DBNull check
						' comes first.
						result.ReturnValue = CType(cmd.Parameters("@DBUserID").Value, Integer?)
					End If
					result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
				Catch sqlEx As SqlClient.SqlException
					result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
				Catch ex As Exception
					result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
				Finally
					result.Information = _infoMessage
					' Removing the handler stops the connection's InfoMessage event from keeping a
					' reference to this API instance after the call.
					If cmd?.Connection IsNot Nothing Then
						RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					End If
					' This sits in Finally, so the process-related cache is expired after a failed
					' check as well as a successful one.
					CacheExpiry.ExpireProcessRelatedCache()
					conn?.CloseConn()
					conn.Dispose()
				End Try
				Return result
			Finally
				QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function

		Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub

	End Class

End Namespace
