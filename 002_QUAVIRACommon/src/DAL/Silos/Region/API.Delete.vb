' Deletes one region by ID through a stored procedure, as part of the partial Region API class
' that holds the credentials and cache. The one input parameter is built first, then a connection
' is opened and the procedure run. Any connection, SQL or other error is recorded on the returned
' ProcResult instead of being thrown. The cache expiry hook, connection close and hourglass hide
' run whether the delete worked or not.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos.Region

Namespace DAL.Silos.Region

  Partial Public Class API

    ''' <summary>
    ''' No rows-affected count is checked, so success only means the procedure raised no error.
    ''' </summary>
    Public Function Delete(ByVal RegionID As Nullable(Of Int32)) _
                        As Framework.ProcResult
      'setup the process
      Dim result As Framework.ProcResult
      Dim parameters As New List(Of SqlClient.SqlParameter)
      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try
        'setup parameters
        parameters.Add(ParameterHelper.CreateParameter("RegionID", SqlDbType.Int, ParameterDirection.Input, RegionID))

        'load procResult
        result = New Framework.ProcResult With
               {
                .ProcName = "usp_DeleteRegion",
                .RootName = "Region",
                .Parameters = parameters,
                .ProcType = Enums.ProcType.DELETE
               }

        RENNONOR.ShowDALHourGlass?.Invoke()
        'procedure can run
        Dim conn As New Framework.Connection
        Dim cmd As SqlClient.SqlCommand
        Dim startTicks As Int64 = Date.Now.Ticks

        Try
          ' A failed open becomes an exception that the general Catch records on the result.
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          ' The command is built only after the connection opens, so on an open failure cmd stays
          ' unassigned; the Finally block never touches it.
          cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(31), .CommandText = result.ProcName}
          cmd.Parameters.AddRange(parameters.ToArray)

          'execute the proc
          cmd.ExecuteNonQuery()

          'finalise the result
          result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
        Catch sqlEx As SqlClient.SqlException
          'finalise the result
          result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
        Catch ex As Exception
          'finalise the result
          result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
        Finally
          'expire cache (donot reload, lazy)
          CacheExpiry.ExpireDeleteRelatedCache()

          'tidy connections
          If Not conn Is Nothing Then conn.CloseConn()
          ' Dispose follows CloseConn on every path, including a failed open.
          conn.Dispose()
        End Try

        ' Returned only after the Finally block has expired the cache and closed the connection.
        Return result
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class
End Namespace
