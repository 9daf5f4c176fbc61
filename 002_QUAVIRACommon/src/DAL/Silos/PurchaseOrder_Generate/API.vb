' Runs the usp_ProcessPurchaseOrder_Generate stored procedure with five optional inputs and packs
' the outcome into a ProcResult. Execute opens its own connection and attaches Proc_InfoMessage,
' so that messages the server sends during the call accumulate in _infoMessage. It then reads
' PurchaseOrderID back as the return value. Failures while connecting or running the procedure are
' recorded on the ProcResult through Finalise rather than rethrown, so callers must inspect the
' result. A per-instance cache list and an ID lookup over it are also exposed.
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Constants

Namespace DAL.Silos.PurchaseOrder_Generate
Public Class API

	''' <summary>
	''' Supplies the server, database and login used to open a connection on each Execute call.
	''' </summary>
	Private ReadOnly _appDbCredentials As AppDBCredentials
	''' <summary>
	''' Rebuilt at the start of each Execute and filled by Proc_InfoMessage; as an instance field,
	''' it is shared by every Execute call running on the same API object.
	''' </summary>
	Private _infoMessage As System.Text.StringBuilder

#Region " Constructors / Destructors "

	''' <summary>	
	''' Initialise the DAL wrapper with the relevant <see cref="AppDBCredentials"/>.
	''' </summary>
	Public Sub New(ByVal appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

#End Region

#Region " Cache collection and methods "

	Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

	Friend Property CacheName As String = "PurchaseOrder_Generate"

#End Region

#Region " Result item types "

#End Region

#Region " Public Methods "

#Region " Execute / Load "

	''' <summary>
	''' Every argument may be Nothing. PurchaseOrderID is sent as InputOutput so the procedure can
	''' hand back an order ID, which becomes ReturnValue.
	''' </summary>
	Public Function Execute( _
		Optional ByVal DeliveryLocationID As Integer? = Nothing, _
		Optional ByVal PurchaseByUID As Integer? = Nothing, _
		Optional ByVal PurchaseOrderID As Integer? = Nothing, _
		Optional ByVal ScheduledDeliveryDate As Date? = Nothing, _
		Optional ByVal SupplierQuoteID As Integer? = Nothing _
	) As ProcResult

		Dim parameters As New List(Of SqlParameter)
		Dim webUserName As String = Nothing
		RENNONOR.LastActivityDateTime = DateTime.Now
		Try
			parameters.Add(ParameterHelper.CreateParameter("DeliveryLocationID", SqlDbType.Int, ParameterDirection.Input, DeliveryLocationID))
			parameters.Add(ParameterHelper.CreateParameter("PurchaseByUID", SqlDbType.Int, ParameterDirection.Input, PurchaseByUID))
			parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.InputOutput, PurchaseOrderID))
			parameters.Add(ParameterHelper.CreateParameter("ScheduledDeliveryDate", SqlDbType.Date, ParameterDirection.Input, ScheduledDeliveryDate))
			parameters.Add(ParameterHelper.CreateParameter("SupplierQuoteID", SqlDbType.Int, ParameterDirection.Input, SupplierQuoteID))

			Dim procResult = New ProcResult() With { _
				.ProcName = "usp_ProcessPurchaseOrder_Generate", _
				.RootName = "PurchaseOrder_Generate", _
				.Parameters = parameters, _
				.ProcType = Enums.ProcType.PROCESS _
			}
			' The outer Try makes HideDALHourGlass run after this even when execution ends in an
			' exception; ?.Invoke does nothing when no handler is assigned.
			RENNONOR.ShowDALHourGlass?.Invoke()
			Dim conn As New Connection()
			Dim cmd As New SqlCommand()
			' Captured before the connection opens, so the timing handed to Finalise covers
			' opening as well as running the procedure.
			Dim startTicks = DateTime.Now.Ticks
			Try
				' Created before the handler is attached, so that no message reaches an old or
				' missing builder.
				_infoMessage = New System.Text.StringBuilder
				If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
					' Turns a failed open into an exception, so the general Catch below records it
					' on the result.
					Throw New Exception(conn.ConnectionError)
				Else
					cmd.Connection = conn.Conn
					cmd.CommandType = CommandType.StoredProcedure
					cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessPurchaseOrder_Generate)
					cmd.CommandText = procResult.ProcName
					cmd.Parameters.AddRange(parameters.ToArray)
					AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					cmd.ExecuteNonQuery()
					' Looked up as @PurchaseOrderID, so this name has to match the one the
					' parameter carries; a DBNull output maps to Nothing.
					If cmd.Parameters("@PurchaseOrderID").Value Is System.DBNull.Value Then
						procResult.ReturnValue = Nothing
					Else
						procResult.ReturnValue = CType(cmd.Parameters("@PurchaseOrderID").Value, Integer?)
					End If
					procResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
				End If
			Catch sqlex As SqlException
				' SQL errors and other errors go into different Finalise arguments, and neither is
				' rethrown to the caller.
				procResult.Finalise(webUserName, startTicks, Nothing, Nothing, sqlex, False)
			Catch ex As Exception
				procResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
			Finally
				procResult.Information = _infoMessage
				' Connection is only assigned after a successful open, so the handler is removed
				' only when it was added.
				If cmd.Connection IsNot Nothing Then
					RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				End If
				' Runs in Finally, so cached data is expired whether or not the procedure
				' succeeded.
				CacheExpiry.ExpireProcessRelatedCache()
				If conn IsNot Nothing Then conn.CloseConn()
				conn.Dispose()
			End Try
			Return procResult
		Finally
			RENNONOR.HideDALHourGlass?.Invoke()
		End Try

	End Function
	Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
		' Wire this up to capture sql print statements
		_infoMessage.AppendLine(e.Message)
	End Sub

#End Region

#Region " Other business "
#End Region

#End Region

#Region " Cache existence indexer "
	''' <summary>
	''' True when at least one cached item has this ID, so a duplicated ID also gives True.
	''' </summary>
	Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			' Scans the whole collection on every read.
			Return ((From item In CacheItemList Where item.CacheItemID = id).Any())
		End Get
	End Property
#End Region

End Class

End Namespace
