' Runs usp_ProcessPurchaseOrder_OurDutyOnlyPurchase with a purchase order ID and a supplier ID,
' and reads back the new purchase order ID that the procedure writes to an in/out parameter.
' Execute opens a connection of its own and gathers the server's informational messages into
' _infoMessage through Proc_InfoMessage. It runs the procedure, copies the new ID into
' result.ReturnValue and records the outcome through Finalise. In its Finally block it detaches
' the handler, expires related caches and closes the connection. Failures are captured in the
' returned ProcResult, not thrown.
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR

Namespace DAL.Silos.PurchaseOrder_OurDutyOnlyPurchase
Public Class API

    ''' <summary>
    ''' Scans CacheItemList for an item with this CacheItemID. It returns False for an empty list
    ''' and True however many items match.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Any()
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional NewPurchaseOrderID As Integer? = Nothing, Optional PurchaseOrderID As Integer? = Nothing, Optional SupplierID As Integer? = Nothing) As ProcResult
        Dim parameters As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing

        LastActivityDateTime = Date.Now
        Try
            ' initialise the parameters
            parameters.Add(ParameterHelper.CreateParameter("NewPurchaseOrderID", SqlDbType.Int, ParameterDirection.InputOutput, NewPurchaseOrderID))
            parameters.Add(ParameterHelper.CreateParameter("PurchaseOrderID", SqlDbType.Int, ParameterDirection.Input, PurchaseOrderID))
            parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))

            Dim result = New ProcResult With {.ProcName = "usp_ProcessPurchaseOrder_OurDutyOnlyPurchase", .RootName = "PurchaseOrder_OurDutyOnlyPurchase", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.PROCESS}
            ShowDALHourGlass?.Invoke()

            ' open a connection ... don't use a transaction as SPs will create their own
            Dim conn As New Framework.Connection
            Dim cmd As New SqlClient.SqlCommand
            Dim startTicks As Long = Date.Now.Ticks
            Try
                _infoMessage = New Text.StringBuilder
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessPurchaseOrder_OurDutyOnlyPurchase)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(parameters.ToArray)

                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                cmd.ExecuteNonQuery()
                ' An output the procedure leaves NULL comes back as DBNull, which CType cannot
                ' convert to Integer?, so that case is mapped to Nothing. For example, a returned
                ' 1042 becomes ReturnValue 1042, and a NULL becomes Nothing. The lookup is by the
                ' exact name "@NewPurchaseOrderID".
                If cmd.Parameters("@NewPurchaseOrderID").Value Is DBNull.Value Then
                    result.ReturnValue = CType(Nothing, Integer?)
                Else
                    result.ReturnValue = CType(cmd.Parameters("@NewPurchaseOrderID").Value, Integer?)
                End If
                ' ReturnValue is set before Finalise. If an exception occurs, neither assignment
                ' runs and ReturnValue keeps whatever the new ProcResult started with.
                result.Finalise(webUserName, startTicks)

            Catch ex As SqlClient.SqlException
                result.Finalise(webUserName, startTicks, , , ex)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, , ex)
            Finally
                result.Information = _infoMessage
                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' This refers to the CacheExpiry class in this procedure's namespace, and it runs
                ' even when the procedure failed.
                CacheExpiry.ExpireProcessRelatedCache()
                conn?.CloseConn()
                conn.Dispose()
            End Try
            Return result
        Finally
            HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' This fires for informational messages raised on the connection while the command runs. Each
    ''' message becomes one line of _infoMessage, which Execute hands to result.Information.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "PurchaseOrder_OurDutyOnlyPurchase"

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Private _infoMessage As Text.StringBuilder

End Class
End Namespace
