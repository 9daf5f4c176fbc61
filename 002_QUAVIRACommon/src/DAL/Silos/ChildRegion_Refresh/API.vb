' Runs the usp_ProcessChildRegion_Refresh procedure with no parameters, as a non-query, and
' reports the outcome as a ProcResult. While the command runs, Proc_InfoMessage collects the
' server's informational messages from the connection's InfoMessage event into _infoMessage, which
' is attached to the result as Information. After every run, whether it succeeded or failed, it
' calls CacheExpiry.ExpireProcessRelatedCache and closes the connection.
Imports QUAVIRA.Common.DAL.Framework
Imports System.Text
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Linq
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Constants

Namespace DAL.Silos.ChildRegion_Refresh

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Reset at the start of each Execute and filled by Proc_InfoMessage; it is a field so that
        ''' the event handler can reach it.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ChildRegion_Refresh"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Default ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Function Execute() As ProcResult

            ' An empty list, passed both to the command and to the result's Parameters.
            Dim parameters As New List(Of SqlClient.SqlParameter)
            Dim webUserName As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try

                Dim result As New ProcResult With {.ProcName = "usp_ProcessChildRegion_Refresh", .RootName = "ChildRegion_Refresh", .Parameters = parameters, .ProcType = Enums.ProcType.PROCESS}

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim connection As New Connection
                Dim cmd As New SqlClient.SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                Try

                    _infoMessage = New StringBuilder
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)

                    cmd.Connection = connection.Conn
                    cmd.CommandType = System.Data.CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessChildRegion_Refresh)
                    cmd.CommandText = result.ProcName

                    cmd.Parameters.AddRange(parameters.ToArray)

                    ' The handler is attached just before execution so that it collects the
                    ' messages from this call.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()

                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Set in Finally so that messages received before a failure are still
                    ' returned.
                    result.Information = _infoMessage
                    ' The connection stays Nothing when OpenConn fails, and RemoveHandler on
                    ' Nothing would throw.
                    If Not cmd.Connection Is Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    CacheExpiry.ExpireProcessRelatedCache()
                    connection?.CloseConn()
                    connection.Dispose()
                End Try

                Return result

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As System.Data.SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
