' Saves one gift voucher sales order line by running usp_SaveSalesOrderLine_GiftVoucher, and
' returns a ProcResult holding the line ID the procedure hands back. Each call opens its own
' connection from the credentials given to the constructor. Connection, SQL and missing-ID
' failures are recorded on the ProcResult through Finalise instead of being thrown. Once the
' command stage starts, save-related caches are expired and the connection is closed, whether the
' save succeeded or not.
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SalesOrderLine_GiftVoucher
Public Class API
  ''' <summary>
  ''' The server, database, user name and password stored here open a fresh connection on every Save
  ''' call.
  ''' </summary>
  Private ReadOnly _appDbCredentials As Common.DAL.Framework.AppDBCredentials
  ''' <summary>
  ''' Per-instance list that the default property searches; the constructor starts it empty.
  ''' </summary>
  Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of Common.DAL.Framework.CacheItem)
  Friend Property CacheName As String

  ''' <summary>
  ''' Default property, so api(id) runs this check. True when at least one cached item has this ID,
  ''' so a duplicated ID also gives True.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
    End Get
  End Property

  Sub New(appDbCredentials As Common.DAL.Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
    CacheItemList = New System.Collections.Concurrent.BlockingCollection(Of Common.DAL.Framework.CacheItem)
    CacheName = "SalesOrderLine_GiftVoucher"
  End Sub


  ''' <summary>
  ''' Exceptions raised while building parameters are not caught here and leave the function.
  ''' Callers inspect the returned ProcResult for errors and read ReturnValue for the saved line's
  ''' ID.
  ''' </summary>
  Public Function Save(ItemPrice As System.Nullable(Of Decimal), Notes As String, SalesOrderID As System.Nullable(Of Int32), SalesOrderLineID As System.Nullable(Of Int32), WooCommerceVoucherNo As String) As Framework.ProcResult
    Dim parameters As New List(Of SqlClient.SqlParameter)
    Dim webUserName As String = Nothing

    ' Stamped before any work, so a failed save still updates the activity time.
    RENNONOR.LastActivityDateTime = DateTime.Now
    Try
      parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ItemPrice", SqlDbType.Money, ParameterDirection.Input, ItemPrice))
      parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
      parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
      ' Sent in and read back after execution; the value the procedure writes here becomes the
      ' result's ReturnValue.
      parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderLineID))
      parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("WooCommerceVoucherNo", SqlDbType.VarChar, ParameterDirection.Input, WooCommerceVoucherNo))
      Dim ProcResult As New Framework.ProcResult() With {.ProcName = "usp_SaveSalesOrderLine_GiftVoucher", .RootName = "SalesOrderLine_GiftVoucher", .Parameters = parameters, .ProcType = Common.DAL.Constants.Enums.ProcType.SAVE}
      ' The ?. call does nothing when no handler is set. It is paired with HideDALHourGlass in the
      ' outer Finally, so the indicator is hidden even if an exception escapes.
      RENNONOR.ShowDALHourGlass?.Invoke()
      Dim Connection As New Framework.Connection
      Dim cmd As SqlClient.SqlCommand
      ' Taken before the connection opens, so the timing passed to Finalise includes connecting.
      Dim startTicks As Long = DateTime.Now.Ticks
      Try
        ' A False result becomes an exception carrying ConnectionError, which the general Catch
        ' records on the result.
        If Not Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Connection.ConnectionError)
        cmd = New SqlClient.SqlCommand With {.Connection = Connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveSalesOrderLine_GiftVoucher), .CommandText = ProcResult.ProcName}
        cmd.Parameters.AddRange(parameters.ToArray)
        Call cmd.ExecuteNonQuery()
        ' A null output is treated as a failure rather than being returned as a null ReturnValue.
        If cmd.Parameters("@SalesOrderLineID").Value Is DBNull.Value Then Throw New Exception("No value was returned for SalesOrderLineID")
        ProcResult.ReturnValue = CType(cmd.Parameters("@SalesOrderLineID").Value, System.Nullable(Of Int32))
        Call ProcResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
      Catch sqlEx As SqlClient.SqlException
        ' SQL errors go in a different Finalise argument from other exceptions, so the result can
        ' tell the two apart.
        Call ProcResult.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
      Catch ex As Exception
        Call ProcResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
      Finally
        ' Runs on success and on failure, so a partial or failed save still clears the related
        ' caches.
        Call CacheExpiry.ExpireSaveRelatedCache()
        If Connection IsNot Nothing Then Connection.CloseConn()
        Connection.Dispose()
      End Try
      Return ProcResult
    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

End Class
End Namespace
