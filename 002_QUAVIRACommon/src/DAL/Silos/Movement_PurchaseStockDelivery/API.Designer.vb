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

Namespace DAL.Silos.Movement_PurchaseStockDelivery

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList() As System.Collections.Concurrent.BlockingCollection(Of CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName() As String = "Movement_PurchaseStockDelivery"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional DeliveryFromDate As DateTime? = Nothing,
                            Optional DeliveryLocationID As Int32? = Nothing,
                            Optional DeliveryQty As Decimal? = Nothing,
                            Optional DeliveryRotationNo As String = Nothing,
                            Optional DeliveryStockLocationID As Int32? = Nothing,
                            Optional DeliveryToDate As DateTime? = Nothing,
                            Optional FaultyQty As Decimal? = Nothing,
                            Optional NonDeliveryQty As Decimal? = Nothing,
                            Optional Notes As String = Nothing,
                            Optional PurchaseOrderID As Int32? = Nothing,
                            Optional PurchaseOrderLineID As Int32? = Nothing,
                            Optional PurchaseOrderNo As Int32? = Nothing,
                            Optional RejectQty As Decimal? = Nothing,
                            Optional SupplierID As Int32? = Nothing) As ProcResult

        Dim parameters As New List(Of System.Data.SqlClient.SqlParameter)()
        Dim webUserName As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            ' Create parameters
            parameters.Add(Helpers.ParameterHelper.CreateParameter("DeliveryFromDate", SqlDbType.Date, ParameterDirection.Input, DeliveryFromDate))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("DeliveryLocationID", SqlDbType.Int, ParameterDirection.Input, DeliveryLocationID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("DeliveryQty", SqlDbType.Decimal, ParameterDirection.Input, DeliveryQty))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("DeliveryRotationNo", SqlDbType.[VarChar], ParameterDirection.Input, DeliveryRotationNo))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("DeliveryStockLocationID", SqlDbType.Int, ParameterDirection.Input, DeliveryStockLocationID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("DeliveryToDate", SqlDbType.Date, ParameterDirection.Input, DeliveryToDate))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("FaultyQty", SqlDbType.Decimal, ParameterDirection.Input, FaultyQty))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("NonDeliveryQty", SqlDbType.Decimal, ParameterDirection.Input, NonDeliveryQty))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.[VarChar], ParameterDirection.Input, Notes))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.InputOutput, PurchaseOrderID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("PurchaseOrderLineID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderLineID))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("PurchaseOrderNo", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderNo))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("RejectQty", SqlDbType.Decimal, ParameterDirection.Input, RejectQty))
            parameters.Add(Helpers.ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))

            Dim result As New ProcResult With {
                .ProcName = "usp_ProcessMovement_PurchaseStockDelivery",
                .RootName = "Movement_PurchaseStockDelivery",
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
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessMovement_PurchaseStockDelivery)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(parameters.ToArray())

                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                ' Execute the command
                cmd.ExecuteNonQuery()
                If cmd.Parameters("@PurchaseOrderID").Value Is DBNull.Value Then result.ReturnValue = CType(Nothing, Int32?) Else result.ReturnValue = CType(cmd.Parameters("@PurchaseOrderID").Value, Int32?)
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
