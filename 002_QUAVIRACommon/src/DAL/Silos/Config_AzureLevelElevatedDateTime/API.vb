' Runs one stored procedure that processes the elevated date-time configuration, passing a single
' bit flag, and returns a ProcResult that describes the outcome. Execute records activity and
' shows a busy indicator. It then opens a connection from the credentials given to the
' constructor, runs the procedure and records either success or the caught exception through
' Finalise. Server info messages raised during the call are gathered by an event handler into a
' shared StringBuilder and attached to the result. Caches are expired and the connection closed
' whatever the outcome, and the indicator is hidden last.
Imports System.Text
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Config_AzureLevelElevatedDateTime
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Execute replaces this with a new builder on each call, so it holds only the messages from
    ''' the latest call; Proc_InfoMessage appends to it.
    ''' </summary>
    Private _infoMessage As StringBuilder

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Config_AzureLevelElevatedDateTime"

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    ''' <summary>
    ''' Process AzureLevelElevatedDateTime.
    ''' </summary>
    Public Function Execute(Optional IsElevated As Boolean = False) As ProcResult
        Dim result As ProcResult
        Dim parameters = New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing

        ' Reset last activity
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            With parameters
                .Add(Helpers.ParameterHelper.CreateParameter("IsElevated", SqlDbType.Bit, ParameterDirection.Input, IsElevated))
            End With

            'Initialise result
            result = New ProcResult With {.ProcName = "usp_System_ProcessConfig_AzureLevelElevatedDateTime" _
                                            , .RootName = "Config_AzureLevelElevatedDateTime" _
                                            , .Parameters = parameters _
                                            , .ProcType = ProcType.PROCESS}

            RENNONOR.ShowDALHourGlass?.Invoke()


            Dim conn As New Connection
            Dim cmd As New SqlClient.SqlCommand

            ' Start time in ticks, handed to every Finalise call together with the outcome.
            Dim startTicks = DateTime.Now.Ticks

            Try

                'Initialise info message capture
                _infoMessage = New StringBuilder

                ' A failed open becomes an exception, so the general catch below records it on the
                ' result instead of letting it escape.
                If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessConfig_AzureLevelElevatedDateTime)
                cmd.CommandText = result.ProcName

                cmd.Parameters.AddRange(parameters.ToArray)

                ' Attached only after the connection is assigned; the Finally block removes it,
                ' and it checks for Nothing because the open may fail before assignment.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                cmd.ExecuteNonQuery()

                result.Finalise(webUserName, startTicks)

            Catch ex As SqlClient.SqlException
                ' SQL errors go into a different Finalise argument position than other exceptions,
                ' which keeps the two kinds apart on the result.
                result.Finalise(webUserName, startTicks,, ,ex)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, , ex)
            Finally

                'Capture information messages and free handler
                result.Information = _infoMessage
                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                'Expire relevant caches
                CacheExpiry.ExpireProcessRelatedCache()

                ' Drop connection and command
                If conn IsNot Nothing Then conn.CloseConn()

                conn.Dispose()

            End Try

            Return result

        Finally

            ' This outer Finally hides the indicator even when building parameters or the result
            ' throws; in that case no result is returned and the exception propagates.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

#Region "Information Message Trapping"

    ''' <summary>
    ''' Handles the connection's InfoMessage event, for example PRINT output from the procedure, and
    ''' adds one line per message.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

End Class
End Namespace
