' Runs usp_ProcessWooCommerceExport_TagSent once per Execute call with optional tag IDs and
' returns a ProcResult with the status and any server messages. While the procedure runs,
' Proc_InfoMessage gathers the messages raised on the connection into _infoMessage, and they are
' then copied to Information. Whatever the outcome, the product-tag and tag export caches are
' cleared afterwards.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.WooCommerceExport_TagSent
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Replaced on each Execute call and filled by Proc_InfoMessage, so calls on one instance share
    ''' this field.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

    Sub New(appDbCredentials As AppDBCredentials)

      _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' Either ID may be left out, and Nothing is passed to CreateParameter as it is.
    ''' </summary>
    Function Execute(Optional TagID As Integer? = Nothing, Optional WooCommerceTagID As Integer? = Nothing) As ProcResult

      Dim parameters As New List(Of SqlParameter)
      Dim webUserName As String = Nothing

      Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        parameters.Add(CreateParameter("TagID", SqlDbType.Int, ParameterDirection.Input, TagID))
        parameters.Add(CreateParameter("WooCommerceTagID", SqlDbType.Int, ParameterDirection.Input, WooCommerceTagID))

        '  careful what is returned in the info buffer. Usually used for Print statements
        '  do not just return all the context info
        Execute = New ProcResult With {
          .ProcName = "usp_ProcessWooCommerceExport_TagSent",
          .RootName = "WooCommerceExport_TagSent",
          .Parameters = parameters,
          .ProcType = Constants.Enums.ProcType.PROCESS
        }

        Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

        Dim conn As New Connection
        Dim cmd As New SqlCommand
        Dim startTicks As Long = DateTime.Now.Ticks
        Try
          ' A fresh buffer on each call keeps earlier messages out of this result.
          _infoMessage = New Text.StringBuilder
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName,
                                 _appDbCredentials.Password) Then _
            Throw New Exception(conn.ConnectionError)

          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessWooCommerceExport_TagSent)
          cmd.CommandText = Execute.ProcName
          cmd.Parameters.AddRange(parameters.ToArray)

          ' Attached before execution so that the procedure's PRINT output is captured.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          cmd.ExecuteNonQuery()

          Execute.Finalise(webUserName, startTicks)

        Catch sqlEx As SqlException
          Execute.Finalise(webUserName, startTicks, sqlException:=sqlEx)
        Catch ex As Exception
          Execute.Finalise(webUserName, startTicks, exception:=ex)
        Finally
          ' Set even on failure and holds the messages gathered up to that point, or nothing if
          ' the connection never opened.
          Execute.Information = _infoMessage
          ' cmd.Connection is still Nothing when OpenConn fails, and this guard covers that case.
          If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          ' Runs after success and failure alike, so the caches are cleared even when the
          ' procedure fails.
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

    ''' <summary>
    ''' No code in this class adds to this list.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "WooCommerceExport_TagSent"
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True when at least one cached item has this ID, so a duplicated ID also gives True.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property

  End Class
End Namespace
