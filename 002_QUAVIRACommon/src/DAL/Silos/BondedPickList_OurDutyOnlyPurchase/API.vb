' Runs the usp_ProcessBondedPickList_OurDutyOnlyPurchase stored procedure for a bonded pick list
' and purchase order, and reports database errors in a ProcResult rather than throwing them.
' Execute builds the parameters and opens a new connection with the stored credentials. While the
' procedure runs, Proc_InfoMessage captures server info messages into _infoMessage, and the
' purchase order ID the procedure passes back becomes the return value. Whatever the outcome, the
' inner Finally hands over the messages, expires process-related caches and closes the connection,
' and the DAL hourglass is hidden on exit.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BondedPickList_OurDutyOnlyPurchase
	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Rebuilt at the start of each Execute and filled by Proc_InfoMessage, so it holds only
		''' messages from the latest call.
		''' </summary>
		Dim _infoMessage As Text.StringBuilder

#Region "Cache Related"
		' Provide the Cache name to use for the Cache items(only if applicable)
		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

		Friend Property CacheName As String = "BondedPickList_OurDutyOnlyPurchase"
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True when at least one cached item has this ID, so a duplicated ID also gives
				' True.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
			End Get
		End Property

#End Region

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub


		''' <summary>
		''' Errors raised while building parameters escape to the caller, because the outer Try has
		''' only a Finally; errors after that are recorded in the returned ProcResult.
		''' </summary>
		Public Function Execute(Optional BondedPickListID? As Integer = Nothing, Optional PurchaseOrderID? As Integer = Nothing) As ProcResult
			Dim parameters As New List(Of SqlParameter)
			Dim webUserName As String = Nothing
			RENNONOR.LastActivityDateTime = DateTime.Now

			Try
				parameters.Add(ParameterHelper.CreateParameter("BondedPickListID", SqlDbType.Int, ParameterDirection.Input, BondedPickListID))
				' InputOutput lets the procedure send back a purchase order ID, which is read
				' after execution.
				parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.InputOutput, PurchaseOrderID))

				Dim pr As New ProcResult With {
					.ProcName = "usp_ProcessBondedPickList_OurDutyOnlyPurchase",
					.RootName = "BondedPickList_OurDutyOnlyPurchase",
					.Parameters = parameters,
					.ProcType = Enums.ProcType.PROCESS
				}

				RENNONOR.ShowDALHourGlass?.Invoke()

				Dim conn As New Connection
				Dim sqlCmd As New SqlCommand
				Dim startTicks As Long = DateTime.Now.Ticks

				Try
					_infoMessage = New Text.StringBuilder
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If

					sqlCmd.Connection = conn.Conn
					sqlCmd.CommandType = CommandType.StoredProcedure
					sqlCmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessBondedPickList_OurDutyOnlyPurchase)
					sqlCmd.CommandText = pr.ProcName

					sqlCmd.Parameters.AddRange(parameters.ToArray)

					AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

					sqlCmd.ExecuteNonQuery()

					' A DBNull output gives Nothing; otherwise the value is used, so an output of
					' 512 makes ReturnValue 512.
					If sqlCmd.Parameters("@PurchaseOrderID").Value Is DBNull.Value Then pr.ReturnValue = Nothing Else pr.ReturnValue = CType(sqlCmd.Parameters("@PurchaseOrderID").Value, Integer?)
					pr.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

				Catch sqlEx As SqlException
					' SqlException is caught before the general Exception and is passed in its own
					' argument slot.
					pr.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)

				Catch ex As Exception
					pr.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

				Finally
					pr.Information = _infoMessage
					If sqlCmd.Connection IsNot Nothing Then RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

					' Runs even when the procedure failed, so caches are dropped after every
					' attempt that reaches the inner Try.
					CacheExpiry.ExpireProcessRelatedCache()
					If conn IsNot Nothing Then conn.CloseConn()
					conn.Dispose()
				End Try

				Return pr

			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try
		End Function

		Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub

	End Class

End Namespace
