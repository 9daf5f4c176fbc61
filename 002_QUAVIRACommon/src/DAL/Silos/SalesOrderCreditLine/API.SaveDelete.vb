' Save and Delete write one SalesOrderCreditLine record through a stored procedure. Each builds
' its SqlParameters, wraps them in a ProcResult, opens a Connection with the stored credentials
' and calls ExecuteNonQuery. It then records success or the caught exception with Finalise, so
' errors inside the inner Try come back in the ProcResult rather than being thrown. Exceptions
' raised while building parameters sit outside that Try and do reach the caller. In both methods
' the matching CacheExpiry call runs in Finally, whether or not the procedure succeeded. Save
' returns the record ID from an InputOutput parameter, while Delete sets no ReturnValue.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SalesOrderCreditLine

Partial Public Class API

#Region " Save "

  Public Function Save(
        CreditItemPrice As Decimal?,
        CreditItemQty As Decimal?,
        CreditLinePriceExcVAT As Decimal?,
        CreditLinePriceIncVAT As Decimal?,
        CreditLinePriceVAT As Decimal?,
        CreditTypeID As Integer?,
        Notes As String,
        PrivateNotes As String,
        ProductID As Integer?,
        RotationNo As String,
        SalesOrderCreditLineID As Integer?,
        SalesOrderID As Integer?,
        SalesOrderLineID As Integer?) As ProcResult

    Dim parameters As New List(Of SqlClient.SqlParameter)
    Dim webUserName As String = Nothing

    RENNONOR.LastActivityDateTime = Date.Now

    Try
      ' The parameter names and SQL types here must match what usp_SaveSalesOrderCreditLine
      ' declares.
      parameters.Add(Helpers.ParameterHelper.CreateParameter("CreditItemPrice", SqlDbType.Money, ParameterDirection.Input, CreditItemPrice))
      parameters.Add(Helpers.ParameterHelper.CreateParameter("CreditItemQty", SqlDbType.Decimal, ParameterDirection.Input, CreditItemQty))
      parameters.Add(Helpers.ParameterHelper.CreateParameter("CreditLinePriceExcVAT", SqlDbType.Money, ParameterDirection.Input, CreditLinePriceExcVAT))
      parameters.Add(Helpers.ParameterHelper.CreateParameter("CreditLinePriceIncVAT", SqlDbType.Money, ParameterDirection.Input, CreditLinePriceIncVAT))
      parameters.Add(Helpers.ParameterHelper.CreateParameter("CreditLinePriceVAT", SqlDbType.Money, ParameterDirection.Input, CreditLinePriceVAT))
      parameters.Add(Helpers.ParameterHelper.CreateParameter("CreditTypeID", SqlDbType.Int, ParameterDirection.Input, CreditTypeID))
      parameters.Add(Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
      parameters.Add(Helpers.ParameterHelper.CreateParameter("PrivateNotes", SqlDbType.VarChar, ParameterDirection.Input, PrivateNotes))
      parameters.Add(Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
      parameters.Add(Helpers.ParameterHelper.CreateParameter("RotationNo", SqlDbType.VarChar, ParameterDirection.Input, RotationNo))
      ' This is the only parameter read back after execution; the procedure's value replaces the
      ' one passed in and becomes ReturnValue.
      parameters.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderCreditLineID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderCreditLineID))
      parameters.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
      parameters.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))

      Dim procResult As New ProcResult With {
        .ProcName = "usp_SaveSalesOrderCreditLine",
        .RootName = "SalesOrderCreditLine",
        .Parameters = parameters,
        .ProcType = Constants.Enums.ProcType.SAVE
      }

      ' The hourglass is shown outside the inner Try, and the outer Finally hides it.
      RENNONOR.ShowDALHourGlass?.Invoke()

      Dim conn As New Connection
      Dim cmd As SqlClient.SqlCommand
      Dim startTicks = Date.Now.Ticks

      Try

        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

        cmd = New SqlClient.SqlCommand With {
          .Connection = conn.Conn,
          .CommandType = CommandType.StoredProcedure,
          .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(327),
          .CommandText = procResult.ProcName
        }
        cmd.Parameters.AddRange(parameters.ToArray)

        ' Output parameter values are only filled in once execution completes, so the read below
        ' must come after this call.
        cmd.ExecuteNonQuery()

        ' A null ID is treated as a failure. It goes through the general Exception handler, so the
        ' caller gets a failed ProcResult, not a thrown error.
        If cmd.Parameters("@SalesOrderCreditLineID").Value Is DBNull.Value Then Throw New Exception("No value was returned for SalesOrderCreditLineID")
        procResult.ReturnValue = cmd.Parameters("@SalesOrderCreditLineID").Value

        procResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, Nothing)

      Catch sqlEx As SqlClient.SqlException
        procResult.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, Nothing)

      Catch ex As Exception
        procResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, Nothing)

      Finally
        ' Expiry runs before the connection closes and also after failures, including the null-ID
        ' case.
        CacheExpiry.ExpireSaveRelatedCache()
        If conn IsNot Nothing Then conn.CloseConn()
        conn.Dispose()
      End Try

      ' This is reached on success and on every failure caught above.
      Return procResult

    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

#End Region

#Region " Delete "

  ''' <summary>
  ''' Delete takes only the record ID, passed as a plain input parameter.
  ''' </summary>
  Public Function Delete(
        SalesOrderCreditLineID As Integer?) As ProcResult

    Dim parameters As New List(Of SqlClient.SqlParameter)
    Dim webUserName As String = Nothing

    RENNONOR.LastActivityDateTime = Date.Now

    Try

      parameters.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderCreditLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderCreditLineID))

      Dim procResult As New ProcResult With {
        .ProcName = "usp_DeleteSalesOrderCreditLine",
        .RootName = "SalesOrderCreditLine",
        .Parameters = parameters,
        .ProcType = Constants.Enums.ProcType.DELETE
      }

      RENNONOR.ShowDALHourGlass?.Invoke()

      Dim conn As New Connection
      Dim cmd As SqlClient.SqlCommand
      Dim startTicks = Date.Now.Ticks

      Try

        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

        cmd = New SqlClient.SqlCommand With {
          .Connection = conn.Conn,
          .CommandType = CommandType.StoredProcedure,
          .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(33),
          .CommandText = procResult.ProcName
        }
        cmd.Parameters.AddRange(parameters.ToArray)

        ' Neither the affected row count nor any output is checked; only an exception marks the
        ' delete as failed.
        cmd.ExecuteNonQuery()

        procResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, Nothing)

      Catch sqlEx As SqlClient.SqlException
        procResult.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, Nothing)

      Catch ex As Exception
        procResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, Nothing)

      Finally
        ' This expires the delete-related cache even when the delete failed.
        CacheExpiry.ExpireDeleteRelatedCache()
        If conn IsNot Nothing Then conn.CloseConn()
        conn.Dispose()
      End Try

      Return procResult

    Finally
      ' This hides the hourglass shown above, on every exit path of Delete.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

#End Region

End Class

End Namespace
