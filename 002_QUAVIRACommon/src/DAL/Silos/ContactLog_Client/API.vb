' Saves a client contact log entry through the usp_SaveContactLog_Client stored procedure and
' reports the outcome as a ProcResult. Save opens its own connection from the credentials given to
' the constructor and sends twelve parameters. It then reads back the ContactLogID that the
' procedure writes into its in-out parameter. Once the procedure has been attempted, it clears the
' related caches through CacheExpiry, and it always hides the busy indicator it showed.
' CacheItemList and CacheExists give other code a store of cached items keyed by CacheItemID.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.ContactLog_Client
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "ContactLog_Client"
        ''' <summary>
        ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
            Get
                ' Scans the whole collection on each call, so the cost grows with the number of
                ' cached items.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Failures while connecting or running the procedure are not thrown to the caller;
        ''' Finalise records them in the returned ProcResult. An exception before the inner Try,
        ''' such as one raised while building parameters, does leave the method, and the outer
        ''' Finally still hides the hourglass.
        ''' </summary>
        Public Function Save(ByVal ActionByUID As Integer?, ByVal ActionDate As Date?, ByVal ActionPriorityID As Integer?, ByVal AddedByUID As Integer?, ByVal AddedDateTime As Date?, ByVal ClientID As Integer?, ByVal CompletedByUID As Integer?, ByVal CompletedDateTime As Date?, ByVal ContactLogID As Integer?, ByVal ContactName As String, ByVal Notes As String, ByVal Subject As String) As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                parameters.Add(ParameterHelper.CreateParameter("ActionByUID", SqlDbType.Int, ParameterDirection.Input, ActionByUID))
                parameters.Add(ParameterHelper.CreateParameter("ActionDate", SqlDbType.Date, ParameterDirection.Input, ActionDate))
                parameters.Add(ParameterHelper.CreateParameter("ActionPriorityID", SqlDbType.Int, ParameterDirection.Input, ActionPriorityID))
                parameters.Add(ParameterHelper.CreateParameter("AddedByUID", SqlDbType.Int, ParameterDirection.Input, AddedByUID))
                parameters.Add(ParameterHelper.CreateParameter("AddedDateTime", SqlDbType.DateTime, ParameterDirection.Input, AddedDateTime))
                parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                parameters.Add(ParameterHelper.CreateParameter("CompletedByUID", SqlDbType.Int, ParameterDirection.Input, CompletedByUID))
                parameters.Add(ParameterHelper.CreateParameter("CompletedDateTime", SqlDbType.DateTime, ParameterDirection.Input, CompletedDateTime))
                ' InputOutput lets the caller pass an existing ID in and lets the procedure write
                ' the saved ID back; that value becomes the result's ReturnValue below.
                parameters.Add(ParameterHelper.CreateParameter("ContactLogID", SqlDbType.Int, ParameterDirection.InputOutput, ContactLogID))
                parameters.Add(ParameterHelper.CreateParameter("ContactName", SqlDbType.VarChar, ParameterDirection.Input, ContactName))
                parameters.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
                parameters.Add(ParameterHelper.CreateParameter("Subject", SqlDbType.VarChar, ParameterDirection.Input, Subject))

                Dim result As New ProcResult With {
                    .ProcName = "usp_SaveContactLog_Client",
                    .RootName = "ContactLog_Client",
                    .Parameters = parameters,
                    .ProcType = Enums.ProcType.SAVE
                }

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Framework.Connection
                ' Taken before the connection opens, so the elapsed time given to Finalise covers
                ' connecting as well as running the procedure.
                Dim startTicks As Int64 = DateTime.Now.Ticks
                Try
                    ' A failed open becomes a plain Exception carrying the connection's error
                    ' text, which the general Catch records in the result.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    Dim cmd As New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveContactLog_Client),
                        .CommandText = result.ProcName
                    }
                    cmd.Parameters.AddRange(parameters.ToArray)
                    cmd.ExecuteNonQuery()

                    ' A null output counts as a failure and goes to the general Catch, so
                    ' ReturnValue stays unset; otherwise the boxed integer is unwrapped into
                    ' Integer?.
                    If cmd.Parameters("@ContactLogID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ContactLogID")

                    result.ReturnValue = DirectCast(cmd.Parameters("@ContactLogID").Value, Integer?)

                    result.Finalise(webUserName, startTicks)

                Catch ex As SqlException
                    ' SqlException is caught first and handed to Finalise in a different argument
                    ' position from other exceptions, which keeps database errors apart in the
                    ' result.
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, Nothing, ex)
                Finally
                    '--- as we are expecting to use this as a creator we expire all saved related objects
                    CacheExpiry.ExpireSaveRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try
                Return result
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
    End Class
End Namespace
