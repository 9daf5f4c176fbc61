Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports System.Collections.Concurrent

Namespace DAL.Silos.Sage_ImportClearTables
    ''' <summary>
    ''' Runs the proc that empties the import staging tables. Each call opens and closes its own
    ''' connection and returns the outcome in a ProcResult.
    ''' </summary>
    Public Class API
#Region "Service Infrastructure"
        Private ReadOnly _appDbCredentials As AppDBCredentials
#Region "Info Message Handler"
        Private _infoMessage As System.Text.StringBuilder

#End Region

#End Region

#Region "Cache"
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Sage_ImportClearTables"

        ''' <summary>
        ''' Default property, so api(id) can be used. True when at least one cached item has this
        ''' ID, so a duplicated ID also gives True.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In Me.CacheItemList Where item.CacheItemID = id).Any()
            End Get
        End Property
#End Region

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Errors from opening the connection or running the proc are recorded in the returned
        ''' ProcResult. Anything thrown before the inner Try reaches the caller instead, though the
        ''' hour glass is still hidden.
        ''' </summary>
        Public Function Execute() As ProcResult
            Dim Parameters As List(Of SqlParameter) = New List(Of SqlParameter)()
            Dim webUserName As String = Nothing

            'Ensure that the last activity time is set so we can determine if the app has gone passive.
            RENNONOR.LastActivityDateTime = Date.Now

            Dim result As ProcResult = Nothing
            Try

                'Add parameters...
                'None needed.

                'Build the proc result spec.
                '------------------------------------------------------------------------------------------------------
                result = New ProcResult() With {.ProcName = "usp_ProcessSage_ImportClearTables", .RootName = "Sage_ImportClearTables", .Parameters = Parameters, .ProcType = Constants.Enums.ProcType.PROCESS}

                'Show the hour glass.
                If RENNONOR.ShowDALHourGlass IsNot Nothing Then RENNONOR.ShowDALHourGlass.Invoke()

                '*** Process database operation *****************************************************************************
                Dim conn As New Framework.Connection
                Dim cmd As SqlCommand = New SqlCommand
                ' Taken before the connection is opened, so the recorded duration includes
                ' connecting. Ticks are 100 ns, so one second is 10,000,000 ticks.
                Dim startTicks As Long = Date.Now.Ticks
                Try
                    'Initialise info message handler
                    _infoMessage = New System.Text.StringBuilder
                    ' A failed open is turned into an exception so the general Catch records the
                    ' connection error in the result like any other failure.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        'Throwing an error here will result in the catch block being hit.
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSage_ImportClearTables)
                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(Parameters.ToArray)

                    ' Attached only after the builder is replaced, so this call's messages are
                    ' never appended to text from an earlier call.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                Catch sqlEx As SqlException
                    result.Finalise(webUserName, startTicks, , , sqlEx, False)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, , ex, , False)
                Finally
                    'Retrieve info messages for result
                    result.Information = _infoMessage

                    'Remember to remove the info message handler so that:
                    'a. The base connection goes out of scpe and clean up correctly.
                    'b. The underlying costing model properties are not polutted.
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    '*** No results to map...  ie: PROCESS ******************************************************************
                    ' (proc does not return a record set and therefore there is nothing to map from the result set)

                    'Expire cache. 
                    CacheExpiry.ExpireProcessRelatedCache()

                    'Close the connection.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try
                '************************* *** *** *** *** *** *** *** *** *** *** *** *** *** *** *** *** *** *** *** ***

                Return result
            Finally

                'Hide the hour glass.
                If RENNONOR.HideDALHourGlass IsNot Nothing Then RENNONOR.HideDALHourGlass.Invoke()

            End Try
        End Function

#Region "Info Handler"
        ''' <summary>
        ''' Handles info messages from the proc call
        ''' </summary>
        ''' <param name="sender">
        ''' The parent sqlcommand object.
        ''' </param>
        ''' <param name="e">
        ''' SqlInfoMessageEventArgs from which info messages can be obtained
        ''' </param>
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
            ' Raised by the connection while the proc runs. Each server message, such as PRINT
            ' output, becomes one line of the result's Information.
            _infoMessage.AppendLine(e.Message)
        End Sub
#End Region
    End Class

End Namespace
