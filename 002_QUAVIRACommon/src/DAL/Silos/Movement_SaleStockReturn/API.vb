' Runs the stored procedure usp_ProcessMovement_SaleStockReturn for an optional sales order and
' returns the outcome as a ProcResult. Execute builds the parameter list and opens a connection
' with the credentials given to the constructor. It collects server info messages through
' Proc_InfoMessage into a per-call StringBuilder, which becomes the result's Information. Whether
' the call succeeds or fails, the inner finally detaches that handler, expires the process-related
' caches and closes the connection, and the outer finally always hides the hourglass.
Imports System.Data.SqlClient
Imports System.Text
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Framework
Namespace DAL.Silos.Movement_SaleStockReturn

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Friend Property CacheItemList As New BlockingCollection(Of FrameWork.CacheItem)
        Friend Property CacheName As String = "Movement_SaleStockReturn"
        ''' <summary>
        ''' Replaced with a new builder at the start of each Execute, so Information holds only the
        ''' messages from that call. Proc_InfoMessage depends on it being set before the handler is
        ''' attached.
        ''' </summary>
        Private _infoMessage As StringBuilder
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            MyBase.New()
            _appDbCredentials = appDbCredentials
        End Sub
        ''' <summary>
        ''' Public sub executes the process usp_ProcessMovement_SaleStockReturn.
        ''' </summary>
        Public Function Execute _
        ( _
            Optional ByVal SalesOrderID As Integer? = Nothing _
        ) As QUAVIRA.Common.DAL.Framework.ProcResult
            Const owner As String = "API-Execute"

            Dim procResult As QUAVIRA.Common.DAL.Framework.ProcResult
            Dim parameters = New List(Of SqlParameter)
            Dim webUserName As String = Nothing

            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' A Nothing SalesOrderID is handed to CreateParameter unchanged; how it becomes a
                ' SQL value is decided there.
                parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

                procResult = New FrameWork.ProcResult With _
                { _
                    .ProcName = "usp_ProcessMovement_SaleStockReturn", _
                    .RootName = "Movement_SaleStockReturn", _
                    .Parameters = parameters, _
                    .ProcType = Constants.Enums.ProcType.PROCESS _
                }

                QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
                Dim connection As New Connection
                Dim cmd As New SqlCommand
                ' The ticks are taken before the connection opens, so the timing passed to
                ' Finalise includes connection time.
                Dim startTicks As Long = DateTime.Now.Ticks

                Try
                    _infoMessage = New StringBuilder
                    ' A failed open becomes an exception carrying ConnectionError. The general
                    ' Exception catch then passes it to Finalise like any other failure, instead
                    ' of letting it escape.
                    If connection.OpenConn( _
                        _appDbCredentials.Server, _
                        _appDbCredentials.Database, _
                        _appDbCredentials.UserName, _
                        _appDbCredentials.Password _
                    ) = False Then Throw New Exception(connection.ConnectionError)

                    cmd.Connection = connection.Conn
                    cmd.CommandType = System.Data.CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessMovement_SaleStockReturn)
                    cmd.CommandText = procResult.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)

                    ' Attached only after cmd.Connection is assigned, because the handler hangs on
                    ' that connection's InfoMessage event.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()
                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SqlException and other exceptions go to different Finalise argument
                    ' positions, so this catch must stay first. Otherwise the general catch would
                    ' take SQL errors too.
                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    procResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    procResult.Information = _infoMessage
                    ' cmd.Connection is still Nothing when opening failed, and this check skips
                    ' RemoveHandler in that case.
                    If Not cmd.Connection Is Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    ' Runs on success and failure alike, so the caches are emptied even when the
                    ' procedure raised an error.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If connection IsNot Nothing Then connection.CloseConn()
                    connection.Dispose()

                End Try
                ' Returned after the inner finally has run, so Information is already set.
                Return procResult
            Finally
                QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub
    End Class
End Namespace
