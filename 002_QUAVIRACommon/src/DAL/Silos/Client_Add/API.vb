' Runs the client-add stored procedure against the database named by the stored credentials and
' returns a ProcResult that carries timing, any error and the client ID the procedure reports
' back. Execute builds one parameter per argument, shows a busy indicator, opens a connection, and
' gathers server info messages through a handler for the length of the call. It then expires
' process-related cache and closes the connection. SQL and connection failures are recorded in the
' result rather than thrown. Separately, a thread-safe list of cache items can be queried by ID
' through the default property.
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Client_Add
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' BlockingCollection allows concurrent adds and reads; CacheExists scans it with LINQ,
        ''' which costs time in proportion to the item count.
        ''' </summary>
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Client_Add"

        ''' <summary>
        ''' Replaced with a new builder at the start of each Execute, so a returned result keeps its
        ''' own messages after later calls.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder
        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        ''' <summary>
        ''' Exceptions thrown while building parameters reach the caller, because the outer Try has
        ''' only a Finally; failures from the open or execute steps go into the result instead.
        ''' </summary>
        Public Function Execute(Optional Address1 As String = Nothing,
                                Optional Address2 As String = Nothing,
                                Optional Address3 As String = Nothing,
                                Optional ClientID As Integer? = Nothing,
                                Optional ClientName As String = Nothing,
                                Optional ClientTypeID As Integer? = Nothing,
                                Optional Country As String = Nothing,
                                Optional County As String = Nothing,
                                Optional EmailAddress As String = Nothing,
                                Optional FirstName As String = Nothing,
                                Optional HomePhone As String = Nothing,
                                Optional LastName As String = Nothing,
                                Optional MobilePhone As String = Nothing,
                                Optional OfficePhone As String = Nothing,
                                Optional Postcode As String = Nothing,
                                Optional TitleID As Integer? = Nothing,
                                Optional Town As String = Nothing,
                                Optional IsWWAgency As Boolean = False,
                                Optional SalesOrderID As Integer? = Nothing) As ProcResult
            Dim parameters As New List(Of SqlClient.SqlParameter)
            Dim webUserName As String = Nothing
            ' Stamped before any work, so the activity time moves on even when the call fails.
            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now
            Try
                parameters.Add(ParameterHelper.CreateParameter("Address1", SqlDbType.VarChar, ParameterDirection.Input, Address1))
                parameters.Add(ParameterHelper.CreateParameter("Address2", SqlDbType.VarChar, ParameterDirection.Input, Address2))
                parameters.Add(ParameterHelper.CreateParameter("Address3", SqlDbType.VarChar, ParameterDirection.Input, Address3))
                ' InputOutput lets the procedure write back a client ID, such as a newly created
                ' one, which is read after execution.
                parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.InputOutput, ClientID))
                parameters.Add(ParameterHelper.CreateParameter("ClientName", SqlDbType.VarChar, ParameterDirection.Input, ClientName))
                parameters.Add(ParameterHelper.CreateParameter("ClientTypeID", SqlDbType.Int, ParameterDirection.Input, ClientTypeID))
                parameters.Add(ParameterHelper.CreateParameter("Country", SqlDbType.VarChar, ParameterDirection.Input, Country))
                parameters.Add(ParameterHelper.CreateParameter("County", SqlDbType.VarChar, ParameterDirection.Input, County))
                parameters.Add(ParameterHelper.CreateParameter("EmailAddress", SqlDbType.VarChar, ParameterDirection.Input, EmailAddress))
                parameters.Add(ParameterHelper.CreateParameter("FirstName", SqlDbType.VarChar, ParameterDirection.Input, FirstName))
                parameters.Add(ParameterHelper.CreateParameter("HomePhone", SqlDbType.VarChar, ParameterDirection.Input, HomePhone))
                parameters.Add(ParameterHelper.CreateParameter("LastName", SqlDbType.VarChar, ParameterDirection.Input, LastName))
                parameters.Add(ParameterHelper.CreateParameter("MobilePhone", SqlDbType.VarChar, ParameterDirection.Input, MobilePhone))
                parameters.Add(ParameterHelper.CreateParameter("OfficePhone", SqlDbType.VarChar, ParameterDirection.Input, OfficePhone))
                parameters.Add(ParameterHelper.CreateParameter("Postcode", SqlDbType.VarChar, ParameterDirection.Input, Postcode))
                parameters.Add(ParameterHelper.CreateParameter("TitleID", SqlDbType.Int, ParameterDirection.Input, TitleID))
                parameters.Add(ParameterHelper.CreateParameter("Town", SqlDbType.VarChar, ParameterDirection.Input, Town))
                ' Not nullable and False by default, so a bit value is always sent.
                parameters.Add(ParameterHelper.CreateParameter("IsWWAgency", SqlDbType.Bit, ParameterDirection.Input, IsWWAgency))
                parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

                Dim result As New ProcResult With {
                    .ProcName = "usp_ProcessClient_Add",
                    .RootName = "Client_Add",
                    .Parameters = parameters,
                    .ProcType = Constants.Enums.ProcType.PROCESS
                }

                ' The null-conditional call skips this when no delegate is set; the outer Finally
                ' hides the indicator even if an exception escapes.
                QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As Framework.Connection = New Framework.Connection()
                Dim cmd As New SqlClient.SqlCommand
                ' Taken before the connection opens, so the elapsed time passed to Finalise
                ' includes connecting.
                Dim startTicks As Long = DateTime.Now.Ticks
                _infoMessage = New Text.StringBuilder()

                Try
                    ' OpenConn signals failure by returning False, so it is turned into an
                    ' exception that the generic Catch records with the connection's error text.
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    ' The timeout is looked up for this specific procedure rather than using a
                    ' fixed value.
                    cmd.CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClient_Add)
                    cmd.CommandText = result.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)
                    ' Attached before execution so messages printed during the procedure are
                    ' captured; detached again in the Finally.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()

                    ' The lookup key "@ClientID" must match the name the parameter ends up with,
                    ' or this indexer fails after the procedure has already run. DBNull becomes an
                    ' empty Integer?; for example, an output of 42 gives ReturnValue 42.
                    If cmd.Parameters("@ClientID").Value Is DBNull.Value Then
                        result.ReturnValue = New Integer?()
                    Else
                        result.ReturnValue = DirectCast(cmd.Parameters("@ClientID").Value, Integer?)
                    End If

                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlClient.SqlException
                    ' SqlException is caught before Exception so database errors go into their own
                    ' Finalise argument slot.
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Set in the Finally so server messages reach the result whether the call
                    ' succeeded or failed.
                    result.Information = _infoMessage
                    ' Connection is still Nothing if opening failed before it was assigned, so
                    ' there is no handler to remove.
                    If cmd.Connection IsNot Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Runs after every attempt, successful or not, so related cached data is
                    ' expired even when the add fails.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try
                Return result
            Finally
                QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class

End Namespace
