' Runs the usp_SaveSage_ImportTransaction stored procedure with seven caller-supplied values and
' reports the outcome in a ProcResult instead of throwing. Save builds the input parameters, opens
' a connection from the credentials held since construction, runs the procedure and records
' success or the caught exception through Finalise. Once execution has started, the save-related
' cache expiry and the connection close run whatever the result. The outer Finally hides the
' hourglass on every exit.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework

Namespace DAL.Silos.Sage_ImportTransaction
Public Class API

#Region "Members"
	''' <summary>
	''' Set once in the constructor; every Save opens its connection with this server, database and
	''' login.
	''' </summary>
	Private ReadOnly _appDbCredentials As AppDBCredentials
#End Region

	Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem) = New BlockingCollection(Of Framework.CacheItem)
	Friend Property CacheName As String = "Sage_ImportTransaction"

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
' save
		Public Function Save(
							ByVal ACCOUNT_REF As String,
							ByVal DETAILS As String,
							ByVal FIRST_SPLIT As Integer?,
							ByVal INTERNAL_REF As String,
							ByVal INV_REF As String,
							ByVal RECORDNUMBER As Integer?,
							ByVal TYPE As Integer?
							) As Framework.ProcResult

			' Filled in order from ACCOUNT_REF to TYPE. The same list is stored on the ProcResult
			' and its array is added to the command, so both report the same parameters.
			Dim parameters As New List(Of SqlParameter)
			' Stays Nothing and is passed as the user name to every Finalise call.
			Dim webUserName As String = Nothing
            QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now

			Try
				' The nullable Integer arguments reach CreateParameter as they are, so a missing
				' value arrives as Nothing. An exception thrown while building parameters is not
				' caught here and goes to the caller.
				parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ACCOUNT_REF", SqlDbType.VarChar, ParameterDirection.Input, ACCOUNT_REF))
				parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DETAILS", SqlDbType.VarChar, ParameterDirection.Input, DETAILS))
				parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("FIRST_SPLIT", SqlDbType.Int, ParameterDirection.Input, FIRST_SPLIT))
				parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("INTERNAL_REF", SqlDbType.VarChar, ParameterDirection.Input, INTERNAL_REF))
				parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("INV_REF", SqlDbType.VarChar, ParameterDirection.Input, INV_REF))
				parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("RECORDNUMBER", SqlDbType.Int, ParameterDirection.Input, RECORDNUMBER))
				parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TYPE", SqlDbType.Int, ParameterDirection.Input, TYPE))

				Dim procResult As New Framework.ProcResult With {
					.ProcName = "usp_SaveSage_ImportTransaction",
					.RootName = "Sage_ImportTransaction",
					.Parameters = parameters,
					.ProcType = Constants.Enums.ProcType.SAVE
				}

				QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

				Dim conn As New Framework.Connection
                Dim cmd As SqlCommand

				' Taken before the connection opens, so the time Finalise reports covers opening
				' the connection as well as running the procedure.
				Dim startTicks As Long = Date.Now.Ticks

				Try
					' A failed open becomes an ordinary Exception carrying ConnectionError, so it
					' lands in the general catch below, not the SqlException one.
					If Not (conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then Throw New Exception(conn.ConnectionError)

                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveSage_ImportTransaction),
                        .CommandText = procResult.ProcName
                    }
                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()
                    ' capture the timing for reporting
                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
					' A SqlException goes in the fifth Finalise slot and any other exception in
					' the fourth, so callers can tell database errors from others. Neither is
					' rethrown.
					procResult.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)

				Catch ex As Exception
					procResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

				Finally
                    'clear relevant caches
                    CacheExpiry.ExpireSaveRelatedCache()

                    If (Not conn Is Nothing) Then conn.CloseConn()
                    conn.Dispose()

                End Try

                Return procResult

            Finally
                QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

#End Region

End Class
End Namespace
