' Saves a region through a stored procedure and returns the ID the procedure reports. The five
' arguments become parameters, with RegionID both sent and read back. After execution, a null ID
' is turned into a failure, and a real one is stored as the result's ReturnValue. Errors are
' recorded on the ProcResult rather than thrown. The cache expiry hook and connection cleanup
' always run, as in Delete.
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos.Region

Namespace DAL.Silos.Region

  Partial Public Class API

    ''' <summary>
    ''' The call counts as a success only if the procedure leaves a non-null RegionID in the output
    ''' parameter.
    ''' </summary>
    Public Function Save(ByVal ParentRegionID As Nullable(Of Int32), _
                         ByVal RegionCode As String, _
                         ByVal RegionID As Nullable(Of Int32), _
                         ByVal RegionName As String, _
                         ByVal RegionTypeID As Nullable(Of Int32)) _
                       As Framework.ProcResult
      'setup the process
      Dim result As Framework.ProcResult
      Dim parameters As New List(Of SqlClient.SqlParameter)
      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try
        'setup parameters
        parameters.Add(ParameterHelper.CreateParameter("ParentRegionID", SqlDbType.Int, ParameterDirection.Input, ParentRegionID))
        parameters.Add(ParameterHelper.CreateParameter("RegionCode", SqlDbType.VarChar, ParameterDirection.Input, RegionCode))
        ' InputOutput lets the value the procedure sets be read back from this parameter after
        ' ExecuteNonQuery.
        parameters.Add(ParameterHelper.CreateParameter("RegionID", SqlDbType.Int, ParameterDirection.InputOutput, RegionID))
        parameters.Add(ParameterHelper.CreateParameter("RegionName", SqlDbType.VarChar, ParameterDirection.Input, RegionName))
        parameters.Add(ParameterHelper.CreateParameter("RegionTypeID", SqlDbType.Int, ParameterDirection.Input, RegionTypeID))

        'load procResult
        result = New Framework.ProcResult With
               {
                .ProcName = "usp_SaveRegion",
                .RootName = "Region",
                .Parameters = parameters,
                .ProcType = Enums.ProcType.SAVE
               }

        RENNONOR.ShowDALHourGlass?.Invoke()
        'procedure can run
        Dim conn As New Framework.Connection
        Dim cmd As SqlClient.SqlCommand
        Dim startTicks As Int64 = Date.Now.Ticks

        Try
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          ' As in Delete, cmd is assigned only once the connection is open.
          cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(319), .CommandText = result.ProcName}
          cmd.Parameters.AddRange(parameters.ToArray)

          'execute the proc
          cmd.ExecuteNonQuery()

          ' A DBNull output is thrown as an exception and caught below, so the result is marked
          ' failed instead of carrying an empty ID; the lookup uses the @-prefixed name, and a
          ' missing name would also throw and be recorded.
          If cmd.Parameters("@RegionID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for RegionID")
          Else
            ' The boxed Int32 from the parameter unboxes straight into Nullable(Of Int32); for
            ' example, an output of 42 gives ReturnValue 42.
            result.ReturnValue = DirectCast(cmd.Parameters("@RegionID").Value, Nullable(Of Int32))
          End If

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
          CacheExpiry.ExpireSaveRelatedCache()

          'tidy connections
          If Not conn Is Nothing Then conn.CloseConn()
          ' Runs whether execution or the ID check failed.
          conn.Dispose()
        End Try

        Return result
      Finally
        ' Runs on every exit path, including when building the parameters throws.
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class
End Namespace
