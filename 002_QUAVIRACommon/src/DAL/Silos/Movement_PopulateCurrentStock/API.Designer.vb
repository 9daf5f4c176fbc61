Option Strict On
Option Explicit On
Option Infer Off

Imports QUAVIRA.Common.Extensions
Imports QUAVIRA.Common.DAL.Extensions
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Constants
Imports QUAVIRA.Common.DAL.Framework
Imports System.Data.SqlClient
Imports System.Text

Namespace DAL.Silos.Movement_PopulateCurrentStock

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList() As System.Collections.Concurrent.BlockingCollection(Of CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName() As String = "Movement_PopulateCurrentStock"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional ClientID As Int32? = Nothing,
                            Optional LocationID As Int32? = Nothing,
                            Optional ProductID As Int32? = Nothing,
                            Optional PurchaseOrderID As Int32? = Nothing,
                            Optional StockLocationID As Int32? = Nothing,
                            Optional IsScheduled As Boolean = False) As ProcResult

        Dim parameters As New List(Of System.Data.SqlClient.SqlParameter)()
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            ' Create parameters
            parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, ProductID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("IsScheduled", SqlDbType.Bit, ParameterDirection.Input, IsScheduled))

            Dim result As New ProcResult With {
                .ProcName = "usp_ProcessMovement_PopulateCurrentStock",
                .RootName = "Movement_PopulateCurrentStock",
                .Parameters = parameters,
                .ProcType = Constants.Enums.ProcType.PROCESS
            }

            ' Create and open the database connection and then create command
            RENNONOR.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection()
            Dim cmd As New SqlCommand()
            Dim startTicks As Long = DateTime.Now.Ticks

            Try
                _infoMessage = New StringBuilder()
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessMovement_PopulateCurrentStock)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(parameters.ToArray())

                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                ' Execute the command
                cmd.ExecuteNonQuery()
                result.Finalise(webUserName, startTicks)

            Catch ex As SqlException
                result.Finalise(webUserName, startTicks, , , ex)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, , ex)
            Finally
                result.Information = _infoMessage
                If Not cmd.Connection Is Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                CacheExpiry.ExpireProcessRelatedCache()
                If Not conn Is Nothing Then conn.CloseConn()
                conn.Dispose()

            End Try
            Return result
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub
End Class
End Namespace
