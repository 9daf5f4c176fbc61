' Runs usp_ProcessWooCommerceImport_ClearCategory without parameters and returns a ProcResult with
' the status and server messages. During the call, Proc_InfoMessage appends each message raised on
' the connection to _infoMessage, which the Finally block copies to Information. The
' export-category cache is then cleared after success and failure alike.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.WooCommerceImport_ClearCategory
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Renewed on each Execute call, and only Proc_InfoMessage writes to it.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

    Sub New(appDbCredentials As AppDBCredentials)

      _appDbCredentials = appDbCredentials

    End Sub

    Function Execute() As ProcResult

      ' Stays empty, yet it is still attached to both the result and the command.
      Dim parameters As New List(Of SqlParameter)
      Dim webUserName As String = Nothing

      Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        '  careful what is returned in the info buffer. Usually used for Print statements
        '  do not just return all the context info
        Execute = New ProcResult With {
          .ProcName = "usp_ProcessWooCommerceImport_ClearCategory",
          .RootName = "WooCommerceImport_ClearCategory",
          .Parameters = parameters,
          .ProcType = Constants.Enums.ProcType.PROCESS
        }

        Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

        Dim conn As New Connection
        Dim cmd As New SqlCommand
        Dim startTicks As Long = DateTime.Now.Ticks
        Try
          ' Reset before the connection opens so that an earlier call's messages are not reported
          ' again.
          _infoMessage = New Text.StringBuilder
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName,
                                 _appDbCredentials.Password) Then _
            Throw New Exception(conn.ConnectionError)

          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessWooCommerceImport_ClearCategory)
          cmd.CommandText = Execute.ProcName
          cmd.Parameters.AddRange(parameters.ToArray)

          ' Hooked before ExecuteNonQuery so that PRINT output is captured, and removed again in
          ' Finally.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          cmd.ExecuteNonQuery()

          Execute.Finalise(webUserName, startTicks)

        Catch sqlEx As SqlException
          Execute.Finalise(webUserName, startTicks, sqlException:=sqlEx)
        Catch ex As Exception
          Execute.Finalise(webUserName, startTicks, exception:=ex)
        Finally
          Execute.Information = _infoMessage
          ' The guard covers a failed OpenConn, where Connection was never set.
          If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          ' Runs even after a failure, so the export-category cache is always cleared.
          CacheExpiry.ExpireProcessRelatedCache
          If conn IsNot Nothing Then conn.CloseConn
          conn.Dispose()
        End Try

      Finally

        Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

      End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)

      _infoMessage.AppendLine(e.Message)

    End Sub

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "WooCommerceImport_ClearCategory"
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True when at least one cached item has this ID, so a duplicated ID also gives True.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property

  End Class
End Namespace
