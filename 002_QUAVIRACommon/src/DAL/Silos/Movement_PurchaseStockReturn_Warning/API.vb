' Runs the usp_ProcessMovement_PurchaseStockReturn_Warning stored procedure with a purchase order
' line, a return quantity and a rotation number, and hands back a ProcResult instead of throwing
' on database errors. Execute builds the parameters, opens a connection with the credentials given
' to the constructor, runs the procedure and records success or the caught error through Finalise.
' While the command runs, Proc_InfoMessage copies each informational message from the server into
' _infoMessage, and that builder is attached to the result afterwards. The busy indicator is shown
' before the database call and hidden on every exit from Execute.
Imports System.Collections.Concurrent
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports System.Text
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Movement_PurchaseStockReturn_Warning
Public Class API
    ' adhoc (Function/Process)
    ' For Stored Procedure

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Movement_PurchaseStockReturn_Warning"

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(c) c.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' Every argument defaults to Nothing and is still added as a parameter, so an omitted value
    ''' reaches the procedure as whatever ParameterHelper.CreateParameter makes of Nothing.
    ''' </summary>
    Public Function Execute(
                Optional ByVal PurchaseOrderLineID As Integer? = Nothing,
                Optional ByVal ReturnQty As Decimal? = Nothing,
                Optional ByVal RotationNo As String = Nothing) As ProcResult
        '
        Dim result As ProcResult

        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing

        ' Update the Last Activity
        QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now


        ' This outer Try has no Catch; it only makes HideDALHourGlass run on every exit, so an
        ' exception while building parameters still reaches the caller.
        Try

            ' Build expected stored procedure parameters list
            parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderLineID",
                                                      Data.SqlDbType.Int,
                                                      Data.ParameterDirection.Input,
                                                      PurchaseOrderLineID))
            parameters.Add(ParameterHelper.CreateParameter("ReturnQty",
                                                      Data.SqlDbType.Decimal,
                                                      Data.ParameterDirection.Input,
                                                      ReturnQty))
            parameters.Add(ParameterHelper.CreateParameter("RotationNo",
                                                      Data.SqlDbType.VarChar,
                                                      Data.ParameterDirection.Input,
                                                      RotationNo))


            result = New ProcResult With {
                .ProcName = "usp_ProcessMovement_PurchaseStockReturn_Warning",
                .RootName = "Movement_PurchaseStockReturn_Warning",
                .Parameters = parameters,
                .ProcType = Enums.ProcType.PROCESS
            }

            ' Start the processing icon
            QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            ' Open the database connection
            Dim conn As Connection = New Connection
            ' Create the stored procedure command
            Dim cmd As New SqlClient.SqlCommand
            ' Taken before the connection is opened, so the start time handed to Finalise covers
            ' connecting as well as executing.
            Dim startTicks As Long = DateTime.Now.Ticks

            ' From here on, errors are caught and recorded in result by Finalise, so callers must
            ' check the returned ProcResult rather than wait for an exception.
            Try
                ' Read all of the external SP's text:* messages
                _infoMessage = New StringBuilder()
                If conn.OpenConn(_appDbCredentials.Server,
                                     _appDbCredentials.Database,
                                     _appDbCredentials.UserName,
                                     _appDbCredentials.Password) = False Then
                    ' A failed open becomes an exception, so the general Catch records
                    ' conn.ConnectionError in the result.
                    Throw New Exception(conn.ConnectionError)
                End If

                ' Build the stored procedure command
                cmd.Connection = conn.Conn
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessMovement_PurchaseStockReturn_Warning)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(parameters.ToArray())

                ' Attached after the connection is open and before execution, so only messages
                ' raised during this call are captured.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                ' Execute the stored procedure  
                cmd.ExecuteNonQuery()

                ' The SqlException and the general Exception go into different argument positions,
                ' so Finalise receives server errors apart from other failures.
                result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

            Catch sqlEx As SqlClient.SqlException
                ' Process (hide) any SQL Server specific errors
                result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
            Finally
                ' Append all of the external SP's text:* messages
                result.Information = _infoMessage
                ' cmd.Connection is only assigned after OpenConn succeeds, so after a failed open
                ' there is no handler to remove and this guard skips the RemoveHandler.
                If cmd.Connection IsNot Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If

                ' Expire any cache related to this process
                CacheExpiry.ExpireProcessRelatedCache()

                ' Close the database connection
                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try

            ' Return the results
            Return result

        Finally

            ' Stop the processing icon
            QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

    Private _infoMessage As StringBuilder
    ''' <summary>
    ''' Each message becomes one line of _infoMessage, in the order the server raised them.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class
End Namespace
