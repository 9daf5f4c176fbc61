' Runs the product copy stored procedure and returns its outcome as a ProcResult. Execute opens a
' connection with the credentials given to the constructor and passes NewProductID in and out and
' ProductID in. While the call runs, Proc_InfoMessage collects server messages into a builder, and
' afterwards Execute reads the new ID back. Once the call has been attempted, it clears related
' caches through CacheExpiry, closes the connection and hides the hourglass it showed at the
' start.
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Text
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Product_Copy
    Public Class API
#Region "Constructor/Members"
        ''' <summary>
        ''' Set once in the constructor; every Execute reads server, database, user name and
        ''' password from it.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Replaced by a new builder at the start of each Execute, so messages from one call never
        ''' carry into the next; that same instance becomes the result's Information.
        ''' </summary>
        Private _infoMessage As StringBuilder
        ''' <summary>
        ''' CacheExists scans this list item by item, so a lookup takes time in proportion to the
        ''' number of items.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Product_Copy"
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#End Region
#Region "Process"
        ''' <summary>
        ''' Both arguments default to Nothing and go to ParameterHelper unchanged; the new ID comes
        ''' back through the InputOutput NewProductID parameter as ReturnValue.
        ''' </summary>
        Public Function Execute(Optional NewProductID As Integer? = Nothing, Optional ProductID As Integer? = Nothing) As ProcResult
            Const PROC_NAME = "usp_ProcessProduct_Copy"
            Dim parameters As New List(Of SqlClient.SqlParameter)
            Dim webUserName As String = Nothing
            ' Stamped before any work, so the activity time is recorded even when the call later
            ' fails.
            RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                parameters.Add(ParameterHelper.CreateParameter("NewProductID", SqlDbType.Int, ParameterDirection.InputOutput, NewProductID))
                parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
                Dim procResult As New ProcResult With {.ProcName = PROC_NAME, .RootName = "Product_Copy", .Parameters = parameters, .ProcType = Enums.ProcType.PROCESS}
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New QUAVIRA.Common.DAL.Framework.Connection
                Dim cmd As New SqlClient.SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks
                ' From here, SqlException and other exceptions are recorded on procResult through
                ' Finalise instead of being rethrown, so callers inspect the result.
                Try
                    _infoMessage = New System.Text.StringBuilder
                    ' A failed open becomes an exception carrying the connection's error text,
                    ' which the general Catch below records.
                    If Not conn.OpenConn(_appDbCredentials.Server,
                                        _appDbCredentials.Database,
                                        _appDbCredentials.UserName,
                                        _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessProduct_Copy)
                    cmd.CommandText = procResult.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)
                    ' Subscribed before ExecuteNonQuery so that messages raised during the run are
                    ' captured; the Finally block unsubscribes again.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Me.Proc_InfoMessage
                    cmd.ExecuteNonQuery()
                    ' A null output arrives as DBNull, which DirectCast to Integer? would reject,
                    ' so it maps to Nothing; an output of 42 gives ReturnValue 42.
                    If cmd.Parameters("@NewProductID").Value Is DBNull.Value Then
                        procResult.ReturnValue = Nothing
                    Else
                        procResult.ReturnValue = DirectCast(cmd.Parameters("@NewProductID").Value, Integer?)
                    End If
                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                Catch sqlEx As SqlClient.SqlException
                    ' The SQL and general Catch blocks pass their exception in different argument
                    ' positions of Finalise; the success path passes neither.
                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    procResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Set even on failure, so messages gathered before an error are still
                    ' returned.
                    procResult.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Me.Proc_InfoMessage
                    ' Runs on success and on failure alike, before the connection is closed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try
                Return procResult
            Finally
                ' Pairs with the ShowDALHourGlass call, so the hourglass is hidden even if
                ' building the parameters throws.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
#End Region
#Region "Support Code"
        ''' <summary>
        ''' Appends each server message on its own line and relies on Execute having already created
        ''' _infoMessage.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub
#End Region
    End Class
End Namespace
