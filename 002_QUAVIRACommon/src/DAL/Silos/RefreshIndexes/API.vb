Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Text
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Extensions
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Extensions
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.RefreshIndexes
''' <summary>
''' Runs the index refresh procedure once per call. Nothing is cached; the server's informational
''' messages come back with the result.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Reset in each Execute and handed to the result in the Finally block.
    ''' </summary>
    Private _infoMessage As StringBuilder

    REM Cache collection and name
    Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "RefreshIndexes"

    REM Encapsulated cache item reference guard clause
    REM This property must be referenced before any data reference in the concurrent API
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Any()
        End Get
    End Property

    REM Constructor requires database connection string
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    REM Named parameter function call with defaults for concurrent call
    Public Function Execute() As ProcResult
        Dim result As ProcResult
        Dim parameters As New List(Of SqlParameter)
        REM No need to retain data integrity for null parameters - not cached as no parameters
        REM Retrieve the data from the data layer
        Dim webUserName As String = Nothing
        REM Update Last Activity Date Time (to keep session open)
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            REM Instantiate Proc Result for returning to the Web Portal
            result = New ProcResult
            REM Set stored procedure parameters
            REM Store proc name in result in case of SQL exception - NB: Retaining support for procedure name in results and connection classes due to system wide log monitor (@ QUAVIRA.Common)
            result.ProcName = "usp_Admin_ProcessRefreshIndexes"
            result.RootName = "RefreshIndexes"
            result.Parameters = parameters
            result.ProcType = Enums.ProcType.PROCESS
            REM Show hour glass
            RENNONOR.ShowDALHourGlass?.Invoke()
            REM Instantiate base DB Objects
            Dim conn As New Connection
            Dim cmd As New SqlCommand
            REM Set the current time for cache item, query start time, process result and query duration for handling response
            Dim startTicks As Long = Date.Now.Ticks
            Try
                _infoMessage = New StringBuilder
                REM Open the Connection (using passed credentials and connection string)
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                REM Initialise the command using the connection and set the procedure 
                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Admin_ProcessRefreshIndexes)
                cmd.CommandText = result.ProcName
                REM Add the Parameters to the command
                cmd.Parameters.AddRange(parameters.ToArray)
                ' InfoMessage carries server messages of severity 10 or lower, such as PRINT
                ' output, which are collected rather than raised as errors.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                cmd.ExecuteNonQuery()
                REM Finalise the data object
                result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
            Catch sqlEx As SqlException
                result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
            Finally
                result.Information = _infoMessage
                ' Detached before the connection closes so the connection keeps no reference to
                ' this instance.
                If Not cmd.Connection Is Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Runs whether or not the procedure succeeded.
                Cacheexpiry.ExpireProcessRelatedCache()
                If Not conn Is Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            Return result
        Finally
            REM Hide the hour glass after data build completes
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Appends each message on its own line in arrival order.
    ''' </summary>
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
