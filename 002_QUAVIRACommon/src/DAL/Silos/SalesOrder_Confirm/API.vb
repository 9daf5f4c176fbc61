' Confirms a sales order by running usp_ProcessSalesOrder_Confirm with the given SalesOrderID and
' returning a ProcResult, with no cache lookup. Server info messages raised during the call are
' gathered through Proc_InfoMessage into _infoMessage and handed to the result as Information.
' Whatever the outcome, process-related cache is expired and the connection closed, then the
' hourglass is hidden.
Option Explicit On
Imports System.Linq
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Text
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SalesOrder_Confirm
  Public Class API
    ''' <summary>
    ''' Recreated at the start of each Execute and filled by Proc_InfoMessage. Because it is
    ''' instance state, it holds the messages of the most recent call.
    ''' </summary>
    Private _infoMessage As StringBuilder
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String
    Default ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item In CacheItemList Where item.CacheItemID = id).Any()
      End Get
    End Property
    Sub New(appDbCredentials As AppDBCredentials)
      Me.CacheItemList = New BlockingCollection(Of CacheItem)
      Me.CacheName = "SalesOrder_Confirm"
      _appDbCredentials = appDbCredentials
    End Sub
    Function Execute(Optional SalesOrderID As Integer? = Nothing) As ProcResult
      Dim result As ProcResult
      Dim parameters As New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
      Dim webUserName As String = Nothing
      RENNONOR.LastActivityDateTime = Date.Now
      Try
        parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
        result = New ProcResult() With {
          .ProcName = "usp_ProcessSalesOrder_Confirm",
          .RootName = "SalesOrder_Confirm",
          .Parameters = parameters,
          .ProcType = Enums.ProcType.PROCESS
        }
        RENNONOR.ShowDALHourGlass?.Invoke()
        Dim conn As New Connection
        Dim cmd As New SqlCommand
        Dim startTicks As Long = System.DateTime.Now.Ticks

        Try
          ' Created before the connection opens, so a failed open still leaves an empty, non-null
          ' builder for Information.
          _infoMessage = New StringBuilder
          If Not conn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then
            Throw New System.Exception(conn.ConnectionError)
          End If

          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrder_Confirm)
          cmd.CommandText = result.ProcName

          cmd.Parameters.AddRange(parameters.ToArray())
          ' Attached before ExecuteNonQuery so PRINT and low-severity messages from the procedure
          ' are captured.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          cmd.ExecuteNonQuery()

          result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
        Catch ex As SqlException
          result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
        Catch ex As System.Exception
          result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
        Finally
          ' Set even on failure, holding whatever messages arrived before the error.
          result.Information = _infoMessage
          ' cmd.Connection is still Nothing if opening failed, because the throw comes before it
          ' is assigned.
          If cmd.Connection IsNot Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If
          ' Runs whether or not the confirm succeeded.
          CacheExpiry.ExpireProcessRelatedCache()
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
        End Try
        Return result
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub
  End Class
End Namespace
