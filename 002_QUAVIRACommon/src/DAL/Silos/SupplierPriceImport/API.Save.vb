' Saves one supplier price import row through the usp_SaveSupplierPriceImport stored procedure and
' reports the outcome as a ProcResult. Save builds five parameters, opens a connection with the
' silo's credentials, runs the procedure, and stores the SupplierPriceID it hands back as
' ReturnValue. Errors while connecting or executing are recorded through Finalise rather than
' thrown. After that work the related valid and invalid import caches are cleared, the connection
' is closed, and the hourglass callback is hidden.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SupplierPriceImport
Partial Public Class API
    Public Function Save(ByVal BatchPrice As Decimal?, ByVal IsValid As Boolean, ByVal SupplierPriceID As Integer?, ByVal ErrorMessage As String, ByVal RowNo As Integer?) As ProcResult
    Dim Parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing

    RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            Parameters.Add(ParameterHelper.CreateParameter("BatchPrice", SqlDbType.Money, ParameterDirection.Input, BatchPrice))
            Parameters.Add(ParameterHelper.CreateParameter("IsValid", SqlDbType.Bit, ParameterDirection.Input, IsValid))
            ' InputOutput so the ID the procedure leaves in this parameter can be read back once
            ' it has run.
            Parameters.Add(ParameterHelper.CreateParameter("SupplierPriceID", SqlDbType.Int, ParameterDirection.InputOutput, SupplierPriceID))
            Parameters.Add(ParameterHelper.CreateParameter("ErrorMessage", SqlDbType.VarChar, ParameterDirection.Input, ErrorMessage))
            Parameters.Add(ParameterHelper.CreateParameter("RowNo", SqlDbType.Int, ParameterDirection.Input, RowNo))

      Dim result As New ProcResult() With {.ProcName = "usp_SaveSupplierPriceImport", .RootName = "SupplierPriceImport", .Parameters = Parameters, .ProcType = Enums.ProcType.SAVE}

      ' Shown here and hidden by the outer Finally, which runs after the connection work and the
      ' cache expiry.
      Call RENNONOR.ShowDALHourGlass?.Invoke()

      Dim conn As New Connection()
      Dim cmd As SqlCommand
      Dim startTicks As Long = DateTime.Now.Ticks
      Try
        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(conn.ConnectionError)
        Else
          cmd = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveSupplierPriceImport), .CommandText = result.ProcName}

          'Add parameters as SqlParameters into the request body
          cmd.Parameters.AddRange(Parameters.ToArray)

          cmd.ExecuteNonQuery()

          ' A missing output ID counts as a failure: this exception is caught below and recorded
          ' through Finalise, so Save still returns a result instead of throwing.
          If cmd.Parameters("@SupplierPriceID").Value Is DBNull.Value Then
            Throw New Exception("No value was returned for SupplierPriceID")
          Else
            result.ReturnValue = DirectCast(cmd.Parameters("@SupplierPriceID").Value, Integer?)
          End If

                    result.Finalise(webUserName, startTicks)
                End If

            Catch ex As SqlClient.SqlException
                result.Finalise(webUserName, startTicks, sqlException:=ex)

            Catch ex As Exception
                'Unhandled exception
                result.Finalise(webUserName, startTicks, exception:=ex)

            Finally
                'Expire related caches
                CacheExpiry.ExpireSaveRelatedCache()

                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If

                conn.Dispose()
            End Try

      ' Callers learn of connection or SQL failures only from this result, since Finalise recorded
      ' them rather than rethrowing.
      Return result
    Finally
      Call RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function
End Class
End Namespace
