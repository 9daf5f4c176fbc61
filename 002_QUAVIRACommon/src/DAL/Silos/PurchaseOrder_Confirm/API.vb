' Runs the usp_ProcessPurchaseOrder_Confirm stored procedure for an optional purchase order ID and
' reports the outcome through a ProcResult instead of throwing. Execute opens a connection with
' the credentials given at construction and attaches Proc_InfoMessage so that server messages
' collect in _infoMessage. It then finalises the result with whichever exception occurred. Its
' Finally blocks always hand over the collected messages, clear the related caches, close the
' connection and hide the hourglass.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports PurchaseOrder_Cancel = QUAVIRA.Common.DAL.Silos.PurchaseOrder_Cancel

Namespace DAL.Silos.PurchaseOrder_Confirm
  Public Class API

    Private ReadOnly _appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' Replaced at the start of each Execute and appended to by Proc_InfoMessage, so it holds only
    ''' the messages of the latest call.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder


#Region "***Cache management"

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "PurchaseOrder_Confirm"
    ''' <summary>
    ''' Because it is Default, it is reached as api(id), and it only reads CacheItemList.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True when at least one cached item has this ID, so a duplicated ID also gives True.
        Return (From item As CacheItem In CacheItemList
                Where item.CacheItemID = id).Any()
      End Get
    End Property

#End Region

#Region "***Constructors"

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "***Execute"

    Public Function Execute(Optional PurchaseOrderID As Integer? = Nothing) As ProcResult

      Dim parameters As New List(Of SqlClient.SqlParameter)
      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = Now
      Try

#Region "Create parameters"

        parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))

#End Region

        Dim ProcResult As New ProcResult() With {
            .ProcName = "usp_ProcessPurchaseOrder_Confirm",
            .RootName = "PurchaseOrder_Confirm",
            .Parameters = parameters,
            .ProcType = Constants.Enums.ProcType.PROCESS
         }

        RENNONOR.ShowDALHourGlass?.Invoke()
        Dim conn As New Connection
        Dim cmd As New SqlClient.SqlCommand
        Dim startTicks As Long = Now.Ticks
        _infoMessage = New Text.StringBuilder
        Try

          ' A failed open is turned into an exception carrying ConnectionError, which the general
          ' Catch below folds into the ProcResult.
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          cmd.Connection = conn.Conn

          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessPurchaseOrder_Confirm)
          cmd.CommandText = ProcResult.ProcName
          cmd.Parameters.AddRange(parameters.ToArray)

          ' Attached before ExecuteNonQuery so that informational messages raised while the
          ' procedure runs are captured.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          cmd.ExecuteNonQuery()
          ProcResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
        Catch sqlEx As SqlClient.SqlException
          ' This Catch must stay before the general one: SqlException derives from Exception, so
          ' reversing them would route SQL errors to the other Finalise argument.
          ProcResult.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
        Catch ex As Exception
          ProcResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
        Finally
          ' Set in Finally so that messages gathered before a failure still reach the caller.
          ProcResult.Information = _infoMessage
          ' The check covers a failed open, where cmd.Connection was never assigned. Detaching the
          ' handler stops the connection holding a reference to this instance.
          If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          ' Clear cache as we aren't tracking all cache name-tables
          PurchaseOrder_Cancel.CacheExpiry.ExpireProcessRelatedCache
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
        End Try

        Return ProcResult

      Finally
        ' Runs even if the inner Finally throws, so the hourglass is not left showing.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

  End Class
End Namespace
