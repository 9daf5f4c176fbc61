' Writes and removes single purchase order lines through stored procedures, opening a new
' connection on each call with the credentials the API was built with. Save and Delete follow the
' same path: stamp the last-activity time, build the parameters, record the procedure details on a
' ProcResult, call the show-hourglass callback, run the procedure, then finalise the result with
' its start time and any error. Errors raised once the connection step begins are not rethrown;
' they go to Finalise, so callers must inspect the returned ProcResult. From that point on, the
' related cache is expired and the connection is closed whatever the outcome, and the
' hide-hourglass callback always runs.
Namespace DAL.Silos.PurchaseOrderLine

Partial Public Class API

#Region " Stored Procedure Methods "

    ''' <summary> Save Purchase Order Line </summary>
    ''' <remarks>
    ''' </remarks>
    Public Function Save(
        BatchPrice As Decimal?,
        BatchSize As Integer?,
        DeliveryLocationID As Integer?,
        DeliveryRotationNo As String,
        ItemQty As Decimal?,
        Notes As String,
        ProductID As Integer?,
        PurchaseOrderID As Integer?,
        PurchaseOrderLineID As Integer?,
        StockTypeID As Integer?,
        SupplierQuoteID As Integer?
    ) As Framework.ProcResult

        ' define procedure
        Dim result As New Framework.ProcResult
        ' Kept in a local so that the same list is both attached to the result and added to the
        ' command.
        Dim parameters As New List(Of SqlClient.SqlParameter)
        ' No user name is set here; Finalise receives Nothing.
        Dim webUserName As String = Nothing

        ' The time is stamped before any work, so even a call that fails counts as activity.
        QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' create parameters
            parameters.Add(Helpers.ParameterHelper.CreateParameter("BatchPrice", SqlDbType.Money, ParameterDirection.Input, BatchPrice))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("BatchSize", SqlDbType.Int, ParameterDirection.Input, BatchSize))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("DeliveryLocationID", SqlDbType.Int, ParameterDirection.Input, DeliveryLocationID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("DeliveryRotationNo", SqlDbType.VarChar, ParameterDirection.Input, DeliveryRotationNo))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("ItemQty", SqlDbType.Decimal, ParameterDirection.Input, ItemQty))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
            ' InputOutput: the caller's ID, which may be Nothing, goes in. The value the procedure
            ' writes back is read after execution and becomes the result's ReturnValue.
            parameters.Add(Helpers.ParameterHelper.CreateParameter("PurchaseOrderLineID", SqlDbType.Int, ParameterDirection.InputOutput, PurchaseOrderLineID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("StockTypeID", SqlDbType.Int, ParameterDirection.Input, StockTypeID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("SupplierQuoteID", SqlDbType.Int, ParameterDirection.Input, SupplierQuoteID))

            ' set procedure attributes
            result.ProcName = "usp_SavePurchaseOrderLine"
            ' These attributes are set before the connection opens, so the result carries them
            ' whatever happens afterwards.
            result.ProcType = Constants.Enums.ProcType.SAVE
            result.Parameters = parameters
            result.RootName = "PurchaseOrderLine"

            ' show hour glass
            QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            ' define infrastructure
            Dim conn As New Framework.Connection
            Dim cmd As SqlClient.SqlCommand
            ' Passed to Finalise, so the recorded duration includes the time spent opening the
            ' connection.
            Dim startTicks As Long = DateTime.Now.Ticks

            Try

                ' open database connection
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                ' create stored procedure command
                cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(318), .CommandText = result.ProcName}

                ' add parameters
                cmd.Parameters.AddRange(parameters.ToArray)

                ' execute procedure
                cmd.ExecuteNonQuery()

                ' get ident
                If cmd.Parameters("@PurchaseOrderLineID").Value Is DBNull.Value Then Throw New Exception("No value was returned for PurchaseOrderLineID")
                result.ReturnValue = cmd.Parameters("@PurchaseOrderLineID").Value

                ' finalise dal
                result.Finalise(webUserName, startTicks)

            Catch sqlEx As SqlClient.SqlException
                ' finalise dal
                result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)
            Catch ex As Exception
                ' finalise dal
                result.Finalise(webUserName, startTicks, Nothing, ex)
            Finally
                ' Runs whether or not the procedure succeeded, so cached reads are expired even
                ' after a write that failed part way.
                CacheExpiry.ExpireSaveRelatedCache()
                ' close connection
                If Not conn Is Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            ' The return sits inside the outer Try, so the hide-hourglass callback in its Finally
            ' still runs after the result is ready.
            Return result

        Finally

            ' hide hour glass
            QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

    ''' <summary> Delete Purchase Order Line </summary>
    ''' <remarks>
    ''' </remarks>
    Public Function Delete(
        PurchaseOrderLineID As Integer?
    ) As Framework.ProcResult

        ' define procedure
        Dim result As New Framework.ProcResult
        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing

        QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            ' create parameters
            parameters.Add(Helpers.ParameterHelper.CreateParameter("PurchaseOrderLineID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderLineID))

            ' set procedure attributes
            result.ProcName = "usp_DeletePurchaseOrderLine"
            result.ProcType = Constants.Enums.ProcType.DELETE
            result.Parameters = parameters
            result.RootName = "PurchaseOrderLine"

            ' show hour glass
            QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            ' define infrastructure
            Dim conn As New Framework.Connection
            Dim cmd As SqlClient.SqlCommand
            Dim startTicks As Long = DateTime.Now.Ticks

            Try

                ' open database connection
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                ' create stored procedure command
                cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(30), .CommandText = result.ProcName}

                ' add parameters
                cmd.Parameters.AddRange(parameters.ToArray)

                ' execute procedure
                cmd.ExecuteNonQuery()

                ' finalise dal
                result.Finalise(webUserName, startTicks)

            Catch sqlEx As SqlClient.SqlException
                ' finalise dal
                result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)
            Catch ex As Exception
                ' finalise dal
                result.Finalise(webUserName, startTicks, Nothing, ex)
            Finally
                ' Expires the delete-related cache rather than the save-related cache used by
                ' Save, again whether or not the delete succeeded.
                CacheExpiry.ExpireDeleteRelatedCache()
                ' close connection
                If Not conn Is Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            ' As in Save, the return sits inside the outer Try, so the hourglass is hidden after
            ' the result is built.
            Return result

        Finally

            ' hide hour glass
            QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

#End Region

End Class

End Namespace
