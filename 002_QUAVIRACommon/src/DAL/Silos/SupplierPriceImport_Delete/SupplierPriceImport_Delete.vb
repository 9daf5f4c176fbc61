' Runs a stored procedure that processes a supplier price import with no parameters, gathering the
' informational messages the server sends while it runs. Execute opens a connection, attaches
' Proc_InfoMessage to it, runs the procedure and finalises a ProcResult with its timing and any
' error. Its Finally block copies the gathered messages onto the result, detaches the handler,
' empties the cache lists of two import silos through CacheExpiry and closes the connection. The
' hourglass callbacks wrap the whole call.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports System.Data.SqlClient.SqlConnection

Namespace DAL.Silos.SupplierPriceImport_Delete

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Replaced at the start of each Execute and then filled by Proc_InfoMessage while the
        ''' procedure runs.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SupplierPriceImport_Delete"

        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Process Supplier Price Import, passing all Products for a Supplier and any products not in this file will be deleted </summary>
        ''' <remarks></remarks>
        Public Function Execute() As ProcResult

            Dim result As ProcResult, parameters As New List(Of SqlClient.SqlParameter), webUserName As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                result = New ProcResult() With {.ProcName = "usp_ProcessSupplierPriceImport_Delete" _
                                                 , .RootName = "SupplierPriceImport_Delete" _
                                                 , .Parameters = parameters _
                                                 , .ProcType = Enums.ProcType.PROCESS _
                                                 }

                If RENNONOR.ShowDALHourGlass IsNot Nothing Then RENNONOR.ShowDALHourGlass.Invoke()

                '' Load Data from source table:-
                Dim conn As New Connection, cmd As New System.Data.SqlClient.SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                Try

                    ' The builder is created before the connection opens, so the Finally block
                    ' always has one to hand to the result, even when opening fails.
                    _infoMessage = New Text.StringBuilder
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSupplierPriceImport_Delete)
                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)

                    ' The server's informational messages arrive through this connection event,
                    ' not as exceptions, so this handler is the only way they are collected.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    result.Finalise(webUserName, startTicks)
                Catch SQLEx As SqlException
                    result.Finalise(webUserName, startTicks, , , SQLEx)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, , ex)
                Finally

                    ' This is set in Finally so that messages gathered before a failure still
                    ' reach the caller along with the error.
                    result.Information = _infoMessage

                    ' cmd.Connection is only set after a successful open, so it is still Nothing
                    ' when opening failed, and this check skips the removal in that case.
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    '' Cache expiry for all product related
                    CacheExpiry.ExpireProcessRelatedCache()
                    '' Close the DB when we are done:-
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return result

            Finally
                If RENNONOR.HideDALHourGlass IsNot Nothing Then RENNONOR.HideDALHourGlass.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Each message becomes its own line, in the order the server sent it.
        ''' </summary>
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    Public Class CacheExpiry

        ''' <summary>
        ''' Clears every cached item from both import silos, not just matching entries. Execute
        ''' calls this from its Finally block, so it runs whether the procedure succeeded or failed.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            RENNONOR.DataLayer.SupplierPrice_InvalidImport.CacheItemList.Clear()
            RENNONOR.DataLayer.SupplierPrice_ValidImport.CacheItemList.Clear()

        End Sub
    End Class

End Namespace
