' Runs the parameterless stored procedure usp_Permissions_ProcessConfig_ClearSecurityRefresh
' against the database named in the given credentials and returns a ProcResult describing the
' outcome. Execute opens a connection and, while the call runs, gathers server info messages into
' a StringBuilder through Proc_InfoMessage. It records success or the caught error through
' Finalise. In every case it then detaches the handler, copies the messages into the result,
' expires shared caches through CacheExpiry and closes the connection, and the hourglass callbacks
' bracket the whole call.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Config_ClearSecurityRefresh
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As StringBuilder

        ''' <summary>
        ''' Per-instance list, so each new API object starts with an empty one.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Config_ClearSecurityRefresh"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute() As ProcResult
            Dim parameters = New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                Dim result = New ProcResult() With {.ProcName = "usp_Permissions_ProcessConfig_ClearSecurityRefresh", .RootName = "Config_ClearSecurityRefresh", .Parameters = parameters, .ProcType = Enums.ProcType.PROCESS}

                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim connection = New Framework.Connection
                Dim cmd = New SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks
                ' Replaced on each call, so messages from an earlier run do not carry over.
                ' Execute and the handler share this field, so two overlapping Execute calls on
                ' one instance would mix their messages.
                _infoMessage = New StringBuilder
                Try
                    ' A failed open throws here, and the general Exception catch turns that into a
                    ' finalised result instead of letting it propagate.
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(connection.ConnectionError)
                    End If
                    cmd.Connection = connection.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessConfig_ClearSecurityRefresh)

                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)

                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                Catch ex As SqlException
                    ' Finalise takes a SqlException in the fifth argument and any other exception
                    ' in the fourth. Nothing in both marks success.
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    result.Information = _infoMessage
                    ' Guarded because a failed open leaves cmd.Connection unset, and RemoveHandler
                    ' on Nothing would throw.
                    If cmd.Connection IsNot Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Runs even when the procedure failed, so the caches are expired on every
                    ' call.
                    CacheExpiry.ExpireProcessRelatedCache()
                    connection?.CloseConn()
                    connection.Dispose()
                End Try
                Return result
            Finally
                ' The outer Finally hides the hourglass even if cleanup in the inner Finally
                ' throws.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub
    End Class
End Namespace
