' Runs the procedure that processes a WooCommerce import log retry and reports the outcome as a
' ProcResult. Execute sends a retry flag and a log ID, which goes both in and out, and reads the
' log ID back as the return value. While the procedure runs, Proc_InfoMessage collects the
' server's info messages into a builder that belongs to the current call. In Finally the handler
' is detached, related silo caches are cleared through CacheExpiry.ExpireProcessRelatedCache and
' the connection is closed, whether or not the call succeeded.
Imports System.Collections.Concurrent
Imports System.Text
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.WooCommerceImport_LogRetry

Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Replaced with a new builder at the start of each Execute, so Proc_InfoMessage always appends
    ''' to the current call's messages.
    ''' </summary>
    Private _infoMessage As StringBuilder

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' Starts empty; CacheExists scans it.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "WooCommerceImport_LogRetry"
    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Dim items = (
                From item In CacheItemList
                Where item.CacheItemID = id)
            ' Counts every match with a full scan of the collection as it stands at the time of
            ' the call.
            Dim i As Integer = items.Count
            Return i > 0
        End Get
    End Property
    ''' <summary>
    ''' IsRetry defaults to Nothing, which for a Boolean is False, so an omitted flag is sent as bit
    ''' 0.
    ''' </summary>
    Public Function Execute(
        Optional IsRetry As Boolean = Nothing,
        Optional LogID As Integer? = Nothing) _
        As ProcResult
        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing

        ' Set before any work, so failed calls still count as activity.
        Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Try
            parameters.Add(ParameterHelper.CreateParameter("IsRetry", SqlDbType.Bit, ParameterDirection.Input, IsRetry))
            ' InputOutput lets the procedure hand a log ID back through the same parameter, which
            ' is read as "@LogID" after execution.
            parameters.Add(ParameterHelper.CreateParameter("LogID", SqlDbType.Int, ParameterDirection.InputOutput, LogID))
            Dim procResult As New ProcResult With {
                .ProcName = "usp_ProcessWooCommerceImport_LogRetry",
                .RootName = "WooCommerceImport_LogRetry",
                .Parameters = parameters,
                .ProcType = ProcType.PROCESS
            }

            ' Does nothing when no callback is assigned.
            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke

            Using conn As New Connection
                Using cmd As New SqlClient.SqlCommand()
                    ' Taken before the connection opens, so the elapsed time passed to Finalise
                    ' includes connecting.
                    Dim startTicks As Long = DateTime.Now.Ticks

                    Try
                        _infoMessage = New StringBuilder
                        If Not conn.OpenConn(
                            _appDbCredentials.Server,
                            _appDbCredentials.Database,
                            _appDbCredentials.UserName,
                            _appDbCredentials.Password) Then
                            ' A failed open becomes an exception so that the general Catch records
                            ' it on procResult.
                            Throw New Exception(conn.ConnectionError)
                        End If

                        cmd.Connection = conn.Conn
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessWooCommerceImport_LogRetry)
                        cmd.CommandText = procResult.ProcName
                        cmd.Parameters.AddRange(parameters.ToArray)
                        ' Attached only after the connection is known to be open; Finally detaches
                        ' it.
                        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                        cmd.ExecuteNonQuery()

                        ' A NULL output maps to Nothing; otherwise the value is converted to
                        ' Integer?.
                        If cmd.Parameters("@LogID").Value Is DBNull.Value Then
                            procResult.ReturnValue = Nothing
                        Else
                            procResult.ReturnValue = CType(cmd.Parameters("@LogID").Value, Integer?)
                        End If

                        procResult.Finalise(webUserName, startTicks)

                    Catch ex As SqlClient.SqlException
                        ' SqlException is caught before Exception because it is the more specific
                        ' type; neither handler rethrows, so callers learn of failure from
                        ' procResult.
                        procResult.Finalise(webUserName, startTicks, sqlException:=ex)
                    Catch ex As Exception
                        procResult.Finalise(webUserName, startTicks, exception:=ex)
                    Finally
                        ' Runs on every path, so messages sent before an error are kept.
                        procResult.Information = _infoMessage
                        ' cmd.Connection is still Nothing when OpenConn fails, because it is
                        ' assigned only after a successful open.
                        If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                        ' Runs even when the procedure failed, so dependent caches are dropped on
                        ' every attempt.
                        CacheExpiry.ExpireProcessRelatedCache()

                        conn.CloseConn()
                    End Try
                End Using
            End Using

            Return procResult
        Finally
            ' In the outer Finally, so the hourglass is hidden even if building the parameters
            ' throws.
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
    Private Sub Proc_InfoMessage(
        sender As Object,
        e As SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class

End Namespace
