' Runs the parameterless usp_ProcessSage_PopulateExportJournal stored procedure and returns a
' ProcResult with its timing, any caught exception and the informational messages from the server.
' Execute subscribes Proc_InfoMessage to the connection's InfoMessage event before running the
' procedure. Its Finally copies the text into Information, unsubscribes, expires the
' journal-related caches and closes the connection, and the outer Finally hides the hourglass.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.Sage_PopulateExportJournal
Public Class API

#Region "Members"
	Private ReadOnly _appDbCredentials As AppDBCredentials
	''' <summary>
	''' Reset at the start of each Execute, so Information never mixes messages from separate calls.
	''' It belongs to the instance and is shared by every call on it.
	''' </summary>
	Private _infoMessage As System.Text.StringBuilder
#End Region

	Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem) = New BlockingCollection(Of Framework.CacheItem)
	Friend Property CacheName As String = "Sage_PopulateExportJournal"

	' override the default item accesser so we can check if the item exists before asking for it in code (allows us to avoid exceptions raised by missing items (bad for performance))
	Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			' True when at least one cached item has this ID, so a duplicated ID also gives True.
			Return (From item In CacheItemList Where item.CacheItemID = id).Any()
		End Get
	End Property
#Region "Constructors"
	Public Sub New(ByVal appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

#End Region

#Region "Public Methods"
' process
		Public Function Execute(
							) As Framework.ProcResult

			' No parameters are sent to the journal procedure, so this list remains empty
			' throughout.
			Dim parameters As New List(Of SqlParameter)
			Dim webUserName As String = Nothing
            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

			Try
				Dim procResult As New Framework.ProcResult With {
					.ProcName = "usp_ProcessSage_PopulateExportJournal",
					.RootName = "Sage_PopulateExportJournal",
					.Parameters = parameters,
					.ProcType = Constants.Enums.ProcType.PROCESS
				}

				QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

				Dim conn As New Framework.Connection
				Dim cmd As New SqlCommand
				Dim startTicks As Long = Date.Now.Ticks

				Try
					' Assigned first in the inner Try, so even when the open throws, Information
					' receives an empty builder instead of Nothing.
					_infoMessage = New System.Text.StringBuilder
					If Not (conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then Throw New Exception(conn.ConnectionError)

					cmd.Connection = conn.Conn
					cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSage_PopulateExportJournal)
                    cmd.CommandText = procResult.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray())

                    ' Subscribed after the command has its connection and before it runs, so every
                    ' message the procedure raises is captured.
                    AddHandler cmd.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)

                    cmd.ExecuteNonQuery()
                    ' capture the timing for reporting
                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)

                Catch ex As Exception
                    procResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

                Finally
                    ' Reached on both success and failure, so partial output before an error is
                    ' kept. cmd.Connection is Nothing only when the open failed, and the check
                    ' below skips unsubscribing then.
                    procResult.Information = _infoMessage

                    '
                    ' remove the event handler
                    '
                    If (Not cmd.Connection Is Nothing) Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    '
                    'clear relevant caches
                    '
                    CacheExpiry.ExpireProcessRelatedCache()

                    If (Not conn Is Nothing) Then conn.CloseConn()
                    conn.Dispose()

                End Try

                Return procResult

            Finally
                QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function
		''' <summary>
		''' Appends each message the server sends during the journal run as one line.
		''' </summary>
		Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)

			_infoMessage.AppendLine(e.Message)

		End Sub


#End Region

End Class
End Namespace
