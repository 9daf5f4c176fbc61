' Runs the stored procedure usp_ProcessMovement_PurchaseStockReturn once per Execute call and
' returns a ProcResult for it, reading no result set. Execute builds five input parameters and
' opens a connection from the stored credentials. Proc_InfoMessage collects server messages into a
' shared builder. The result is then finalised with no error, the SqlException or another
' exception. Whatever happens in the command block, the messages are attached, related caches are
' cleared through CacheExpiry and the connection is closed.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Text
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Movement_PurchaseStockReturn

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Rebuilt at the start of each command attempt and filled by Proc_InfoMessage; Execute and the
    ''' handler share it through the instance.
    ''' </summary>
    Private _infoMessage As StringBuilder

#Region "Silo Cache"

    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Movement_PurchaseStockReturn"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True when at least one cached item has this ID, so a duplicated ID also gives True.
        Return (From item In CacheItemList Where item.CacheItemID = id).Any()
      End Get
    End Property

#End Region

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Every argument, even one left as Nothing, is passed to CreateParameter, so each call adds
    ''' all five parameters; how Nothing becomes a SQL value is decided by ParameterHelper.
    ''' </summary>
    Public Function Execute(Optional ByVal Notes As String = Nothing, Optional ByVal PurchaseOrderLineID As Integer? = Nothing, Optional ByVal ReturnQty As Decimal? = Nothing, Optional ByVal ReturnStockLocationID As Integer? = Nothing, Optional ByVal RotationNo As String = Nothing) As ProcResult

      Dim result As ProcResult
      Dim parameters As New List(Of SqlParameter)
      Dim webUserName As String = Nothing

      ' Set before any work, so even a call that fails while building parameters updates it.
      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        'add all the sql params
        parameters.Add(Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("PurchaseOrderLineID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderLineID))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("ReturnQty", SqlDbType.Decimal, ParameterDirection.Input, ReturnQty))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("ReturnStockLocationID", SqlDbType.Int, ParameterDirection.Input, ReturnStockLocationID))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("RotationNo", SqlDbType.VarChar, ParameterDirection.Input, RotationNo))

        'create a proc result
        result = New ProcResult() With {.ProcName = "usp_ProcessMovement_PurchaseStockReturn", .RootName = "Movement_PurchaseStockReturn", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.PROCESS}

        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim conn As New Connection()
        Dim cmd As New SqlCommand
        ' Taken before the connection opens, so the timing passed to Finalise includes connecting.
        Dim startTicks As Long = DateTime.Now.Ticks

        Try

          _infoMessage = New StringBuilder()
          ' A failed open becomes an Exception carrying ConnectionError, which the general Catch
          ' below hands to Finalise instead of letting it escape.
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessMovement_PurchaseStockReturn)

          cmd.CommandText = result.ProcName

          'add the parameters to the params collection
          cmd.Parameters.AddRange(parameters.ToArray)
          ' Attached after the connection is set and before execution, so messages raised while
          ' the procedure runs are captured.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          'execute the command
          cmd.ExecuteNonQuery()

          result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          ' SqlException is caught first and goes in the fifth argument, while other exceptions go
          ' in the fourth.
          result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)

        Catch ex As Exception
          result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

        Finally
          result.Information = _infoMessage
          ' When the open fails, Connection was never assigned, so no handler was added and this
          ' step is skipped.
          If cmd.Connection IsNot Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If

          ' Runs on success and failure alike, so the related caches are cleared even when the
          ' procedure errors.
          CacheExpiry.ExpireProcessRelatedCache()

          If conn IsNot Nothing Then
            conn.CloseConn()
          End If

          conn.Dispose()

        End Try

      Finally
        ' Hides the hourglass even when building parameters throws; that exception then propagates
        ' and no result is returned.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

      'return the proc result
      Return result

    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class

End Namespace
