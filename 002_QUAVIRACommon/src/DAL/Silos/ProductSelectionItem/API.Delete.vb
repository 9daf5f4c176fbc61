Imports System.Data
Imports System.Data.SqlClient
Imports QUAVIRA.Cache
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers


Namespace DAL.Silos.ProductSelectionItem
Partial Public Class API

        ''' <summary>
        ''' Deletes one selection item through usp_DeleteProductSelectionItem. The row count from
        ''' ExecuteNonQuery is not read, so deleting a row that does not exist still reaches the
        ''' success call to Finalise.
        ''' </summary>
        Public Function Delete(ParentProductID as Int32?, ProductID as Int32?) As ProcResult

            REM =====================================
            REM VARIABLE DEFINITIONS
            REM -------------------------------------
            REM These variables are used throughout
            REM the procedure.
            REM =====================================

            REM =====================================
            REM The collection used to store the SQL
            REM parameters
            REM =====================================
            Dim parameters As New List(Of SqlClient.SqlParameter)

            REM =====================================
            REM The last exception (if any) to
            REM occur.
            REM =====================================
            Dim webUserName As String = Nothing

            REM =====================================
            REM UPDATE THE LAST ACTIVITY INDICATOR
            REM -------------------------------------
            REM This will keep the server from
            REM shutting down and/or recycling
            REM application resources.
            REM =====================================
            RENNONOR.LastActivityDateTime = Date.Now

            ' Only a Finally is attached here, so an exception from CreateParameter or
            ' ShowDALHourGlass reaches the caller, though the hourglass is still hidden.
            Try

                REM =====================================
                REM VALIDATE THE PARAMETERS
                REM -------------------------------------
                REM =====================================

                Dim result As New ProcResult

                parameters.Add(ParameterHelper.CreateParameter("ParentProductID", SqlDbType.Int, ParameterDirection.Input, ParentProductID))
                ' Unlike Save, ProductID is input only, because nothing is read back from the
                ' procedure.
                parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))

                REM =====================================
                REM CREATE THE PROCRESULT
                REM =====================================
                result.ProcName = "usp_DeleteProductSelectionItem"
                result.RootName = "ProductSelectionItem"
                result.Parameters = parameters
                result.ProcType = ProcType.DELETE

                REM =====================================
                REM CALL THE STORED PROC
                REM -------------------------------------
                REM If there is an SQL exception, the
                REM ProcResult will handle it.
                REM =====================================

                REM =====================================
                REM UPDATE THE HOUR GLASS
                REM -------------------------------------
                REM Displays the 'working' hourglass
                REM =====================================
                RENNONOR.ShowDALHourGlass?.Invoke()

                REM =====================================
                REM EXECUTE THE STORED PROCEDURE
                REM -------------------------------------
                REM =====================================
                Dim conn As New Connection

                REM =====================================
                REM DEFINE SQL COMMAND
                REM =====================================
                Dim cmd As SqlClient.SqlCommand
                ' Taken before the connection opens, so the elapsed time given to Finalise
                ' includes connecting.
                Dim startTicks As Int64 = Date.Now.Ticks

                ' Its Finally expires the delete-related cache whether or not the delete
                ' succeeded, so a failed delete also forces the next Get to reload.
                Try

                    REM =====================================
                    REM OPEN THE DATABASE CONNECTION
                    REM =====================================
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A failed open becomes a general Exception carrying ConnectionError,
                        ' recorded by the second Catch as a server error.
                        Throw New Exception(conn.ConnectionError)
                    End If

                    REM =====================================
                    REM CREATE THE COMMAND
                    REM =====================================

                    cmd = New SqlClient.SqlCommand() With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(23),
                        .CommandText = result.ProcName
                    }

                    REM =====================================
                    REM ADD THE PARAMETERS
                    REM =====================================

                    cmd.Parameters.AddRange(parameters.ToArray)

                    REM =====================================
                    REM EXECUTE PROCEDURE
                    REM =====================================

                    cmd.ExecuteNonQuery()

                    ' Reached only when ExecuteNonQuery raised nothing; no result from the
                    ' procedure is checked.
                    result.Finalise(webUserName, startTicks)

                Catch sqlEx As SqlException
                    REM =====================================
                    REM FINALISE THIS PROCESS
                    REM -------------------------------------
                    REM With a sql exception error
                    REM =====================================

                    result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx)

                Catch ex As Exception
                    REM =====================================
                    REM FINALISE THIS PROCESS
                    REM -------------------------------------
                    REM With a server error
                    REM =====================================

                    result.Finalise(webUserName, startTicks, Nothing, ex)

                Finally

                    REM =====================================
                    REM EXPIRE THE CACHE RELATED TO THIS DELETE
                    REM =====================================
                    CacheExpiry.ExpireDeleteRelatedCache()

                    REM =====================================
                    REM CLOSE THE DATABASE CONNECTION
                    REM =====================================
                    If Not conn Is Nothing Then conn.CloseConn()
                    ' The connection closes after the cache expiry, on success and failure alike.
                    conn.Dispose()

                End Try

                Return result

            REM =====================================
            REM REMOVE THE HOUR GLASS AFTER THE DELETE
            REM =====================================
            Finally
                ' Hides the hourglass on every exit, including an exception thrown before the
                ' inner Try.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function
        
End Class
End Namespace
