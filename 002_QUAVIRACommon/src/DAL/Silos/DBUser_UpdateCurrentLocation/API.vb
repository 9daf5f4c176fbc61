Imports QUAVIRA.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Interfaces
Imports System.Runtime.CompilerServices
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Silos.CommonProcs

Namespace DAL.Silos.DBUser_UpdateCurrentLocation

    ''' <summary>Updates the current location for a user, i.e. when they log in, log out and switch locations</summary>
    Public Class API

#Region " Private Fields "
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As Text.StringBuilder
#End Region

#Region " Constructor "
        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

#Region "Execute"

        ''' <summary>Updates the current location for a user, i.e. when they log in, log out and switch locations</summary>
        Public Function Execute(Optional ByVal CurrentLocationID As Integer? = Nothing, Optional ByVal DBUserID As Integer? = Nothing) As ProcResult

            Dim Parameters As New List(Of Data.SqlClient.SqlParameter)
            Dim webUserName As String = Nothing

            ' Activity time is stamped before anything runs, so it updates even when the call
            ' fails.
            RENNONOR.LastActivityDateTime = Date.Now

            Try

                Parameters.Add(ParameterHelper.CreateParameter("CurrentLocationID", SqlDbType.Int, ParameterDirection.Input, CurrentLocationID))
                Parameters.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))

                Dim Result As New ProcResult With {.ProcName = "usp_ProcessDBUser_UpdateCurrentLocation",
                                                   .RootName = "DBUser_UpdateCurrentLocation",
                                                   .Parameters = Parameters,
                                                   .ProcType = Enums.ProcType.PROCESS}

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As New SqlClient.SqlCommand
                ' Start ticks are handed to Finalise, which receives them alongside the outcome.
                Dim startTicks As Long = Date.Now.Ticks

                Try

                    ' A fresh builder per call keeps messages from earlier calls out of this
                    ' result.
                    _infoMessage = New Text.StringBuilder()

                    'establish db connection
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    cmd.Connection = conn.Conn
                    cmd.CommandType = System.Data.CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessDBUser_UpdateCurrentLocation)
                    cmd.CommandText = Result.ProcName
                    cmd.Parameters.AddRange(Parameters.ToArray)

                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()

                    Result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                    '-------------------------------------------------------------------------------------------------------------------------------
                    'record any failure information
                Catch ex As SqlClient.SqlException
                    ' Server errors go into a different Finalise argument from other exceptions,
                    ' and neither is rethrown, so callers must inspect the returned ProcResult for
                    ' failure.
                    Result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    Result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                    '-------------------------------------------------------------------------------------------------------------------------------
                Finally

                    'capture the Information Message
                    Result.Information = _infoMessage

                    'clear the db info message event handler and close the connection
                    If cmd.Connection IsNot Nothing Then
                        ' Detaching stops the connection from holding a reference to this instance
                        ' and calling it back after Execute returns.
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' This runs in Finally, so related cached data is expired even when the
                    ' procedure fails or the connection cannot be opened.
                    CacheExpiry.ExpireProcessRelatedCache()

                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()

                End Try

                Return Result

            Finally

                ' The outer Finally hides the hourglass on every exit path, including exceptions
                ' raised while building parameters.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As Data.SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

#Region "Cache"

        ''' <summary>List of cache items assoicated with this proc call</summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "DBUser_UpdateCurrentLocation"

        ''' <summary>Returns whether an item was found in cache. Accessed using the item ID. Not applicable to list procs</summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return (From item In CacheItemList Where item.CacheItemID = id).Any()
            End Get
        End Property

#End Region

    End Class

End Namespace
