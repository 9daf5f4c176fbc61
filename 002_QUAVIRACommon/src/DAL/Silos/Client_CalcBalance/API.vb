' Runs the usp_ProcessClient_CalcBalance stored procedure for an optional client ID and returns
' its outcome as a ProcResult. Execute opens a connection with the credentials given to the
' constructor and attaches Proc_InfoMessage, so server messages gather in a StringBuilder. It then
' finalises the result with any caught error and stores those messages on it. Afterwards it
' expires process-related cache and closes the connection.
Option Explicit On
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Client_CalcBalance

	Public Class API
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "Client_CalcBalance"
		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Holds server messages for the current Execute call. It is replaced at the start of each
		''' call and copied into the result in the Finally block, so all calls on one instance share
		''' it.
		''' </summary>
		Private _infoMessage As System.Text.StringBuilder

        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property


		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub


		''' <summary>
		''' Errors from opening, setting up or running the command are not rethrown; they are passed
		''' to Finalise and returned in the ProcResult. A Nothing ClientID is still sent as the
		''' ClientID parameter.
		''' </summary>
		Public Function Execute(Optional ByVal ClientID As Integer? = Nothing) As ProcResult
			Dim parameters As New List(Of SqlParameter)
			Dim webUserName As String = Nothing

			RENNONOR.LastActivityDateTime = Date.Now

			Try
				parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))

				Dim result As New ProcResult() With {.ProcName = "usp_ProcessClient_CalcBalance", .RootName = "Client_CalcBalance", .Parameters = parameters, .ProcType = Enums.ProcType.PROCESS}

				RENNONOR.ShowDALHourGlass?.Invoke()

				Dim conn As New Connection
				Dim cmd As New SqlCommand
				Dim startTicks As Long = DateTime.Now.Ticks
				_infoMessage = New System.Text.StringBuilder
				Try
					' A failed open becomes an Exception carrying the connection's error text, so
					' it ends in the general Catch.
					If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
						Throw New Exception(conn.ConnectionError)
					End If

					cmd.Connection = conn.Conn
					cmd.CommandType = CommandType.StoredProcedure
					cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClient_CalcBalance)
					cmd.CommandText = result.ProcName
					cmd.Parameters.AddRange(parameters.ToArray())

					' The handler is attached before execution so messages printed by the
					' procedure are captured, and it is removed in Finally.
					AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

					cmd.ExecuteNonQuery()
					result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
				Catch sqlEx As SqlException
					result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
				Catch ex As Exception
					result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
				Finally
					result.Information = _infoMessage
					If cmd.Connection IsNot Nothing Then
						RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					End If

					' Cache expiry runs after success and failure alike.
					CacheExpiry.ExpireProcessRelatedCache()
					If conn IsNot Nothing Then
						conn.CloseConn()
					End If
					conn.Dispose()
				End Try

				Return result
			Finally
				' The hourglass is hidden even when parameter or result setup throws, and that
				' exception then reaches the caller.
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function


		Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
			'*** Capture [BACKEND] - Do Not Remove !

			_infoMessage.AppendLine(e.Message)
		End Sub

	End Class
End Namespace
