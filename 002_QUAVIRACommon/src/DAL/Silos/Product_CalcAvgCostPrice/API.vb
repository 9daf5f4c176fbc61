Imports System.Text
Imports QUAVIRA.Common.DAL.Constants.Enums

Namespace DAL.Silos.Product_CalcAvgCostPrice
  Public Class API
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of DAL.Framework.CacheItem)
    Friend Property CacheName As String = "Product_CalcAvgCostPrice"

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return ((From item In CacheItemList Where item.CacheItemID = id).Any())
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Runs the process once per call and returns its outcome; no result is cached.
    ''' </summary>
    Public Function Execute(Optional ByVal ProductID As Nullable(Of Integer) = Nothing,
                            Optional ByVal IsOvernight As Boolean = False) As DAL.Framework.ProcResult
      Dim parameters As New List(Of SqlClient.SqlParameter)
      Dim webUserName As String = Nothing
      Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

      Try
        parameters.Add(Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
        parameters.Add(Helpers.ParameterHelper.CreateParameter("IsOvernight", SqlDbType.Bit, ParameterDirection.Input, IsOvernight))

        'Constructor takes care of output parameters which it then makes available through TypeOf Property in the Return object
        Dim result = New DAL.Framework.ProcResult With {.ProcName = "usp_ProcessProduct_CalcAvgCostPrice", .RootName = "Product_CalcAvgCostPrice", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.PROCESS}

        ' Shown inside the outer Try, so the outer Finally always hides it again.
        Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
        Dim conn As New DAL.Framework.Connection
        Dim cmd As New SqlClient.SqlCommand
        Dim startTicks As Long = Date.Now.Ticks

        Try
          _infoMessage = New StringBuilder
          'Open database connection
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) _
            Then Throw New Exception(conn.ConnectionError)

          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessProduct_CalcAvgCostPrice)
          cmd.CommandText = result.ProcName

          'For update/insert, we don't need to load any recordset from the db
          cmd.Parameters.AddRange(parameters.ToArray)

          'Use info message approach to capture error message and return as exception
          ' Attached before ExecuteNonQuery so messages printed while the process runs are
          ' collected.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          cmd.ExecuteNonQuery()

          result.Finalise(webUserName, startTicks)
        Catch sqlEx As SqlClient.SqlException
          result.Finalise(webUserName, startTicks, sqlException:=sqlEx)
        Catch ex As Exception
          result.Finalise(webUserName, startTicks, exception:=ex)
        Finally
          ' Assigned in Finally, so messages printed before an error still reach the caller.
          result.Information = _infoMessage
          ' Connection is still Nothing if opening failed before it was assigned, hence the check.
          If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          'For the benefit of the cache maintenance
          CacheExpiry.ExpireProcessRelatedCache()

          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
          cmd.Dispose()
        End Try
        Return result
      Finally
        Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

    'Capture results from Information Messages for processing procs.
    Dim _infoMessage As StringBuilder

    ''' <summary>
    ''' One line per server message, in arrival order.
    ''' </summary>
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As Data.SqlClient.SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub
  End Class
End Namespace
