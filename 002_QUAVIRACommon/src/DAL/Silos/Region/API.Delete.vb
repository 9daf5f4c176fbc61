Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos.Region

Namespace DAL.Silos.Region

  Partial Public Class API

    ''' <summary>
    ''' Deletes one region by id through usp_DeleteRegion. The result carries timing and errors but
    ''' no return value.
    ''' </summary>
    Public Function Delete(ByVal RegionID As Nullable(Of Int32)) _
                        As Framework.ProcResult
      'setup the process
      Dim result As Framework.ProcResult
      Dim sqlParameters As New List(Of SqlClient.SqlParameter)
      Dim webUserName As String = Nothing

      ' The activity time is stamped before any work starts, so failed deletes also count as
      ' activity.
      RENNONOR.LastActivityDateTime = Date.Now

      Try
        'setup parameters
        sqlParameters.Add(ParameterHelper.CreateParameter("RegionID", SqlDbType.Int, ParameterDirection.Input, RegionID))

        'load procResult
        result = New Framework.ProcResult With
               {
                .ProcName = "usp_DeleteRegion",
                .RootName = "Region",
                .Parameters = sqlParameters,
                .ProcType = Enums.ProcType.DELETE
               }

        ' The outer Finally hides the indicator even if building the command or opening the
        ' connection fails.
        RENNONOR.ShowDALHourGlass?.Invoke()
        'procedure can run
        Dim cnnDB As New Framework.Connection
        Dim cmdDB As SqlClient.SqlCommand
        Dim startTicks As Int64 = Date.Now.Ticks

        Try
          ' OpenConn signals failure through its return value, so the error is rethrown here and
          ' recorded in the result by the generic Catch.
          If Not cnnDB.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(cnnDB.ConnectionError)
          End If

          cmdDB = New SqlClient.SqlCommand With {.Connection = cnnDB.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(31), .CommandText = result.ProcName}
          cmdDB.Parameters.AddRange(sqlParameters.ToArray)

          'execute the proc
          cmdDB.ExecuteNonQuery()

          'finalise the result
          result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
        Catch sqlX As SqlClient.SqlException
          'finalise the result
          result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlX, False)
        Catch ex As Exception
          'finalise the result
          result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
        Finally
          'expire cache (donot reload, lazy)
          CacheExpiry.ExpireDeleteRelatedCache()

          'tidy connections
          If Not cnnDB Is Nothing Then cnnDB.CloseConn()
          cnnDB.Dispose()
        End Try

        ' Failures are carried in the result, not thrown, and the cache-expiry call in Finally
        ' runs whether or not the delete succeeded.
        Return result
      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class
End Namespace
