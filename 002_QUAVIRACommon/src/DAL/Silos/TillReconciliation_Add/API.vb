' Runs the processing procedure for adding a till reconciliation and returns both the resulting ID
' and any informational messages the server sent. Execute passes LocationID and
' TillReconciliationID and subscribes to the connection's InfoMessage event for the call.
' Proc_InfoMessage appends each message to a StringBuilder that becomes the result's Information.
' Whatever the outcome, Finally detaches the handler and clears the TillReconciliation and
' TillReconciliation_List caches before closing the connection.
Option Explicit On
Imports System.Collections.Concurrent, System.Collections.Generic, System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.TillReconciliation_Add

  Public Class API
#Region " Properties "
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Replaced at the start of each Execute, filled by Proc_InfoMessage, and handed to the result
    ''' in Finally.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder
    Friend Property CacheItemList As New BlockingCollection(Of QUAVIRA.Common.DAL.Framework.CacheItem)
    Friend Property CacheName As String = "TillReconciliation_Add"
#End Region
#Region " CacheExists "
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item In CacheItemList Where item.CacheItemID = id).Any()
      End Get
    End Property
#End Region
#Region " Constructors "
    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub
#End Region
#Region " Execute: Processing for the Add Till Reconciliation screen "
    Public Function Execute(Optional LocationID As Integer? = Nothing,
                            Optional TillReconciliationID As Integer? = Nothing) As ProcResult

      Dim parameters As New List(Of SqlParameter)

      Const cl_ProcName As String = "usp_ProcessTillReconciliation_Add"

      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try

        parameters.Add(Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("TillReconciliationID", SqlDbType.Int, ParameterDirection.InputOutput, TillReconciliationID))

        Dim result As New ProcResult With {.ProcName = cl_ProcName,
                                                 .RootName = "TillReconciliation_Add",
                                                 .Parameters = parameters,
                                                 .ProcType = ProcType.PROCESS}

        RENNONOR.ShowDALHourGlass?.Invoke()
        Dim conn As New Connection
        Dim cmd As New SqlCommand
        Dim startTicks As Long = Date.Now.Ticks

        Try
          ' Created before the open, so Finally can assign it even when opening fails.
          _infoMessage = New Text.StringBuilder
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                                       _appDbCredentials.UserName, _appDbCredentials.Password) Then

            Throw New Exception(conn.ConnectionError)

          End If

          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessTillReconciliation_Add)
          cmd.CommandText = result.ProcName
          cmd.Parameters.AddRange(parameters.ToArray)

          ' Attached once the connection is open, so messages from this procedure run land in
          ' _infoMessage.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          cmd.ExecuteNonQuery()

          If cmd.Parameters("@TillReconciliationID").Value Is DBNull.Value Then

            ' Unlike Save, a DBNull ID here is not an error; ReturnValue becomes Nothing.
            result.ReturnValue = Nothing

          Else

            result.ReturnValue = cmd.Parameters("@TillReconciliationID").Value

          End If

          result.Finalise(webUserName, startTicks)

        Catch ex As SqlException
          result.Finalise(webUserName, startTicks, , , ex)

        Catch ex As Exception
          result.Finalise(webUserName, startTicks, , ex)

        Finally

          ' Set in Finally so messages received before an error are still returned.
          result.Information = _infoMessage

          ' Disconnect the Proc_InfoMessage event handler
          If cmd.Connection IsNot Nothing Then
            ' Skipped when a failed open left the command without a connection, which was never
            ' subscribed.
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If

          CacheExpiry.ExpireProcessRelatedCache()

          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()

        End Try

        Return result

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function
    ''' <summary>
    ''' Called once per informational message, adding one line each.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub
#End Region

  End Class

End Namespace
