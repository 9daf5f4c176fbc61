Imports System.Collections.Concurrent
Imports System.Text
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.BondedStockSaleSummary_Populate

    ''' <summary>
    ''' Runs the summary rebuild procedure. The dependent caches are cleared after every run,
    ''' whether it succeeds or fails.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' A new builder is created on each Execute. Proc_InfoMessage appends to whichever builder
        ''' is current at that moment.
        ''' </summary>
        Private _infoMessage As StringBuilder

        ''' <summary>
        ''' Includes collection of CacheItems
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        ''' <summary>
        ''' Checks collection of CacheItems for existence of CacheItem
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return (From item In CacheItemList
                        Where item.CacheItemID = id).Any()
            End Get
        End Property

        ''' <summary>
        ''' Name of Cache for reporting purposes
        ''' </summary>
        Friend Property CacheName As String = "BondedStockSaleSummary_Populate"

        Public Function Execute() As ProcResult

            ' The procedure takes no parameters, so this list stays empty.
            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            ' Update the Last Activity DateTime as user is performing an Activity
            RENNONOR.LastActivityDateTime = DateTime.Now()

            ' The outer Finally hides the hourglass on every path, including a failed connection
            ' open.
            Try

                ' Get the Process object and set the Procedure Parameters etc
                Dim result = New ProcResult With {.ProcName = "usp_ProcessBondedStockSaleSummary_Populate",
                                                  .RootName = "BondedStockSaleSummary_Populate",
                                                  .Parameters = parameters,
                                                  .ProcType = Constants.Enums.ProcType.PROCESS}
                ' Display the HourGlass Cursor
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' Instantiate a new Connection object
                Dim connection As New Connection

                ' Instantiate a new Command object
                Dim cmd As New SqlCommand

                ' Get the Start DateTime
                Dim startTicks As Long = DateTime.Now.Ticks


                ' Connection and SQL failures are recorded on the result rather than thrown, so
                ' Execute returns a result in every case.
                Try

                    _infoMessage = New StringBuilder
                    ' Open the Connection
                    If Not connection.OpenConn(_appDbCredentials.Server,
                                               _appDbCredentials.Database,
                                               _appDbCredentials.UserName,
                                               _appDbCredentials.Password) Then

                        ' The Connection Error will already have been logged
                        Throw New Exception(connection.ConnectionError)

                    End If


                    ' Setup the Command object with the Connection object, Procedure Parameters etc.
                    cmd.Connection = connection.Conn
                    cmd.CommandType = System.Data.CommandType.StoredProcedure
                    ' Replaces SqlCommand's 30-second default with the configured timeout, since a
                    ' rebuild can run longer.
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessBondedStockSaleSummary_Populate)
                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)


                    ' Setup the Info Message event
                    ' Attached before ExecuteNonQuery so that messages raised during the run are
                    ' captured.
                    AddHandler cmd.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)

                    ' Execute the Procedure and assign results to the Process object
                    cmd.ExecuteNonQuery()
                    result.Finalise(webUserName, startTicks)

                Catch ex As SqlException
                    ' SqlException must be caught before Exception. Otherwise the general handler
                    ' takes it and the SQL-specific argument stays Nothing.
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, Nothing, ex, Nothing)
                Finally

                    ' Feed back any info message
                    result.Information = _infoMessage

                    ' Remove info Event Handler from the Command object
                    If cmd.Connection IsNot Nothing Then
                        ' Detached so the connection holds no reference to this instance. The
                        ' cache expiry below also runs after a failed or partial rebuild.
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Expire all items from Cache related to Key DB Entities affected by Procedure
                    CacheExpiry.ExpireProcessRelatedCache()

                    ' Close Connection if open
                    If connection IsNot Nothing Then connection.CloseConn()

                    ' Dispose Connection
                    connection.Dispose()

                End Try

                ' Return result
                Return result

            Finally

                ' Remove the Hourglass Cursor
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            ' Writes one line per server message, in the order the messages arrive.
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
