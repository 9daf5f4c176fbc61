' Runs usp_ProcessSalesOrder_AddToClientInvoiceSummary for one optional SalesOrderID and returns a
' ProcResult that records success or the caught exception through Finalise. Execute opens a fresh
' connection from the stored credentials and gathers server info messages through Proc_InfoMessage
' while the command runs. Its Finally block keeps those messages, clears caches through the
' CacheExpiry class in scope and closes the connection. The outer Finally hides the hourglass.
Imports System.Data.SqlClient
Imports System.Text

Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SalesOrder_AddToClientInvoiceSummary
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "SalesOrder_AddToClientInvoiceSummary"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property

#Region "Constructor"

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

    ''' <summary>
    ''' The single parameter is input only and no output is read back, so ReturnValue is never set
    ''' here; failures are reported inside the result, not thrown.
    ''' </summary>
    Public Function Execute(Optional SalesOrderID? As Integer = Nothing) As ProcResult

      Dim parameters As New List(Of SqlParameter)

      Dim webUserName As String = Nothing

      QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

        Dim result As New ProcResult With {
          .ProcName = "usp_ProcessSalesOrder_AddToClientInvoiceSummary",
          .RootName = "SalesOrder_AddToClientInvoiceSummary",
          .Parameters = parameters,
          .ProcType = Enums.ProcType.PROCESS
        }

        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim conn As New QUAVIRA.Common.DAL.Framework.Connection
        Dim cmd As New SqlCommand

        Dim startTime As Long = DateTime.Now.Ticks

        Try

          _infoMessage = New StringBuilder
          ' A failed open is turned into an exception so that the general Catch records
          ' conn.ConnectionError through Finalise.
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrder_AddToClientInvoiceSummary)
          cmd.CommandText = result.ProcName
          cmd.Parameters.AddRange(parameters.ToArray)

          ' The handler is attached just before execution and removed in Finally, so messages are
          ' collected only for this command.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          cmd.ExecuteNonQuery()

          result.Finalise(webUserName,
                                startTime,
                                Nothing,
                                Nothing,
                                Nothing,
                                False)
        Catch sqlEx As SqlException
          ' A SqlException goes in the fifth Finalise argument and any other exception in the
          ' fourth; the SQL Catch must stay first because SqlException derives from Exception.
          result.Finalise(webUserName,
                                startTime,
                                Nothing,
                                Nothing,
                                sqlEx,
                                False)
        Catch ex As Exception
          result.Finalise(webUserName,
                                startTime,
                                Nothing,
                                ex,
                                Nothing,
                                False)
        Finally
          result.Information = _infoMessage
          If cmd.Connection IsNot Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If
          ' Cache clearing runs on every path through the inner Try, after a failure as well as
          ' after success.
          CacheExpiry.ExpireProcessRelatedCache()
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
        End Try

        Return result
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object,
                                            e As SqlInfoMessageEventArgs)
      ' Each message goes on its own line of the builder created at the start of Execute.
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class
End Namespace
