' Runs the stored procedure usp_ProcessSupplierPrice_Commit with no parameters and returns the
' outcome as a ProcResult. Execute opens a connection from the credentials given to the
' constructor. Proc_InfoMessage gathers the server's info messages into a StringBuilder, and
' Finalise records either success or the caught exception. Whatever the outcome, Execute then
' clears the related caches through CacheExpiry and closes the connection. The busy indicator is
' shown on entry and hidden on exit.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.DAL.Silos.SupplierPrice_Commit.CacheExpiry

Namespace DAL.Silos.SupplierPrice_Commit
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As System.Text.StringBuilder

        Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True when at least one cached item has this ID, so a duplicated ID also gives
                ' True.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            CacheItemList = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
            CacheName = "SupplierPrice_Commit"

            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute() As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                ' The empty parameters list is the same object handed to ProcResult and later
                ' added to the command, so the procedure receives no arguments.
                Dim procResult As New ProcResult With {.ProcName = "usp_ProcessSupplierPrice_Commit", .RootName = "SupplierPrice_Commit", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.PROCESS}

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim Conn As New Framework.Connection
                Dim cmd As New SqlClient.SqlCommand
                Dim startTicks As Long = Date.Now.Ticks

                Try
                    ' Reset on each call before the handler is attached. It is an instance field,
                    ' so it holds the messages of the latest Execute on this instance.
                    _infoMessage = New System.Text.StringBuilder
                    ' A failed open becomes a plain Exception carrying ConnectionError. It is
                    ' caught by the general handler below, so Finalise receives it in the non-SQL
                    ' exception slot.
                    If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw (New Exception(Conn.ConnectionError))
                    End If

                    cmd.Connection = Conn.Conn
                    cmd.CommandType = Data.CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSupplierPrice_Commit)
                    cmd.CommandText = procResult.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)
                    ' Attached before ExecuteNonQuery so that messages raised during the run are
                    ' collected; the Finally block detaches it.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SqlException is caught before Exception because it derives from it; the two
                    ' kinds go into different Finalise argument slots.
                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    procResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    procResult.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Called unqualified through the Imports of CacheExpiry. Because it sits in
                    ' Finally, the caches are cleared after a failed run as well as a successful
                    ' one.
                    ExpireProcessRelatedCache()
                    If IsNothing(Conn) = False Then Conn.CloseConn()
                    Conn.Dispose()
                End Try

                Return procResult

            Finally
                ' The outer Finally hides the indicator even if an exception escapes the inner
                ' Finally.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class
End Namespace
