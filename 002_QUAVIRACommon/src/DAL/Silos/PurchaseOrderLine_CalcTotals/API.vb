' Runs a stored procedure that recalculates purchase order line totals for an optional purchase
' order and/or sales order, and reports the outcome in a ProcResult instead of returning data.
' Execute builds the parameters, opens a connection with the credentials fixed at construction,
' and runs the command. While the command runs, Proc_InfoMessage collects the server's
' informational messages into a per-call StringBuilder. Errors from connecting or executing are
' recorded on the result by Finalise rather than rethrown. Related caches are expired and the
' connection closed on every path, and the outer Finally always hides the hourglass shown before
' the call.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.PurchaseOrderLine_CalcTotals
#Region "API component"
Public Class API
  ''' <summary>
  ''' Set once in the constructor and reused for every Execute call on this instance.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Replaced at the start of each Execute, so each result's Information holds only the messages
  ''' from its own call.
  ''' </summary>
  Private _infoMessage As System.Text.StringBuilder
  Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "PurchaseOrderLine_CalcTotals"
  ''' <summary>
  ''' Default indexer, so api(id) tells whether any cached item carries that ID.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
    End Get
  End Property

#Region "Constructor"
  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub
#End Region

#Region "Execute Stored Proc"
  Public Function Execute(Optional PurchaseOrderID As Integer? = Nothing,
                          Optional SalesOrderID As Integer? = Nothing) As ProcResult

    'prepare parameters
    Dim parameters As New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
    ' webUserName stays Nothing and is passed to Finalise as is.
    Dim webUserName As String = Nothing : RENNONOR.LastActivityDateTime = System.DateTime.Now

    'show the hourglass
    Try

      'add parameters to list
      parameters.Add(Helpers.ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
      parameters.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

      ' The result is built before the connection opens, so a failed connect still returns a
      ' ProcResult naming the procedure.
      Dim result As New ProcResult With {.ProcName = "usp_ProcessPurchaseOrderLine_CalcTotals",
                                         .RootName = "PurchaseOrderLine_CalcTotals",
                                         .Parameters = parameters,
                                         .ProcType = Constants.Enums.ProcType.PROCESS}

      'show the hourglass
      RENNONOR.ShowDALHourGlass?.Invoke

      Dim conn As New Framework.Connection
      Dim cmd As New SqlClient.SqlCommand

      ' Captured before the connection opens, so the elapsed time passed to Finalise includes
      ' connecting.
      Dim startTicks As Long = System.DateTime.Now.Ticks
      Try

        'clear information messages
        _infoMessage = New System.Text.StringBuilder

        'open the connection
        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New System.Exception(conn.ConnectionError)

        'create the sql command
        cmd.Connection = conn.Conn
        cmd.CommandType = CommandType.StoredProcedure
        ' Timeout is configured per procedure rather than using the command's default.
        cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessPurchaseOrderLine_CalcTotals)
        cmd.CommandText = result.ProcName

        'add parameters and execute stored proc
        cmd.Parameters.AddRange(parameters.ToArray)

        'add event to capture print statement information messages
        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

        'execute the proc
        cmd.ExecuteNonQuery()

        'finalise the result
        result.Finalise(webUserName, startTicks)

      Catch sqlEx As System.Data.SqlClient.SqlException
        ' SqlException is caught before Exception because the more specific clause must come first
        ' to be reached.
        result.Finalise(webUserName, startTicks, sqlException:=sqlEx)
      Catch ex As Exception
        result.Finalise(webUserName, startTicks, exception:=ex)
      Finally

        'just before we leave set the information property
        result.Information = _infoMessage

        'remove event
        If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

        'expire the cache
        CacheExpiry.ExpireProcessRelatedCache

        'close any open connection
        If conn IsNot Nothing Then conn.CloseConn()
        conn.Dispose()

      End Try

      'return the result
      Return result

    Finally

      'hide the hourglass
      RENNONOR.HideDALHourGlass?.Invoke

    End Try

  End Function

#End Region

#Region "Proc Events"
  ''' <summary>
  ''' Appends each message the connection raises while the handler is attached on its own line, in
  ''' arrival order.
  ''' </summary>
  Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)

    'add message to list
    _infoMessage.AppendLine(e.Message)

  End Sub
#End Region

End Class
#End Region

End Namespace
