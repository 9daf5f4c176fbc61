Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.ProductLocation_Populate

    ''' <summary>
    ''' Wraps one stored procedure call, returning its outcome as a ProcResult, and keeps a list of
    ''' cache items that can be looked up by ID.
    ''' </summary>
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Replaced at the start of each Execute and filled by Proc_InfoMessage while the procedure
        ''' runs, then handed to the result.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder
        Friend Property CacheItemList As BlockingCollection(Of DAL.Framework.CacheItem)
        Friend Property CacheName As String

        ''' <summary>
        ''' Default indexer: api(id) is True when any item in CacheItemList has that CacheItemID,
        ''' and False on an empty list; with items 3 and 7, api(7) is True and api(5) is False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                CacheExists = CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Sub New(appDbCredentials As QUAVIRA.Common.DAL.Framework.AppDBCredentials)
            Me.CacheItemList = New BlockingCollection(Of DAL.Framework.CacheItem)
            Me.CacheName = "ProductLocation_Populate"
            ' The credentials are kept so that each Execute can open its own connection.
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Runs usp_ProcessProductLocation_Populate for its side effects. Errors inside the inner
        ''' Try are recorded in the ProcResult rather than thrown.
        ''' </summary>
        Public Function Execute _
            (Optional ProductID As Integer? = Nothing _
            ) As ProcResult

            Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
            Dim webUserName As String = Nothing

            ' Set before any work, so the activity time is updated even when the call fails.
            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
            Try

                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter(
                "ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))

                ' Built before the connection opens, so the Catch and Finally blocks below always
                ' have a result to finalise and fill.
                Execute = New ProcResult With {
                    .ProcName = "usp_ProcessProductLocation_Populate",
                    .RootName = "ProductLocation_Populate",
                    .Parameters = parameters,
                    .ProcType = Enums.ProcType.PROCESS
                }
                ' The null-conditional call does nothing when no handler is set, and the outer
                ' Finally hides the hour-glass on every path.
                QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As Connection = New Connection
                Dim cmd As SqlCommand = New SqlCommand
                Dim startTicks As Long = Date.Now.Ticks
                ' A new buffer for each call, so messages from an earlier run are not carried
                ' over.
                _infoMessage = New Text.StringBuilder

                Try
                    If conn.OpenConn(_appDbCredentials.Server,
                                     _appDbCredentials.Database,
                                     _appDbCredentials.UserName,
                                     _appDbCredentials.Password) = False Then
                        ' Thrown inside the inner Try, so the general Catch below records it in
                        ' the result rather than letting it escape.
                        Throw (New Exception(conn.ConnectionError))
                    End If
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    ' The timeout is looked up for this procedure from the data layer rather than
                    ' fixed here.
                    cmd.CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessProductLocation_Populate)
                    cmd.CommandText = Execute.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)

                    ' Attached before ExecuteNonQuery so that PRINT and low-severity RAISERROR
                    ' output from the procedure is collected.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    ' A SqlException goes in the fifth argument and any other exception in the
                    ' fourth, so Nothing in both marks a successful run.
                    Execute.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                Catch ex As SqlException
                    Execute.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    Execute.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Set in Finally so that messages gathered before an error are still returned.
                    Execute.Information = _infoMessage
                    ' If OpenConn failed, cmd.Connection was never assigned and no handler was
                    ' attached, so there is nothing to detach.
                    If cmd.Connection IsNot Nothing Then
                        ' Detaching stops the connection from keeping a reference to this API.
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Runs after success and failure alike.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                End Try
            Finally
                QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Raised by the connection for each info message, so two PRINT statements give two lines
        ''' in the buffer.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
