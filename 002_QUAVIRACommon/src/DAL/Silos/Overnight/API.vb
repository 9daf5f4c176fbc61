' Runs the overnight processing stored procedure against the database named by the credentials
' passed to the constructor, then expires the process-related caches. Execute opens a connection,
' collects server info messages through Proc_InfoMessage into the _infoMessage field while the
' proc runs, and finalises a ProcResult with either success or the caught exception. The field is
' shared between Execute and the handler, and each call replaces it, so one instance holds one
' message buffer at a time.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.Overnight

   Public Class API

#Region "Private Non-Shared Properties"

      ''' <summary>
      ''' Set once in the constructor and read only when Execute opens its connection.
      ''' </summary>
      Private ReadOnly _appDbCredentials As AppDBCredentials

      ''' <summary>
      ''' Replaced at the start of each Execute, appended to by Proc_InfoMessage, and handed to the
      ''' result as the same StringBuilder instance.
      ''' </summary>
      Private _infoMessage As StringBuilder

#End Region

#Region "Cache Properties"

      ''' <summary>
      ''' The cached items for this silo, searched by CacheExists.
      ''' </summary>
      Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

      Friend Property CacheName As String = "Overnight"

      ''' <summary>
      ''' Default property, so indexing an instance by an ID, as in api(42), reports whether
      ''' CacheItemList holds an item with CacheItemID 42; every read scans the list.
      ''' </summary>
      Default Public ReadOnly Property CacheExists(id As Long) As Boolean
         Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
         End Get
      End Property

#End Region


      ' Constructors

      Public Sub New(appDbCredentials As AppDBCredentials)
         _appDbCredentials = appDbCredentials
      End Sub


      ''' <summary>
      ''' Errors are recorded on the returned ProcResult rather than thrown: a SqlException goes to
      ''' the fifth Finalise argument and any other exception to the fourth.
      ''' </summary>
      Public Function Execute() As ProcResult
         Dim result As ProcResult
         Dim parameters As New List(Of SqlParameter)

         Dim webUserName As String = Nothing

         RENNONOR.LastActivityDateTime = DateTime.Now
         Try
            ' The parameter list stays empty, so the proc is called with no arguments.
            result = New ProcResult With {.ProcName = "usp_System_ProcessOvernight", .RootName = "Overnight", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.PROCESS}

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn = New Framework.Connection
            Dim cmd As New SqlClient.SqlCommand

            ' Captured before the connection opens, so the timing given to Finalise includes
            ' connect time.
            Dim startTicks As Long = DateTime.Now.Ticks
            Try
               ' Initialise the StringBuilder so we collect any InfoMessages, then hook up a method to handle the event
               _infoMessage = New StringBuilder()
               ' A failed open becomes an ordinary Exception carrying ConnectionError, which the
               ' general Catch below records.
               If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                  Throw New Exception(conn.ConnectionError)
               End If

               cmd.Connection = conn.Conn
               cmd.CommandType = CommandType.StoredProcedure
               cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessOvernight)
               cmd.CommandText = result.ProcName
               cmd.Parameters.AddRange(parameters.ToArray())

               AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

               ' Run the proc
               cmd.ExecuteNonQuery()

               result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
            Catch e As SqlClient.SqlException
               result.Finalise(webUserName, startTicks, Nothing, Nothing, e, False)
            Catch e As Exception
               result.Finalise(webUserName, startTicks, Nothing, e, Nothing, False)
            Finally
               ' Store any InfoMessage(s) before we unhook the method
               result.Information = _infoMessage

               If cmd.Connection IsNot Nothing Then
                  RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
               End If

               ' Clear all cache groups allowing new values to be calculated
               CacheExpiry.ExpireProcessRelatedCache()

               If conn IsNot Nothing Then conn.CloseConn()
               conn.Dispose()
            End Try

            Return result
         Finally
            ' The hourglass is hidden even when an exception escapes the inner Finally.
            RENNONOR.HideDALHourGlass?.Invoke()
         End Try
      End Function

#Region "Events Handlers"

      ''' <summary>
      ''' Handles the connection's InfoMessage event while the proc runs; each message goes on its
      ''' own line.
      ''' </summary>
      Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlInfoMessageEventArgs)
         ' Add each message to the StringBuilder
         _infoMessage.AppendLine(e.Message)
      End Sub

#End Region

   End Class

End Namespace
