' Runs usp_ProcessProductPriceImport_Delete with no parameters and returns a ProcResult whose
' Information holds the informational messages the server sent during the run. Execute attaches
' Proc_InfoMessage to the connection's InfoMessage event, and that handler appends to the
' instance's _infoMessage builder. Its Finally block copies the builder to the result, detaches
' the handler and calls CacheExpiry to empty two import caches. Execute neither reads nor fills
' CacheItemList.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Namespace DAL.Silos.ProductPriceImport_Delete
Public Class API

#Region "Fields"

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Replaced at each Execute call before the connection opens, so messages from earlier runs are
    ''' not carried over.
    ''' </summary>
    Private _infoMessage As StringBuilder

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Constructor, sets connection parameters
    ''' </summary>
    ''' <param name="appDbCredentials"></param>
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

#End Region

#Region "Properties"

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ProductPriceImport_Delete"
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

#End Region

#Region "Procedures"

    ''' <summary>
    ''' Errors are recorded on the returned result through Finalise rather than thrown.
    ''' </summary>
    Public Function Execute() As ProcResult

        Dim parameters As New List(Of SqlParameter)()
        Dim webUserName As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try

            Dim result As New ProcResult() With {.ProcName = "usp_ProcessProductPriceImport_Delete", .RootName = "ProductPriceImport_Delete", .Parameters = parameters, .ProcType = Enums.ProcType.PROCESS}
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim cmd As New SqlCommand
            Dim StartTicks As Long = DateTime.Now.Ticks
            Try
                _infoMessage = New StringBuilder
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessProductPriceImport_Delete)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(parameters.ToArray())
                ' Attached before execution, so PRINT output and low-severity messages from the
                ' procedure reach Proc_InfoMessage.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                cmd.ExecuteNonQuery()
                result.Finalise(webUserName, StartTicks)
            Catch sqlEx As SqlException
                result.Finalise(webUserName, StartTicks, sqlException:=sqlEx)
            Catch ex As Exception
                result.Finalise(webUserName, StartTicks, exception:=ex)
            Finally
                ' Set in Finally, so messages gathered before a failure are still returned.
                result.Information = _infoMessage
                ' cmd.Connection is Nothing when the open failed before it was assigned, so the
                ' handler is removed only when it could have been added.
                If cmd.Connection IsNot Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                CacheExpiry.ExpireProcessRelatedCache()
                conn?.CloseConn()
                conn.Dispose()
            End Try
            Return result

        Finally

            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

    ''' <summary>
    ''' Appends each server message on its own line.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

End Class
End Namespace
