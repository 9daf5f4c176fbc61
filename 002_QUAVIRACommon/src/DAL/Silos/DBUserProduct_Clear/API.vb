' Runs the stored procedure usp_ProcessDBUserProduct_Clear, which takes no parameters, and returns
' its outcome as a ProcResult. Execute opens a connection with the credentials given to the
' constructor, then subscribes Proc_InfoMessage so server info messages collect in a shared
' StringBuilder. Success or failure, the messages are attached to the result, the product label
' and product list caches are cleared, and the connection is closed. Errors raised while running
' are passed to Finalise rather than rethrown.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.DBUserProduct_Clear
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Rebuilt at the start of each Execute, filled by Proc_InfoMessage, and handed to the
        ''' result in the Finally block.
        ''' </summary>
        Private _infoMessage As System.Text.StringBuilder

#Region " Cache Fields and CacheExists indexer"
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUserProduct_Clear"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property
#End Region

#Region " Constructor "
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

#Region " Execute "
        Public Function Execute() As ProcResult

            ' Nothing is ever added, so the procedure is called with no parameters.
            Dim parameters As New List(Of SqlParameter)

            Dim webUserName As String

            RENNONOR.LastActivityDateTime = Date.Now

            Try

                Dim procResult As New ProcResult() With {.ProcName = "usp_ProcessDBUserProduct_Clear", .RootName = "DBUserProduct_Clear", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.PROCESS}

                RENNONOR.ShowDALHourGlass?.Invoke()


                Dim conn As New Connection()

                Dim cmd As New SqlCommand()

                Dim startTicks = Date.Now.Ticks
                Try

                    ' Created before opening the connection so the Finally block still has a
                    ' builder to hand over if opening fails.
                    _infoMessage = New Text.StringBuilder()
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    'onto processing
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessDBUserProduct_Clear)
                    cmd.CommandText = procResult.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)

                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    procResult.Finalise(webUserName, startTicks)

                Catch ex As SqlException

                    ' A SqlException goes into a different Finalise argument position than other
                    ' exceptions.
                    procResult.Finalise(webUserName, startTicks, , , ex)

                Catch ex As Exception

                    procResult.Finalise(webUserName, startTicks, , ex)

                Finally

                    procResult.Information = _infoMessage
                    ' The check covers an open failure, where cmd.Connection was never set and no
                    ' handler was attached.
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    ' Runs on failure too, so the product caches are dropped even when the
                    ' procedure did not complete.
                    CacheExpiry.ExpireProcessRelatedCache()

                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()

                End Try

                Return procResult

            Finally

                ' The outer Finally hides the hourglass even if the cleanup itself throws.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            'Add message to info 
            _infoMessage.AppendLine(e.Message)

        End Sub
#End Region

    End Class
End Namespace
