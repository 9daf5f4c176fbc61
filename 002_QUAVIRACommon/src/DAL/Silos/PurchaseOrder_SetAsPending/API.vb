Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Constants.Enums

Namespace DAL.Silos.PurchaseOrder_SetAsPending
    ''' <summary>
    ''' Runs the set-as-pending procedure. It caches no rows of its own, but every run expires
    ''' process-related cached data.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Replaced on each Execute and filled by Proc_InfoMessage while the procedure runs.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "PurchaseOrder_SetAsPending"

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).ToList.Any()
            End Get
        End Property

        ''' <summary>
        ''' Exceptions from opening the connection or running the procedure are caught and passed to
        ''' Finalise, not rethrown.
        ''' </summary>
        Public Function Execute(Optional ByVal PurchaseOrderID As Integer? = Nothing) As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            Dim result As ProcResult

            RENNONOR.LastActivityDateTime = Date.Now()
            Try

                ' Add any parameters produced by the Stored Proc Tool
                parameters.Add(CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))

                ' Create the return object and add the parameters
                result = New ProcResult With {.ProcName = "usp_ProcessPurchaseOrder_SetAsPending", .RootName = "PurchaseOrder_SetAsPending", .Parameters = parameters, .ProcType = ProcType.PROCESS}

                ' Code to handle a lengthy process
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' Create the database connection
                Dim conn As New Framework.Connection
                ' Created before the Try so that the Finally block can inspect its Connection.
                Dim cmd As New SqlCommand
                Dim startTicks As Long = Date.Now.Ticks
                Try

                    _infoMessage = New Text.StringBuilder
                    ' Open the database connection using the specified server/database
                    ' and with default SQL security
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    With cmd

                        ' Set up the command object used to run the stored procedure
                        .Connection = conn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessPurchaseOrder_SetAsPending)

                        ' Set up the stored procedure name
                        .CommandText = result.ProcName

                        ' Add the parameters produced by the Stored Proc Tool
                        .Parameters.AddRange(parameters.ToArray)

                        ' Execute the stored proc
                        ' Attached before ExecuteNonQuery so that PRINT and low-severity messages
                        ' raised during the call are collected.
                        AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage
                        .ExecuteNonQuery()
                    End With

                    ' Process done
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch sqlEx As System.Data.SqlClient.SqlException
                    ' SQL errors
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    ' Other errors
                    result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

                Finally
                    ' Pass back any info messages from the server
                    result.Information = _infoMessage
                    ' Connection is still Nothing if opening failed before it was assigned.
                    ' Detaching stops later messages on that connection from reaching this
                    ' instance.
                    If cmd.Connection IsNot Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Runs after both success and failure, so related cached data is expired even
                    ' when the procedure failed part way through.
                    CacheExpiry.ExpireProcessRelatedCache()

                    ' Always close the DB connection if it's open
                    If conn IsNot Nothing Then conn.CloseConn()
                    ' Always get rid of the Connection object
                    conn.Dispose()
                End Try
                ' End of Processing the Db Query

                Return result
            Finally

                ' Always restore the cursor
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function
        ''' <summary>
        ''' Adds one line per server message, in the order the messages arrive.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As System.Data.SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class
End Namespace
