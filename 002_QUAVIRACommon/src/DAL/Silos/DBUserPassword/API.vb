' Saves a database user's password by running a stored procedure and returns a ProcResult
' describing the outcome. Save builds the parameters, opens a connection with the credentials
' given at construction, runs the procedure and reads the DBUserID output back. Errors while
' connecting or executing are passed to procResult.Finalise rather than rethrown. Save-related
' cache is then expired and the connection closed, whether the save worked or not. CacheItemList
' and CacheExists let cache expiry look up cached items by ID.
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Framework
Imports System.Data.SqlClient
Imports System.Security.Principal

Namespace DAL.Silos.DBUserPassword
Public Class API

    ''' <summary>
    ''' Set once in the constructor and used only to open the connection in Save.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Used by the CacheExpiry class to clear Cache
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
    ''' <summary>
    ''' This is the cache key
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property CacheName As String = "DBUserPassword"

    ''' <summary>
    ''' Checks if the cache item linked to the supplied key exists
    ''' </summary>
    ''' <param name="id"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True when at least one cached item has this ID, so a duplicated ID also gives True.
            Return (From item In CacheItemList Where item.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Save(ByVal DBUserID As Integer?, ByVal UserPassword As String, ByVal WebUID As Integer?) As ProcResult
        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing

        QUAVIRA.Common.Helpers.RENNONOR.LastActivityDateTime = Date.Now
        Try

            ' InputOutput so the procedure can write the ID back; a DBNull result is treated as an
            ' error further down.
            parameters.Add(Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("UserPassword", SqlDbType.VarChar, ParameterDirection.Input, UserPassword))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            Dim procResult As ProcResult = New ProcResult() With {.ProcName = "usp_Permissions_SaveDBUserPassword", .RootName = "DBUserPassword", .IsHideParameterText = True, .Parameters = parameters, .ProcType = ProcType.SAVE}


            QUAVIRA.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As New Framework.Connection
            Dim cmd As SqlCommand
            Dim startTicks As Long = DateTime.Now.Ticks
            Try
                ' A False return becomes an exception carrying the connection error text, so the
                ' general Catch passes it to Finalise as a non-SQL error.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If

                cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = QUAVIRA.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_SaveDBUserPassword), .CommandText = procResult.ProcName}

                cmd.Parameters.AddRange(parameters.ToArray)
                cmd.ExecuteNonQuery()

                ' Throwing here sends control to the general Catch, so no ReturnValue is set.
                If cmd.Parameters("@DBUserID").Value Is DBNull.Value Then Throw New Exception("No value was returned for DBUserID")

                procResult.ReturnValue = DirectCast(cmd.Parameters("@DBUserID").Value, Integer?)
                procResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
            Catch ex As SqlException
                ' SqlException must be caught before Exception, because the general handler would
                ' otherwise catch it first; SQL errors go in the fifth argument and others in the
                ' fourth.
                procResult.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                procResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
            Finally
                ' Runs on success and on failure, so cached data is expired even when the save did
                ' not happen.
                CacheExpiry.ExpireSaveRelatedCache()
                If Not conn Is Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return procResult

        Finally
            ' The outer Finally hides the hourglass even if building the parameters throws before
            ' the inner Try is reached.
            QUAVIRA.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
