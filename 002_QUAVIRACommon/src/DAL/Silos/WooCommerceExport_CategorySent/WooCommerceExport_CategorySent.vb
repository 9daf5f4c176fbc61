' Runs usp_ProcessWooCommerceExport_CategorySent with a category ID and a WooCommerce category ID,
' and returns a ProcResult with timing, any error and the server's informational messages. Execute
' opens its own connection and collects InfoMessage text into a builder while the procedure runs.
' It then attaches that text to the result. Whatever the outcome, CacheExpiry then clears the
' cached lists reached through DataLayer.WooCommerceExport_Category and
' DataLayer.WooCommerceExport_ProductCategory, so their next Get queries again.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.WooCommerceExport_CategorySent

Public Class API
	
	Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
	''' <summary>
	''' Replaced by a new builder at the start of each Execute and filled by Proc_InfoMessage. It
	''' belongs to the instance, not to a single call.
	''' </summary>
	Private _infoMessage As System.Text.StringBuilder
	
	Friend Property CacheItemList As BlockingCollection(Of DAL.Framework.CacheItem)
	Friend Property CacheName As String
	
	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			Return CacheItemList.Where(Function(item As DAL.Framework.CacheItem) item.CacheItemID = id).Any()
		End Get
	End Property
	
	Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
		CacheItemList = New BlockingCollection(Of DAL.Framework.CacheItem)
		CacheName = "WooCommerceExport_CategorySent"
		_appDbCredentials = appDbCredentials
	End Sub
	
	''' <summary>
	''' Both IDs are optional, and a missing one is passed to CreateParameter as Nothing.
	''' </summary>
	Public Function Execute(
		Optional CategoryID As Integer? = Nothing, 
		Optional WooCommerceCategoryID As Integer? = Nothing
	) As DAL.Framework.ProcResult
		Dim parameters As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
		Dim webUserName As String = Nothing
		Dim result As DAL.Framework.ProcResult
		
		QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
		Try
			parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("CategoryID", SqlDbType.Int, ParameterDirection.Input, CategoryID))
			parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("WooCommerceCategoryID", SqlDbType.Int, ParameterDirection.Input, WooCommerceCategoryID))
			result = New DAL.Framework.ProcResult
			With result
				.ProcName = "usp_ProcessWooCommerceExport_CategorySent"
				.RootName = "WooCommerceExport_CategorySent"
				.Parameters = parameters
				.ProcType = DAL.Constants.Enums.ProcType.PROCESS
			End With
			
			QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
			Dim conn As DAL.Framework.Connection = New DAL.Framework.Connection
			Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand
			Dim startTicks As Long = DateTime.Now.Ticks
			Try
				_infoMessage = New Text.StringBuilder
				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
					Throw New Exception(conn.ConnectionError)
				End If
				cmd.Connection = conn.Conn
				cmd.CommandType = System.Data.CommandType.StoredProcedure
				' The timeout comes from the DataLayer settings for this procedure. No row cap or
				' cache applies, since ExecuteNonQuery reads no rows back.
				cmd.CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessWooCommerceExport_CategorySent)
				cmd.CommandText = result.ProcName
				cmd.Parameters.AddRange(parameters.ToArray)
				
				' Attached just before execution so that PRINT and other informational messages
				' from the procedure land in _infoMessage.
				AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				cmd.ExecuteNonQuery()
				result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
			Catch ex As SqlClient.SqlException
				result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
			Catch ex As Exception
				result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
			Finally
				' Set in Finally so messages gathered before a failure still reach the caller.
				result.Information = _infoMessage
				' The connection is assigned only after a successful open, so after a failed open
				' there is no handler to remove.
				If cmd.Connection IsNot Nothing Then
					RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				End If
				' Runs after success and failure alike, so cached category data never outlives a
				' process attempt.
				CacheExpiry.ExpireProcessRelatedCache
				If conn IsNot Nothing Then
					conn.CloseConn
				End If
				conn.Dispose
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

Public Class CacheExpiry
	
	''' <summary>
	''' Empties both lists at once. Their next Get finds no entry and goes back to the database.
	''' </summary>
	Public Shared Sub ExpireProcessRelatedCache
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_Category.CacheItemList.Clear
		QUAVIRA.Common.Helpers.RENNONOR.DataLayer.WooCommerceExport_ProductCategory.CacheItemList.Clear
	End Sub
	
End Class
End Namespace
