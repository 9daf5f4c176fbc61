' Runs usp_ProcessSalesOrder_AddFromClientPrice with six optional integer inputs and returns a
' ProcResult that carries the SalesOrderID the procedure writes back. Execute builds the
' parameters and opens a fresh connection from the stored credentials. While the command runs,
' Proc_InfoMessage gathers server messages into a builder, and Finalise records success or the
' caught exception. Whatever the outcome, the Finally block keeps the messages, clears the related
' caches through CacheExpiry and closes the connection.
Imports System.Data.SqlClient
Imports System.Text

Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SalesOrder_AddFromClientPrice
  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Replaced with a new builder at the start of each Execute and handed to result.Information in
    ''' the Finally block, so each result holds only the messages from its own run.
    ''' </summary>
    Private _infoMessage As StringBuilder

    ''' <summary>
    ''' Only CacheExists reads this list in this class; Execute neither fills nor reads it.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "SalesOrder_AddFromClientPrice"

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

    Public Function Execute(Optional ClientID? As Integer = Nothing,
                                                                              Optional DeliveryLocationID? As Integer = Nothing,
                                                                              Optional DispatchLocationID? As Integer = Nothing,
                                                                              Optional SaleByUID? As Integer = Nothing,
                                                                              Optional SaleLocationID? As Integer = Nothing,
                                                                              Optional SalesOrderID? As Integer = Nothing) As ProcResult

      Dim parameters As New List(Of SqlParameter)

      Dim webUserName As String = Nothing

      ' Stamped before any parameter is built, so the activity time moves even when the call later
      ' fails.
      QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
        parameters.Add(ParameterHelper.CreateParameter("DeliveryLocationID", SqlDbType.Int, ParameterDirection.Input, DeliveryLocationID))
        parameters.Add(ParameterHelper.CreateParameter("DispatchLocationID", SqlDbType.Int, ParameterDirection.Input, DispatchLocationID))
        parameters.Add(ParameterHelper.CreateParameter("SaleByUID", SqlDbType.Int, ParameterDirection.Input, SaleByUID))
        parameters.Add(ParameterHelper.CreateParameter("SaleLocationID", SqlDbType.Int, ParameterDirection.Input, SaleLocationID))
        ' InputOutput lets the procedure write a SalesOrderID back, and that value is read after
        ' ExecuteNonQuery.
        parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderID))

        Dim result As New ProcResult With {
          .ProcName = "usp_ProcessSalesOrder_AddFromClientPrice",
          .RootName = "SalesOrder_AddFromClientPrice",
          .Parameters = parameters,
          .ProcType = Enums.ProcType.PROCESS
        }

        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim conn As New QUAVIRA.Common.DAL.Framework.Connection
        Dim cmd As New SqlCommand

        Dim startTime As Long = DateTime.Now.Ticks

        Try

          _infoMessage = New StringBuilder
          ' A False from OpenConn becomes an exception, so the general Catch below records the
          ' connection error through Finalise instead of letting it escape.
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrder_AddFromClientPrice)
          cmd.CommandText = result.ProcName
          cmd.Parameters.AddRange(parameters.ToArray)

          ' Attached before the command runs so that every info message raised during execution
          ' reaches Proc_InfoMessage; it is removed again in Finally.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          cmd.ExecuteNonQuery()

          ' DBNull is checked first because DirectCast of DBNull to Integer? throws. A null output
          ' gives ReturnValue Nothing, while an output of 1234 gives ReturnValue 1234.
          If cmd.Parameters("@SalesOrderID").Value Is DBNull.Value Then
            result.ReturnValue = Nothing
          Else
            result.ReturnValue = DirectCast(cmd.Parameters("@SalesOrderID").Value, Integer?)
          End If

          result.Finalise(webUserName,
                                startTime,
                                Nothing,
                                Nothing,
                                Nothing,
                                False)
        Catch sqlEx As SqlException
          ' SqlException must be caught before Exception, which it derives from, so SQL errors
          ' reach Finalise in their own argument slot.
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
          ' Runs on success and on every caught failure, including a failed open, so the messages
          ' are kept and the related caches are cleared either way.
          result.Information = _infoMessage
          If cmd.Connection IsNot Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If
          CacheExpiry.ExpireProcessRelatedCache()
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
        End Try

        Return result
      Finally
        ' Hides the hourglass on every exit, including a return after a caught failure.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object,
                                            e As SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class
End Namespace
