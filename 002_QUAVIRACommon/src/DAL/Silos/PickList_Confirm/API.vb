' Runs usp_ProcessPickList_Confirm for one PickListID and returns a ProcResult that also carries
' any messages the server sent while it ran. Execute attaches Proc_InfoMessage to the connection's
' InfoMessage event before running the command, and the handler appends each message to
' _infoMessage. In Finally, Execute copies the collected text to ProcResult.Information, detaches
' the handler and calls CacheExpiry to clear stock, movement, pick list and stocktake caches.
' Execute neither reads nor adds cache entries.
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Text
Imports QUAVIRA.Common.DAL.Constants.Enums
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.PickList_Confirm

    'Silo PickList_Confirm
    '**********************************
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Execute replaces this with a new StringBuilder on each call, and ProcResult.Information
        ''' keeps a reference to that call's builder.
        ''' </summary>
        Private _infoMessage As StringBuilder 'Used to capture PRINT messages
        ''' <summary>
        ''' Nothing in this class adds entries; CacheExists reads it.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "PickList_Confirm"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Dim checkItem = CacheItemList.Where(Function(item) item.CacheItemID = id)
                Return (checkItem.Any())
            End Get
        End Property


        ''' <summary>
        ''' PickListID is passed through as the single input parameter, Nothing included.
        ''' </summary>
        Public Function Execute(Optional PickListID As Integer? = Nothing) As ProcResult

            'Init
            '=====
            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing

            'Set the last API activity timestamp (for app IFDLE operations e.g. @Version back office checking)
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                parameters.Add(ParameterHelper.CreateParameter(fieldName:="PickListID", sqlType:=SqlDbType.Int, direction:=ParameterDirection.Input, value:=PickListID))

                'Set the ProcResult
                '===================
                Dim ProcResult As New ProcResult With {.ProcName = "usp_ProcessPickList_Confirm", .RootName = "PickList_Confirm", .Parameters = parameters, .ProcType = ProcType.PROCESS}

                'Execute the Save SP
                '===================
                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                ' Created before the Try so the Finally can check cmd.Connection. That stays
                ' Nothing if OpenConn fails, and the handler removal is then skipped.
                Dim cmd As New SqlCommand
                Dim startTicks As Long = DateTime.Now.Ticks
                Try
                    ' Reset before the connection opens, so messages from an earlier call never
                    ' leak into this result.
                    _infoMessage = New StringBuilder()
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessPickList_Confirm)
                    cmd.CommandText = ProcResult.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)

                    'Handler needs to go where cmd Is instantiated
                    ' SqlConnection raises InfoMessage for PRINT and low-severity messages. The
                    ' handler must be attached before ExecuteNonQuery to catch output produced
                    ' during execution.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()

                    'Returned Dataset validation
                    '===========================
                    ProcResult.Finalise(webUserName, startTicks)

                Catch sqlEx As SqlException
                    ProcResult.Finalise(webUserName, startTicks, sqlException:=sqlEx)
                Catch ex As Exception
                    ProcResult.Finalise(webUserName, startTicks, exception:=ex)
                Finally
                    ' Set on every outcome, so a failed call still carries any messages captured
                    ' before the error.
                    ProcResult.Information = _infoMessage
                    ' Detached before the connection is closed so the handler does not stay
                    ' attached to conn.Conn.
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' In Finally, so the dependent caches are cleared even when confirmation
                    ' failed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                'Return the result
                '------------------
                Return ProcResult

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Appends each message on its own line, in the order the connection raises them.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace

Namespace DAL.Silos.PickList_Confirm

    'CacheExpiry
    '************
    Public Class CacheExpiry


        ''' <summary>
        ''' Clears nineteen silo caches, covering bonded pick list and stock, movement, pick list,
        ''' stocktake and WooCommerceExport_ProductBySKU data, so later reads of any of them go back
        ''' to the database.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            RENNONOR.DataLayer.BondedPickListItem.CacheItemList.Clear
            RENNONOR.DataLayer.BondedPickListItem_List.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockPurchaseDetails.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockPurchaseSummary.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockPurchaseSummary_Search.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockSaleDetails.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockSaleSummary.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockSaleSummary_Search.CacheItemList.Clear
            RENNONOR.DataLayer.BondedStockSummary.CacheItemList.Clear
            RENNONOR.DataLayer.Movement.CacheItemList.Clear
            RENNONOR.DataLayer.Movement_DiscontinuationStock.CacheItemList.Clear
            RENNONOR.DataLayer.Movement_WineSearcherReport.CacheItemList.Clear
            RENNONOR.DataLayer.PickList.CacheItemList.Clear
            RENNONOR.DataLayer.PickList_List.CacheItemList.Clear
            RENNONOR.DataLayer.PickListItem.CacheItemList.Clear
            RENNONOR.DataLayer.StockTake.CacheItemList.Clear
            RENNONOR.DataLayer.StockTake_List.CacheItemList.Clear
            RENNONOR.DataLayer.StocktakeItem_InvalidCorrectionList.CacheItemList.Clear
            RENNONOR.DataLayer.WooCommerceExport_ProductBySKU.CacheItemList.Clear
        End Sub

    End Class

End Namespace
