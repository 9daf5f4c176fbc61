' Runs the usp_ProcessPurchaseOrder_Cancel stored procedure for one purchase order ID and returns
' a ProcResult holding the outcome and the server's info messages. Credentials are fixed at
' construction and reused on every Execute call. Each call creates a fresh StringBuilder, which
' the InfoMessage handler fills while the command runs. Whether the command succeeds or fails,
' Execute attaches those messages to the result, detaches the handler, expires the process-related
' caches and closes the connection. The hour-glass shown before connecting is hidden in an outer
' Finally.
Namespace DAL.Silos.PurchaseOrder_Cancel

Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    
    ''' <summary>
    ''' This is replaced at the start of every Execute call and filled only through
    ''' Proc_InfoMessage, then handed to the result as Information.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of Framework.CacheItem) = New Concurrent.BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "PurchaseOrder_Cancel"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    ''' <summary>
    ''' Exceptions raised while connecting or running the command are not rethrown. They are passed
    ''' to Finalise on the result, which is returned whether the procedure succeeded or failed.
    ''' </summary>
    Public Function Execute(Optional ByVal PurchaseOrderID As Integer? = Nothing) As Framework.ProcResult
        
        Dim parameters As New List(Of SqlClient.SqlParameter)
        ' This is never assigned here, so every Finalise call receives Nothing for the web user
        ' name.
        Dim webUserName As String = Nothing

        QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
        
        Try
        
            parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))

            Dim result As New Framework.ProcResult

            With result

                .ProcName = "usp_ProcessPurchaseOrder_Cancel"
                .RootName = "PurchaseOrder_Cancel"
                .Parameters = parameters
                .ProcType = Constants.Enums.ProcType.PROCESS

                QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()
            
                Dim conn As New DAL.Framework.Connection
                Dim cmd As New SqlClient.SqlCommand
                ' The start time is taken before the connection opens, so any duration Finalise
                ' works out from it covers connecting as well as running the procedure.
                Dim startTicks As Long = Date.Now.Ticks

                _infoMessage = New Text.StringBuilder

                Try
                
                    ' A failed open is turned into a plain Exception carrying the connection's
                    ' error text. It is then recorded through the general Catch rather than as a
                    ' SqlException.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    Else
                        
                        cmd.Connection = conn.Conn
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessPurchaseOrder_Cancel)
                        cmd.CommandText = .ProcName
                        cmd.Parameters.AddRange(parameters.ToArray)
                
                        ' The handler is attached before ExecuteNonQuery so that informational
                        ' messages raised during the run are collected into _infoMessage.
                        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    
                        cmd.ExecuteNonQuery()

                        .Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                    End If
            
                Catch sqlEx As SqlClient.SqlException
                
                    ' A SqlException goes in the fifth Finalise argument and any other exception
                    ' in the fourth; the success path passes Nothing in both.
                    .Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception

                    .Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

                Finally

                    .Information = _infoMessage
                
                    ' cmd.Connection is only set after a successful open. When opening failed it
                    ' is Nothing, and this check skips RemoveHandler.
                    If cmd?.Connection IsNot Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                
                    ' Caches are expired even when the procedure failed, and this happens before
                    ' the connection is closed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()

                End Try
            
                Return result

            End With
        
        Finally

            ' This runs even when an exception escapes the inner block, so the hour-glass is
            ' always hidden before control leaves Execute.
            QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        
        End Try
            
    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class

End Namespace
