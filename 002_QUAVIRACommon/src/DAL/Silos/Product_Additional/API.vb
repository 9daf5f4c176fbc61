' Saves additional product attributes through the stored procedure usp_SaveProduct_Additional,
' using database credentials supplied at construction. Save builds seven typed parameters and runs
' the procedure on a new connection. It reads the ProductID written back by the procedure into a
' ProcResult and records success or the caught error through Finalise. Whatever the outcome,
' save-related cache is expired and the connection closed. CacheItemList and CacheExists keep a
' concurrent collection of cache entries that can be looked up by CacheItemID.
Option Strict On
Option Explicit On

Namespace DAL.Silos.Product_Additional
Public Class API

    ''' <summary>
    ''' Held for the object's lifetime and read on every Save to open the connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials

    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of QUAVIRA.Common.DAL.Framework.CacheItem)
    Friend Property CacheName As String = "Product_Additional"
    ''' <summary>
    ''' Linear scan of CacheItemList; returns False when the list is empty or no entry has that
    ''' CacheItemID.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Errors raised while the procedure runs come back inside the ProcResult rather than as
    ''' exceptions. ProductID goes in as InputOutput, so even a Nothing input yields the ID the
    ''' procedure writes back.
    ''' </summary>
    Public Function Save(AllowSplitCaseTransfer As System.Boolean,BarCodeCaseNo As System.String,BarCodeNo As System.String,DeliveryLeadTimeDays As System.Nullable(Of System.Int32),ProductID As System.Nullable(Of System.Int32),ProductURL As System.String,CanBeBottled As System.Boolean) As QUAVIRA.Common.DAL.Framework.ProcResult
        Dim parameters As New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
        Dim webUserName As System.String = Nothing
        ' Set before any work, so activity is recorded even when the save later fails.
        QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = System.DateTime.Now
        ' The outer Try only guarantees HideDALHourGlass; an exception while building parameters
        ' is not caught here and reaches the caller.
        Try

            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("AllowSplitCaseTransfer", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, AllowSplitCaseTransfer))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("BarCodeCaseNo", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, BarCodeCaseNo))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("BarCodeNo", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, BarCodeNo))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("DeliveryLeadTimeDays", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, DeliveryLeadTimeDays))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProductID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.InputOutput, ProductID))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("ProductURL", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, ProductURL))
            parameters.Add(QUAVIRA.Common.DAL.Helpers.ParameterHelper.CreateParameter("CanBeBottled", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, CanBeBottled))

            ' SAVE type and root name travel with the result so that Finalise and later consumers
            ' can identify the call.
            Dim result As New QUAVIRA.Common.DAL.Framework.ProcResult With {.ProcName = "usp_SaveProduct_Additional", .RootName = "Product_Additional", .Parameters = parameters, .ProcType = QUAVIRA.Common.DAL.Constants.Enums.ProcType.SAVE}

            ' The null-conditional call skips the callback when no handler is assigned.
            QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New QUAVIRA.Common.DAL.Framework.Connection
            Dim cmd As System.Data.SqlClient.SqlCommand
            ' Captured before the connection opens, so the timing passed to Finalise includes
            ' connect time.
            Dim startTicks As Long = System.DateTime.Now.Ticks
            Try
                ' A failed open becomes an ordinary exception carrying ConnectionError, and the
                ' general Catch below finalises it.
                If Not (conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then
                    Throw New System.Exception(conn.ConnectionError)
                End If
                ' The timeout is looked up per procedure rather than fixed.
                cmd = New System.Data.SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = System.Data.CommandType.StoredProcedure, .CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProduct_Additional), .CommandText = result.ProcName}
                cmd.Parameters.AddRange(parameters.ToArray)
                cmd.ExecuteNonQuery()
                ' The DBNull check comes before the cast; a missing ID is then finalised as a
                ' general error.
                If cmd.Parameters("@ProductID").Value Is DBNull.Value Then Throw New System.Exception("No value was returned for ProductID")
                result.ReturnValue = DirectCast(cmd.Parameters("@ProductID").Value, Integer?)
                result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
            Catch sqlEx As System.Data.SqlClient.SqlException
                result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
            Catch ex As System.Exception
                result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
            Finally
                ' Runs on success and failure alike, so cached data is expired even when nothing
                ' was saved.
                CacheExpiry.ExpireSaveRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            Return result
        Finally
            QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
