' Runs the stored procedure usp_System_ProcessConfig_ReSetIsDeploymentInProgress with no
' parameters and returns a ProcResult carrying timing, any error and the server's info messages.
' Execute opens a connection from the stored credentials, routes InfoMessage events into a
' per-call StringBuilder, and records exceptions in the result instead of rethrowing them.
' Whatever the outcome, its Finally block clears the related caches through CacheExpiry and closes
' the connection, and the outer Finally hides the hourglass that was shown at the start.
Option Explicit On

Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Config_ReSetIsDeploymentInProgress
	Public Class API

#Region "Declarations"

		''' <summary>
		''' Read on every Execute call to open a new connection; it is set once in the constructor.
		''' </summary>
		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Replaced at the start of each Execute and filled by Proc_InfoMessage, so two Execute
		''' calls running at once on one instance would write to the same builder.
		''' </summary>
		Private _infoMessage As StringBuilder

#End Region
		''' <summary>
		''' Execute neither reads nor adds to this list.
		''' </summary>
		Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "Config_ReSetIsDeploymentInProgress"
		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True when at least one cached item has this ID, so a duplicated ID also gives
				' True.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
			End Get
		End Property

#Region "Constructors and Destructors"

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

#End Region

#Region "Public Members"

		''' <summary>
		''' Executes the current procedure
		''' </summary>
		''' <returns>Procedure result: return value, timing information, return value and error information</returns>
		Public Function Execute() As ProcResult
			' Stays empty because the procedure takes no arguments, but it is still passed to
			' ProcResult and AddRange.
			Dim parameters As New List(Of SqlParameter)
			' Stays Nothing and goes into every Finalise call below.
			Dim webUserName As String = Nothing

			' Set before anything else, so activity is recorded even when the call later fails.
			RENNONOR.LastActivityDateTime = DateTime.Now

			' This outer Try exists only so the hourglass is hidden however the inner block ends.
			Try
				Dim procResult = New ProcResult()

				procResult.ProcName = "usp_System_ProcessConfig_ReSetIsDeploymentInProgress"
				procResult.RootName = "Config_ReSetIsDeploymentInProgress"
				procResult.Parameters = parameters
				procResult.ProcType = Enums.ProcType.PROCESS

				RENNONOR.ShowDALHourGlass?.Invoke()

				Dim conn As New Connection()
				Dim cmd As New SqlCommand
				' Taken before the connection opens, so the timing given to Finalise includes
				' connect time.
				Dim startTicks As Long = DateTime.Now.Ticks

				Try

					_infoMessage = New StringBuilder

					' On failure, the thrown exception carries ConnectionError and is caught by
					' the general Catch below.
					If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						cmd.Connection = conn.Conn
						cmd.CommandType = CommandType.StoredProcedure
						cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessConfig_ReSetIsDeploymentInProgress)
						cmd.CommandText = procResult.ProcName

						cmd.Parameters.AddRange(parameters.ToArray())

						' Attached before execution so messages raised while the procedure runs
						' are captured.
						AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

						cmd.ExecuteNonQuery()

						procResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
					Else
						Throw New Exception(conn.ConnectionError)
					End If

				Catch sqlEx As SqlException
					' SQL errors go in a different Finalise argument slot from other exceptions.
					procResult.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)

				Catch ex As Exception
					procResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

				Finally
					' Set on success and failure alike, so any messages gathered before an error
					' are kept.
					procResult.Information = _infoMessage

					' When OpenConn failed, no handler was attached and cmd.Connection is still
					' Nothing.
					If cmd.Connection IsNot Nothing Then
						RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					End If

					' Runs whether the procedure succeeded or failed.
					CacheExpiry.ExpireProcessRelatedCache()

					If conn IsNot Nothing Then
						conn.CloseConn()
					End If

					conn.Dispose()
				End Try

				Return procResult
			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function

#End Region

#Region "Private Members"

		''' <summary>
		''' Appends each message on its own line; _infoMessage must already exist, which Execute
		''' ensures before attaching this handler.
		''' </summary>
		Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub

#End Region
	End Class
End Namespace
