Imports System.Text
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports System.Collections.Concurrent

Namespace DAL.Silos.PurchaseOrder_CalcTotals

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder

    ''' <summary>
    ''' An in-memory storage for all items of type CacheItem
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)

    ''' <summary>
    ''' The name of the cache. The cache should match exactly with the same id of the API.
    ''' </summary>
    Friend Property CacheName As String = "PurchaseOrder_CalcTotals"

    ''' <summary>
    ''' Identify if a Cache item exists. Can be used instead of Execute when return results are not required.
    ''' </summary>
    ''' <param name="id">Cache item unique identifier</param>
    ''' <value>True if item exists otherwise False</value>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True when at least one cached item has this ID, so a duplicated ID also gives True.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)

      _appDbCredentials = appDbCredentials

    End Sub

    Public Function Execute(Optional PurchaseOrderID As Integer? = Nothing, Optional SalesOrderID As Integer? = Nothing) As Framework.ProcResult

      Dim parameters As New List(Of SqlParameter)
      Dim webUserName As String = Nothing

      ' Recorded before anything else, so the activity time moves even when the call fails.
      RENNONOR.LastActivityDateTime = Date.Now

      Try

        parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
        parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

        Dim result As New Framework.ProcResult With {.ProcName = "usp_ProcessPurchaseOrder_CalcTotals", .RootName = "PurchaseOrder_CalcTotals", .Parameters = parameters, .ProcType = Enums.ProcType.PROCESS}

        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim conn As New Connection
        Dim cmd As New SqlCommand
        Dim startTicks As Long = DateTime.Now.Ticks

        Try

          _infoMessage = New StringBuilder

          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

            ' Caught by the general handler below, so a connection failure is returned in the
            ' result rather than thrown.
            Throw New Exception(conn.ConnectionError)

          End If

          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessPurchaseOrder_CalcTotals)
          cmd.CommandText = result.ProcName
          cmd.Parameters.AddRange(parameters.ToArray)

          ' Attached before ExecuteNonQuery so informational messages the procedure sends while it
          ' runs are collected.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          cmd.ExecuteNonQuery()

          result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException

          result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)

        Catch ex As Exception

          result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

        Finally

          ' Set in Finally, so messages gathered before an error are returned alongside it.
          result.Information = _infoMessage

          If cmd.Connection IsNot Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If

          ' Runs whether or not the procedure succeeded.
          CacheExpiry.ExpireProcessRelatedCache()

          If conn IsNot Nothing Then
            conn.CloseConn()
          End If

          conn.Dispose()

        End Try

        Return result

      Finally

        ' Pairs with the show call above and runs even when an exception leaves this method.
        RENNONOR.HideDALHourGlass?.Invoke()

      End Try

    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)

      _infoMessage.AppendLine(e.Message)

    End Sub

  End Class

End Namespace
