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
        ''' Saves one selection item through usp_SaveProductSelectionItem and returns a ProcResult
        ''' whose ReturnValue is the ProductID the procedure sends back. Failures during the call
        ''' are recorded by Finalise, not thrown.
        ''' </summary>
        Public Function Save(ParentProductID as Int32?, ProductID as Int32?, Quantity as Int32?) As ProcResult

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
                ' InputOutput lets the procedure write ProductID back; it is read after
                ' ExecuteNonQuery.
                parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.InputOutput, ProductID))
                parameters.Add(ParameterHelper.CreateParameter("Quantity", SqlDbType.Int, ParameterDirection.Input, Quantity))

                REM =====================================
                REM CREATE THE PROCRESULT
                REM =====================================
                result.ProcName = "usp_SaveProductSelectionItem"
                result.RootName = "ProductSelectionItem"
                result.Parameters = parameters
                result.ProcType = ProcType.SAVE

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

                ' Its Finally expires the save-related cache whether or not the save succeeded, so
                ' a failed save also forces the next Get to reload.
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
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveProductSelectionItem),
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

                    REM =====================================
                    REM HANDLE UNIQUE IDENTIFIED OUTPUT PARAMETERS
                    REM -------------------------------------
                    REM Update the return value with the
                    REM the unique identifier
                    REM =====================================

                    If cmd.Parameters("@ProductID").Value Is DBNull.Value Then
                        ' A null output counts as a failure. The general Catch records it and
                        ' ReturnValue is not assigned.
                        Throw New Exception("No value was returned for ProductID")
                    End If

                    ' Read by the name @ProductID. If cmd.Parameters holds no parameter under that
                    ' name, the lookup throws and the general Catch records it.
                    result.ReturnValue = cmd.Parameters("@ProductID").Value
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
                    REM EXPIRE THE CACHE RELATED TO THIS SAVE
                    REM =====================================
                    CacheExpiry.ExpireSaveRelatedCache()

                    REM =====================================
                    REM CLOSE THE DATABASE CONNECTION
                    REM =====================================
                    If Not conn Is Nothing Then conn.CloseConn()
                    ' The connection closes after the cache expiry, on success and failure alike.
                    conn.Dispose()

                End Try

                Return result

            REM =====================================
            REM REMOVE THE HOUR GLASS AFTER THE SAVE
            REM =====================================
            Finally
                ' Hides the hourglass on every exit, including an exception thrown before the
                ' inner Try.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

End Class
End Namespace
