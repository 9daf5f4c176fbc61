Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports QUAVIRA.Common.DAL.Constants

Namespace DAL.Silos.StockTake_Confirm
	''' <summary>
	''' Runs the stock take confirmation procedure and collects its PRINT output. Nothing is added
	''' to CacheItemList in this class.
	''' </summary>
	Public Class API

#Region "Vars and Properties"
		Private ReadOnly _appDbCredentials As AppDBCredentials

		''' <summary>
		''' Replaced with a new builder on each Execute and handed to the result as Information.
		''' </summary>
		Dim _infoMessage As System.Text.StringBuilder  'reference to the Print output from the stored procedure

		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "StockTake_Confirm"

		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
			End Get
		End Property
#End Region

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

#Region "Execute"

		Public Function Execute(
		 Optional StockTakeID As Integer? = Nothing
		) As ProcResult

			Dim parameters As New List(Of SqlParameter)

			Dim webUserName As String = Nothing
			RENNONOR.LastActivityDateTime = Date.Now
			Try

				parameters.Add(ParameterHelper.CreateParameter("StockTakeID", SqlDbType.Int, ParameterDirection.Input, StockTakeID))

				Dim procResult As New ProcResult With {
				 .ProcName = "usp_ProcessStockTake_Confirm",
				 .RootName = "StockTake_Confirm",
				 .Parameters = parameters,
				 .ProcType = Enums.ProcType.PROCESS
				}

				RENNONOR.ShowDALHourGlass?.Invoke()

				Dim conn As New Connection
				Dim cmd As New SqlCommand
				Dim startTicks As Long = Date.Now.Ticks
				Try
					_infoMessage = New System.Text.StringBuilder
					'Open DB connection 
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						'Failed to open the connection
						Throw New Exception(conn.ConnectionError)
					End If
					With cmd
						.Connection = conn.Conn
						.CommandType = CommandType.StoredProcedure
						.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessStockTake_Confirm)
						.CommandText = procResult.ProcName
					End With
					cmd.Parameters.AddRange(parameters.ToArray)

					'get the printed output message from the Stored Procedure
					' Must be attached before ExecuteNonQuery so that messages raised during
					' execution are captured. By default SqlClient delivers PRINT and low-severity
					' messages through InfoMessage.
					AddHandler cmd.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)

					'Now execute procedure
					cmd.ExecuteNonQuery()

					procResult.Finalise(webUserName, startTicks)
				Catch sqlEx As SqlException
					procResult.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)
				Catch ex As Exception
					procResult.Finalise(webUserName, startTicks, Nothing, ex)
				Finally
					'this is the printed output we need to send to the io stream
					procResult.Information = _infoMessage

					'get rid of the handlers we don't need them anymore
					If cmd.Connection IsNot Nothing Then
						' A new delegate to the same method on the same instance compares equal,
						' so this detaches the handler added above. Connection is Nothing when
						' opening failed, because it is set only after OpenConn succeeds.
						RemoveHandler cmd.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)
					End If

					' In Finally, so a failed confirm still clears every related cache.
					CacheExpiry.ExpireProcessRelatedCache()
					conn?.CloseConn
					conn.Dispose
				End Try

				Return procResult
			Finally
				RENNONOR.HideDALHourGlass?.Invoke()
			End Try

		End Function

		Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
			' One line per message, in the order they arrive.
			_infoMessage.AppendLine(e.Message)
		End Sub

#End Region

	End Class
End Namespace
