' Runs the bonded stock processing stored procedure with eight optional inputs and returns a
' ProcResult with the outcome and any server info messages. Execute builds the parameters, opens a
' connection with the stored credentials, hooks the connection's InfoMessage event to the instance
' buffer, runs the command, then on every outcome attaches the messages, unhooks the handler,
' clears related caches and closes the connection. Hour-glass callbacks bracket the work.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports System.Text

Namespace DAL.Silos.BondedStock_Multi
Partial Public Class API

  ''' <summary>
  ''' Set once by the constructor and used for each OpenConn call.
  ''' </summary>
  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials


  Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' Replaced by a new buffer on each Execute and filled by Proc_InfoMessage; its contents become
  ''' result.Information.
  ''' </summary>
  Private _infoMessage As StringBuilder
  Public Function Execute(Optional ByVal LocationID As Integer? = Nothing, Optional ByVal NewLocationID As Integer? = Nothing, Optional ByVal NewRotationNo As String = Nothing, Optional ByVal PurchaseOrderLineID As Integer? = Nothing, Optional ByVal RotationNo As String = Nothing, Optional ByVal ProductID As Integer? = Nothing, Optional ByVal CurrentClientStockQty As Integer? = Nothing, Optional ByVal CurrentStockQty As Integer? = Nothing) As Framework.ProcResult
    Dim parameters = New List(Of SqlClient.SqlParameter)

    Dim webUserName As String = Nothing
    RENNONOR.LastActivityDateTime = Date.Now
    ' This outer Finally hides the hour-glass on any exit, including a throw while building
    ' parameters.
    Try
      parameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
      parameters.Add(ParameterHelper.CreateParameter("NewLocationID", SqlDbType.Int, ParameterDirection.Input, NewLocationID))
      parameters.Add(ParameterHelper.CreateParameter("NewRotationNo", SqlDbType.VarChar, ParameterDirection.Input, NewRotationNo))
      parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderLineID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderLineID))
      parameters.Add(ParameterHelper.CreateParameter("RotationNo", SqlDbType.VarChar, ParameterDirection.Input, RotationNo))
      parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
      parameters.Add(ParameterHelper.CreateParameter("CurrentClientStockQty", SqlDbType.Int, ParameterDirection.Input, CurrentClientStockQty))
      parameters.Add(ParameterHelper.CreateParameter("CurrentStockQty", SqlDbType.Int, ParameterDirection.Input, CurrentStockQty))

      Dim result As New Framework.ProcResult With {.ProcName = "usp_ProcessBondedStock_Multi", .RootName = "BondedStock_Multi", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.PROCESS}

      RENNONOR.ShowDALHourGlass?.Invoke()

      Dim conn As New Connection
      Dim cmd As New SqlClient.SqlCommand
      Dim startTicks As Long = Date.Now.Ticks
      _infoMessage = New StringBuilder

      Try

        ' OpenConn reports failure by returning False, so it is turned into an exception that the
        ' general Catch records with the connection error text.
        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(conn.ConnectionError)
        End If

        With cmd
          .Connection = conn.Conn
          .CommandType = CommandType.StoredProcedure
          .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessBondedStock_Multi)
          .CommandText = result.ProcName
        End With

        cmd.Parameters.AddRange(parameters.ToArray)
        ' Attached before ExecuteNonQuery so messages printed by the procedure while it runs are
        ' captured.
        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

        ' No rows are read back; only the procedure's side effects and messages matter.
        cmd.ExecuteNonQuery()

        result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

      Catch ex As SqlClient.SqlException
        result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
      Catch ex As Exception
        result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
      Finally
        result.Information = _infoMessage
        ' If OpenConn failed, the With block never ran and cmd.Connection is still Nothing, hence
        ' the check.
        If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        ' Caches are cleared even when the procedure failed, since its changes may be partly
        ' applied.
        CacheExpiry.ExpireProcessRelatedCache()
        conn.CloseConn()
        conn.Dispose()
      End Try

      Return result

    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

  ''' <summary>
  ''' Appends each server message as its own line to the buffer for the current call.
  ''' </summary>
  Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub

End Class

End Namespace
