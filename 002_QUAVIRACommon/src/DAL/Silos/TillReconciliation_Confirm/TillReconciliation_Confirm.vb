' Runs the till reconciliation confirm procedure for one reconciliation ID and returns a
' ProcResult carrying the ID value the procedure passes back. Execute opens a connection from the
' credentials given to the constructor, and collects PRINT and RAISERROR messages through
' Proc_InfoMessage into a fresh StringBuilder on each call. SQL and other errors are recorded on
' the result through Finalise instead of being thrown. Whether the call succeeds or fails,
' CacheExpiry then clears the cached TillReconciliation and TillReconciliation_List data, so later
' list reads go back to the database.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Data.SqlClient
Imports System.Text
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.TillReconciliation_Confirm

    Public Class API
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' Replaced at the start of each Execute, filled by Proc_InfoMessage while the procedure
        ''' runs, and handed to the result's Information in the Finally block.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)()
        Friend Property CacheName As String = "TillReconciliation_Confirm"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute(Optional TillReconciliationID As Integer? = Nothing) As Framework.ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing

            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' The parameter is InputOutput so the value the procedure leaves in it can be read
                ' back after execution and returned as ReturnValue.
                parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TillReconciliationID", SqlDbType.Int, ParameterDirection.InputOutput, TillReconciliationID))

                Dim result As New Framework.ProcResult With {
                    .ProcName = "usp_ProcessTillReconciliation_Confirm",
                    .RootName = "TillReconciliation_Confirm",
                    .Parameters = parameters,
                    .ProcType = ProcType.PROCESS
                }

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Framework.Connection
                Dim cmd As New SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks

                Try

                    _infoMessage = New StringBuilder
                    ' A failed open is turned into an exception so the general Catch finalises the
                    ' result with the connection error.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessTillReconciliation_Confirm)
                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)

                    ' The handler is attached before execution so messages printed by the
                    ' procedure are captured, and it is detached again in the Finally block.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()

                    ' A null output is checked first because casting DBNull.Value to Integer?
                    ' would throw, so a null ID becomes Nothing.
                    If cmd.Parameters("@TillReconciliationID").Value Is DBNull.Value Then
                        result.ReturnValue = Nothing
                    Else
                        result.ReturnValue = CType(cmd.Parameters("@TillReconciliationID").Value, Integer?)
                    End If

                    ' Finalise takes a general exception in its fourth argument and a SqlException
                    ' in its fifth, and the two Catch blocks below follow that order.
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch SQLEx As SqlException

                    result.Finalise(webUserName, startTicks, Nothing, Nothing, SQLEx, False)

                Catch Ex As Exception

                    result.Finalise(webUserName, startTicks, Nothing, Ex, Nothing, False)

                Finally

                    result.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Cache expiry sits in Finally, so the list caches are cleared even when the
                    ' confirm fails.
                    CacheExpiry.ExpireProcessRelatedCache()

                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()

                End Try

                Return result
            Finally
                ' The hourglass is hidden in the outer Finally, so it is hidden even when building
                ' the parameter or opening the connection throws.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try
        End Function

        'Capture InfoMessage event and convert to string so that non error return messages i.e. PRINT, RAISERROR can be handled
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            ' Each message goes on its own line, so several messages from one call stay apart in
            ' Information.
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    Public Class CacheExpiry

        Public Shared Sub ExpireProcessRelatedCache()

            RENNONOR.DataLayer.TillReconciliation.CacheItemList.Clear()
            RENNONOR.DataLayer.TillReconciliation_List.CacheItemList.Clear()

        End Sub

    End Class

End Namespace
