' Runs the stored procedure usp_ProcessBrokingBondedStock_CalcStockQty, optionally for one sales
' order line, and returns a ProcResult. Execute opens a connection with the credentials given to
' the constructor and attaches Proc_InfoMessage while the procedure runs. Server info messages are
' gathered in a StringBuilder that ends up in ProcResult.Information. Success or the caught
' exception is recorded through Finalise. Whatever the outcome, CacheExpiry then clears the cached
' lists of related silos. CacheItemList is created here but nothing in this class adds to it, so
' CacheExists only sees items placed there from outside.
Imports System.Text
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BrokingBondedStock_CalcStockQty
Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Replaced with a new builder at the start of each Execute and filled by Proc_InfoMessage. The
  ''' same builder object is then handed to ProcResult.Information.
  ''' </summary>
  Dim _infoMessage As StringBuilder
  Friend Property CacheItemList As BlockingCollection(Of CacheItem)
  Friend Property CacheName As String

#Region "GetConstructor"
  Public Sub New(appDbCredentials As AppDBCredentials)
    CacheItemList = New BlockingCollection(Of CacheItem)
    CacheName = "BrokingBondedStock_CalcStockQty"
    _appDbCredentials = appDbCredentials
  End Sub

  ' Bool: Does cache exist
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True when at least one cached item has this ID, so a duplicated ID also gives True.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
    End Get
  End Property
#End Region

#Region "ExecuteSyncMethods"
  ''' <summary>
  ''' Errors raised from the connection step onward are caught and recorded in the returned
  ''' ProcResult, not thrown. An exception while building the parameter escapes to the caller, after
  ''' the outer Finally runs.
  ''' </summary>
  Public Function Execute(Optional SalesOrderLineID As System.Nullable(Of Integer) = Nothing) As ProcResult
    Dim ProcResult As ProcResult
    Dim parameters As New List(Of SqlParameter)
    Dim webUserName As String = Nothing
    RENNONOR.LastActivityDateTime = Date.Now
    Try
      parameters.Add(ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))
      ProcResult = New ProcResult With {
          .ProcName = "usp_ProcessBrokingBondedStock_CalcStockQty",
          .RootName = "BrokingBondedStock_CalcStockQty",
          .Parameters = parameters,
          .ProcType = Constants.Enums.ProcType.PROCESS
      }
      RENNONOR.ShowDALHourGlass?.Invoke()
      Dim conn As New Connection
      Dim cmd As New SqlClient.SqlCommand
      Dim StartTicks As Long = Date.Now.Ticks
      _infoMessage = New StringBuilder
      Try
        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials _
                            .Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then _
                              Throw New Exception(conn.ConnectionError)
        cmd.Connection = conn.Conn
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessBrokingBondedStock_CalcStockQty)
        cmd.CommandText = ProcResult.ProcName
        cmd.Parameters.AddRange(parameters.ToArray)
        ' Attached before ExecuteNonQuery so messages printed by the procedure are captured. It is
        ' removed in Finally so the handler is not left on the connection.
        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        cmd.ExecuteNonQuery()
        ProcResult.Finalise(webUserName, StartTicks)
      Catch sqlex As SqlException
        ProcResult.Finalise(webUserName, StartTicks, , , sqlex)
      Catch ex As Exception
        ProcResult.Finalise(webUserName, StartTicks, , ex)
      Finally
        ' Set even when the call failed, so any messages printed before the error are still
        ' returned.
        ProcResult.Information = _infoMessage
        If Not cmd.Connection Is Nothing Then
          RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        End If
        ' Runs in Finally, so cached lists that depend on stock quantities are dropped even after
        ' a failed run.
        CacheExpiry.ExpireProcessRelatedCache()
        If Not conn Is Nothing Then conn.CloseConn()
        conn.Dispose()
      End Try
      Return ProcResult
    Finally
      ' Pairs with ShowDALHourGlass, so the indicator is hidden on every exit path, including an
      ' exception thrown before the inner Try.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function
#End Region

  ''' <summary>
  ''' Appends each server message on its own line. It relies on Execute having created _infoMessage
  ''' first.
  ''' </summary>
  Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub

End Class
End Namespace
