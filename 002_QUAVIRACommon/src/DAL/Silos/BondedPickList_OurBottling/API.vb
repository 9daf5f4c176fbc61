' Runs the usp_ProcessBondedPickList_OurBottling stored procedure for one pick list and returns a
' ProcResult instead of throwing for database errors. Execute builds the parameter and opens a
' connection from the constructor's credentials. Server info messages are gathered through
' Proc_InfoMessage into _infoMessage, and the result is finalised with timing and any error. Cache
' expiry, handler removal and connection cleanup run in a Finally, whether or not the call
' succeeds.
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports System.Text

Namespace DAL.Silos.BondedPickList_OurBottling
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' A new builder is made on each Execute, and it ends up as the returned result's
        ''' Information.
        ''' </summary>
        Private _infoMessage As StringBuilder

        ''' <summary>
        ''' This per-instance cache store, used by CacheExists, is not touched by Execute.
        ''' </summary>
        Friend Property CacheItemList() As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName() As String = "BondedPickList_OurBottling"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute(Optional ByVal BondedPickListID As Integer? = Nothing) As ProcResult
            Dim procResult As ProcResult
            Dim parameters As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
            Dim webUserName As String = Nothing

            ' The activity time is stamped before any work starts, so failed calls still count as
            ' activity.
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                parameters.Add(ParameterHelper.CreateParameter("BondedPickListID", SqlDbType.Int, ParameterDirection.Input, BondedPickListID))

                procResult = New ProcResult() With {.ProcName = "usp_ProcessBondedPickList_OurBottling", .RootName = "BondedPickList_OurBottling", .Parameters = parameters, .ProcType = Enums.ProcType.PROCESS}

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As New SqlClient.SqlCommand
                ' Start ticks are taken before opening the connection, so Finalise's timing
                ' includes connection setup.
                Dim startTicks As Long = DateTime.Now.Ticks
                Try
                    _infoMessage = New StringBuilder
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessBondedPickList_OurBottling)
                    cmd.CommandText = procResult.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray())

                    ' The handler is added before ExecuteNonQuery so it catches every message the
                    ' procedure sends.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    procResult.Finalise(webUserName, startTicks)

                Catch ex As SqlClient.SqlException
                    procResult.Finalise(webUserName, startTicks, sqlException:=ex)
                Catch ex As Exception
                    procResult.Finalise(webUserName, startTicks, exception:=ex)
                Finally
                    procResult.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Caches are expired even when the procedure failed, because partial work may
                    ' already be committed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return procResult

            Finally
                ' Exceptions thrown before the inner Try reach the caller, but the hourglass is
                ' still hidden.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class
End Namespace
