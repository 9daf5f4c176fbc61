' Runs the stored procedure usp_ProcessBondedPickList_ClientDutyOnlySale and returns a ProcResult
' holding the sales order ID the procedure writes back, along with timing, any error and the
' server's info messages. Execute builds the parameters and opens a Connection with the
' credentials passed to the constructor. It then hooks InfoMessage to Proc_InfoMessage, which
' appends each message to _infoMessage, and runs the command. In its Finally block it unhooks the
' handler, expires process-related caches and closes the connection. The hourglass callbacks
' bracket the whole call.
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient

Namespace DAL.Silos.BondedPickList_ClientDutyOnlySale
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of DAL.Framework.CacheItem)
    Friend Property CacheName As String = "BondedPickList_ClientDutyOnlySale"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True when at least one cached item has this ID, so a duplicated ID also gives True.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' An empty list gives False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    ''' <summary>
    ''' Created afresh in Execute before the handler is hooked, so Proc_InfoMessage never appends to
    ''' Nothing.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

    Public Function Execute(Optional ByVal BondedPickListID? As Integer = Nothing,
                            Optional SalesOrderID? As Integer = Nothing) As ProcResult

        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing
        Dim result As ProcResult

        ' This is set before any work, so a call that fails still counts as activity.
        RENNONOR.LastActivityDateTime = Date.Now

        Try
            parameters.Add(ParameterHelper.CreateParameter("BondedPickListID", SqlDbType.Int, ParameterDirection.Input, BondedPickListID))
            ' InputOutput lets the procedure replace the passed value with the sales order ID it
            ' returns.
            parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderID))
            result = New ProcResult With {
                .ProcName = "usp_ProcessBondedPickList_ClientDutyOnlySale",
                .RootName = "BondedPickList_ClientDutyOnlySale",
                .Parameters = parameters,
                .ProcType = Enums.ProcType.PROCESS
            }

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As New Connection, cmd As New SqlCommand
            Dim startTicks = Date.Now.Ticks
            Try
                _infoMessage = New Text.StringBuilder
                ' A failed open throws here and is caught by the general Exception handler below,
                ' so ProcResult records the connection error.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessBondedPickList_ClientDutyOnlySale)

                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(parameters.ToArray)
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                cmd.ExecuteNonQuery()

                ' A DBNull output becomes Nothing, and any other value is cast to Integer?.
                If cmd.Parameters("@SalesOrderID").Value Is DBNull.Value Then
                    result.ReturnValue = Nothing
                Else
                    result.ReturnValue = CType(cmd.Parameters("@SalesOrderID").Value, Integer?)
                End If

                result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
            Catch ex As SqlException
                ' SqlException is caught before the general Exception, so SQL errors go into their
                ' own argument slot of Finalise.
                result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
            Finally
                ' Info messages are attached, and caches expired, whether or not the procedure
                ' succeeded.
                result.Information = _infoMessage
                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return result
        Finally
            ' The outer Finally hides the hourglass even if building the parameters throws.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
