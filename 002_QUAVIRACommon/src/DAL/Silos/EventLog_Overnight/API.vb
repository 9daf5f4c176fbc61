' Runs the overnight event-log processing stored procedure and reports its outcome as a
' ProcResult, then empties the caches of the related event-log silos. Execute opens its own
' connection and attaches Proc_InfoMessage so server messages collect in a StringBuilder. It then
' runs the procedure with no parameters. Errors are recorded in the result through Finalise rather
' than thrown, and the builder becomes the result's Information either way. The CacheExpiry
' routine runs after every run, success or failure, before the connection is closed.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers
Imports System.Text

Namespace DAL.Silos.EventLog_Overnight


    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Replaced at the start of each Execute and appended to by Proc_InfoMessage; the returned
        ''' result keeps a reference to this same builder.
        ''' </summary>
        Dim _infoMessage As StringBuilder

        Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "EventLog_Overnight"

        Public Sub New(appDbCredentials As AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (CacheItemList.AsEnumerable.Any(Function(item) item.CacheItemID = id))
            End Get
        End Property

        Public Function Execute() As ProcResult

            Dim result As ProcResult
            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now
            Try

                result = New ProcResult With {
                    .ProcName = "usp_System_ProcessEventLog_Overnight",
                    .RootName = "EventLog_Overnight",
                    .Parameters = parameters,
                    .ProcType = Enums.ProcType.PROCESS
                }
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As New SqlCommand
                Dim startTicks = DateTime.Now.Ticks
                _infoMessage = New StringBuilder
                Try

                    ' A failed open becomes a plain Exception carrying the connection's error
                    ' text, so it is recorded through the general catch below and not the
                    ' SqlException one.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessEventLog_Overnight)
                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)
                    ' Attached before execution so that messages the procedure sends during the
                    ' run reach _infoMessage.
                    AddHandler cmd.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)
                    cmd.ExecuteNonQuery()
                    result.Finalise(webUserName, startTicks, , , , False)

                Catch ex As SqlException
                    result.Finalise(webUserName, startTicks, , , ex, False)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, , ex, , False)
                Finally
                    result.Information = _infoMessage
                    ' A new delegate for the same method and instance removes the one added
                    ' earlier. If opening failed, cmd.Connection was never set and no handler was
                    ' attached, so the check skips the removal.
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)
                    CacheExpiry.ExpireProcessRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try
                Return result

            Finally
                ' Hides the hourglass shown above on every exit path, including after the inner
                ' Return.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    ''' <summary>
    ''' Clears the same five silo lists as the EventLog_Notes routine; Execute calls it from its
    ''' inner Finally after every run.
    ''' </summary>
    Public Class CacheExpiry

        Public Shared Sub ExpireProcessRelatedCache()
            RENNONOR.DataLayer.EventLog_Sage.CacheItemList.Clear()
            RENNONOR.DataLayer.EventLog_WooCommerce.CacheItemList.Clear()
            RENNONOR.DataLayer.EventLog_WooCommerceFullSync.CacheItemList.Clear()
            RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
            RENNONOR.DataLayer.EventLog_DeploymentList.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
