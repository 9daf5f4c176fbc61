Imports System.Data.SqlClient
Imports System.Data
Imports System.Text
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Sage_ExportErrorSalesInvoice
	''' <summary>
	''' Records an export error for a sales invoice by running
	''' usp_ProcessSage_ExportErrorSalesInvoice, then clears the sales invoice export and record
	''' count caches.
	''' </summary>
	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials

		Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
		Friend Property CacheName As String = "Sage_ExportErrorSalesInvoice"

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		' cache exists?
		Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
			Get
				' True when at least one cached item has this ID, so a duplicated ID also gives
				' True.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
			End Get
		End Property
		Private _infoMessage As StringBuilder

		Public Function Execute( _
				Optional ByVal ErrorText As String = Nothing, _
				Optional ByVal ID As Int32? = Nothing _
					) As ProcResult

			' --- Start of user code

			' --- End of user code
			RENNONOR.LastActivityDateTime = Date.Now

			' The outer Finally hides the hourglass on every exit path, even if setup fails before
			' it is shown.
			Try


				' set up parameters and defaults
				Dim parameters As New List(Of SqlParameter)
				Dim webUserName As String = Nothing

				' FIRST GENERATION (track changes in template)
				parameters.Add(ParameterHelper.CreateParameter("ErrorText", SqlDbType.VarChar, ParameterDirection.Input, ErrorText))
				parameters.Add(ParameterHelper.CreateParameter("ID", SqlDbType.Int, ParameterDirection.Input, ID))

				Dim procResult = New Framework.ProcResult() With {
					.ProcName = "usp_ProcessSage_ExportErrorSalesInvoice",
					.RootName = "Sage_ExportErrorSalesInvoice",
					.Parameters = parameters,
					.ProcType = Constants.Enums.ProcType.PROCESS
				}

				RENNONOR.ShowDALHourGlass?.Invoke()
				'\ exec ....

				Dim conn As New Framework.Connection
				Dim cmd As New SqlCommand
				Dim startTicks As Int64 = Date.Now.Ticks

				' Errors are not rethrown but recorded on the returned ProcResult through
				' Finalise, so callers must check the result.
				Try
					' A new buffer per call collects server info messages raised while the
					' procedure runs.
					_infoMessage = New StringBuilder
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If
					cmd.Connection = conn.Conn
					cmd.CommandType = CommandType.StoredProcedure
					' Each process API reads its own timeout entry from the data layer settings.
					cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSage_ExportErrorSalesInvoice) ' QueryTimeout - GENERATED FROM fnDALCache

					' execute stored proc using parameter array
					cmd.CommandText = procResult.ProcName
					cmd.Parameters.AddRange(parameters.ToArray)

					AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

					cmd.ExecuteNonQuery()

					procResult.Finalise(webUserName, startTicks)
				Catch sqlEx As SqlException
					procResult.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)
				Catch ex As Exception
					procResult.Finalise(webUserName, startTicks, Nothing, ex)
				Finally
					' catch info messages
					procResult.Information = _infoMessage
					' This block runs on success and on failure alike, so messages are attached,
					' the handler detached and related caches cleared even when the procedure
					' failed.
					If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

					' when expire cache is true...remove from cache
					CacheExpiry.ExpireProcessRelatedCache()

					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
				End Try


				' --- Start of user code

				' --- End of user code
				Return procResult
				' --- Start of user code

				' --- End of user code


			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

		Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub
	End Class
End Namespace
