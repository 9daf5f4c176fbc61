' Runs the usp_ProcessClientStatement_MarkAsSent procedure for an optional statement ID and
' reports the outcome through a ProcResult instead of throwing. Server info messages are gathered
' into a StringBuilder while the command runs. Afterwards, CacheExpiry empties the cache lists of
' five client statement silos so later reads fetch fresh data.
Option Strict On
Option Explicit On
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Text
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Constants.Enums

Namespace DAL.Silos.ClientStatement_MarkAsSent
Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials
  Private _infoMessage As StringBuilder
  ''' <summary>
  ''' BlockingCollection lets several threads add and read cached items at once. CacheExpiry does
  ''' not clear this list.
  ''' </summary>
  Friend Property CacheItemList As New BlockingCollection(Of QUAVIRA.Common.DAL.Framework.CacheItem)
  Friend Property CacheName As String = "ClientStatement_MarkAsSent"
  ''' <summary>
  ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
    End Get
  End Property
  Public Sub New(appDbCredentials As AppDBCredentials)
    MyBase.New()
    _appDbCredentials = appDbCredentials
  End Sub
  ''' <summary>
  ''' Error paths are handled inside the method: SqlException and other exceptions, including a
  ''' failed connection open, are handed to Finalise rather than rethrown, so the caller must check
  ''' the returned ProcResult.
  ''' </summary>
  Public Function Execute(Optional ClientStatementID As Integer? = Nothing) As ProcResult
    Dim parameters As New List(Of SqlParameter)
    Dim webUserName As String = Nothing
    RENNONOR.LastActivityDateTime = Date.Now
    Try
      parameters.Add(ParameterHelper.CreateParameter("ClientStatementID", SqlDbType.Int, ParameterDirection.Input, ClientStatementID))
      Dim result As New ProcResult With {.ProcName = "usp_ProcessClientStatement_MarkAsSent",
                                                      .RootName = "ClientStatement_MarkAsSent",
                                                      .Parameters = parameters,
                                                      .ProcType = ProcType.PROCESS}
      ' The outer Try/Finally around this point makes sure HideDALHourGlass runs even if something
      ' outside the inner Try throws.
      RENNONOR.ShowDALHourGlass?.Invoke()
      Dim conn As New Connection
      Dim cmd As New SqlCommand
      Dim startTicks As Long = Date.Now.Ticks
      _infoMessage = New StringBuilder

      Try
        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(conn.ConnectionError)
        Else
          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClientStatement_MarkAsSent)
          cmd.CommandText = result.ProcName
          cmd.Parameters.AddRange(parameters.ToArray)
          ' The handler is attached before ExecuteNonQuery so that PRINT or low-severity messages
          ' raised during the call reach _infoMessage.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          cmd.ExecuteNonQuery()
          ' Each path calls Finalise with only the matching exception slot filled, leaving the
          ' other slot Nothing.
          result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
        End If
      Catch sqlEx As SqlException
        result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
      Catch ex As Exception
        result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
      Finally
        ' Information is set in Finally, so messages gathered before a failure are kept on the
        ' result as well.
        result.Information = _infoMessage
        If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        ' This cache clearing is in Finally, so it runs on failure too, which drops cached
        ' statement data even if the procedure made no change.
        CacheExpiry.ExpireProcessRelatedCache()
        If conn IsNot Nothing Then conn.CloseConn()
        conn.Dispose()
      End Try
      Return result
    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function
  Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub
End Class
Public Class CacheExpiry
  Public Shared Sub ExpireProcessRelatedCache()
    ' Each of the five silos is cleared through the shared RENNONOR.DataLayer instance, so every
    ' user of those silos loses its cached lists.
    RENNONOR.DataLayer.ClientStatement.CacheItemList.Clear()
    RENNONOR.DataLayer.ClientStatement_EmailList.CacheItemList.Clear()
    RENNONOR.DataLayer.ClientStatement_List.CacheItemList.Clear()
    RENNONOR.DataLayer.ClientStatementReceipt.CacheItemList.Clear()
    RENNONOR.DataLayer.ClientStatementSalesOrder.CacheItemList.Clear()
  End Sub
End Class
End Namespace
