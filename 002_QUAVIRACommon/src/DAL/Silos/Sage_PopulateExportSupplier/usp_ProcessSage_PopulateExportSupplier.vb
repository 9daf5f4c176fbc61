' Runs the stored procedure usp_ProcessSage_PopulateExportSupplier with no parameters and returns
' the outcome as a ProcResult. API.Execute opens a Connection using the credentials given to the
' constructor. It hooks Proc_InfoMessage so that server info messages collect in _infoMessage,
' runs the command, and passes any failure to Finalise. Its Finally attaches the collected
' messages, unhooks the handler, empties the Sage_ExportSupplier and Sage_RecordCount cache lists
' through CacheExpiry, and closes the connection, whether the run succeeded or failed. An outer
' Finally hides the hourglass that was shown before the work.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Sage_PopulateExportSupplier
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Replaced at the start of each Execute and read in that call's Finally, so it holds the
    ''' messages of the latest call on this instance.
    ''' </summary>
    Private _infoMessage As System.Text.StringBuilder

#Region "ObjectCache"
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property
#End Region

    Public Sub New(appDbCredentials As AppDBCredentials)
        CacheItemList = New Concurrent.BlockingCollection(Of CacheItem)
        CacheName = "Sage_PopulateExportSupplier"

        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Errors from opening the connection or running the command do not escape this method; they
    ''' are stored in the returned ProcResult, with a SqlException going to a different Finalise
    ''' slot from any other exception.
    ''' </summary>
    Public Function Execute() As ProcResult
        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim result As ProcResult
        Dim webUserName As String = Nothing

        ' Set unsynchronised "now" so it is just about right to avoid time segments being skipped.
        QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Try
            result = New ProcResult With {
                .ProcName = "usp_ProcessSage_PopulateExportSupplier",
                .RootName = "Sage_PopulateExportSupplier",
                .Parameters = parameters,
                .ProcType = DAL.Constants.Enums.ProcType.PROCESS
            }
            QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn = New Connection
            Dim cmd = New SqlClient.SqlCommand
            ' Taken before the connection opens, so anything timed from it includes connect time;
            ' ticks are 100-nanosecond units, so 1.5 seconds equals 15,000,000 ticks.
            Dim startTicks = Date.Now.Ticks
            Try
                _infoMessage = New Text.StringBuilder
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSage_PopulateExportSupplier)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(parameters.ToArray())
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                cmd.ExecuteNonQuery()
                result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
            Catch ex As SqlClient.SqlException
                result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
            Finally
                result.Information = _infoMessage
                If cmd.Connection IsNot Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                ' Runs even when the procedure failed, so both listed caches are emptied whatever
                ' the outcome.
                CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try

            Return result
        Finally
            QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As System.Data.SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class

Public Class CacheExpiry
    ' This procedure finalises caches to expire on completion of this process
    Public Shared Sub ExpireProcessRelatedCache()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Sage_ExportSupplier.CacheItemList.Clear()
        QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Sage_RecordCount.CacheItemList.Clear()
    End Sub
End Class
End Namespace
