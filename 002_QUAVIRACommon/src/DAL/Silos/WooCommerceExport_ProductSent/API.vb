' Runs usp_ProcessWooCommerceExport_ProductSent for an export product ID and a WooCommerce product
' ID, and returns a ProcResult rather than cached data. While the procedure runs, server info
' messages are passed to Proc_InfoMessage and collected in a StringBuilder, which is then attached
' to the result. Afterwards CacheExpiry clears the cached items of the WooCommerceExport_Product
' silo.
Imports System.Data.SqlClient
Imports System.Text
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.WooCommerceExport_ProductSent
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Recreated at the start of each Execute and filled only while the handler is attached, so
    ''' Information holds the messages of the latest call.
    ''' </summary>
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "WooCommerceExport_ProductSent"
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return CacheItemList _
                  .Where(Function(item) item.CacheItemID = id).Any()
      End Get
    End Property
    Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub
    Public Function Execute(Optional ByVal ExportProductID As Integer? = Nothing,
                            Optional ByVal WooCommerceProductID As Integer? = Nothing) As ProcResult
      Dim parameters As New List(Of SqlParameter)
      Dim webUserName As String = Nothing

      RENNONOR.LastActivityDateTime = Date.Now

      Try
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ExportProductID", SqlDbType.Int, ParameterDirection.Input, ExportProductID))
        parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("WooCommerceProductID", SqlDbType.Int, ParameterDirection.Input, WooCommerceProductID))

        Dim result As New ProcResult With {.ProcName = "usp_ProcessWooCommerceExport_ProductSent", .RootName = "WooCommerceExport_ProductSent", .Parameters = parameters, .ProcType = DAL.Constants.Enums.ProcType.PROCESS}

        RENNONOR.ShowDALHourGlass?.Invoke
        Dim conn As New Connection
        Dim cmd As New SqlCommand
        Dim startTicks As Long = Date.Now.Ticks

        Try
          _infoMessage = New StringBuilder
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If

          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessWooCommerceExport_ProductSent)
          cmd.CommandText = result.ProcName
          cmd.Parameters.AddRange(parameters.ToArray)

          ' Attached after the connection opens so that messages from the procedure run are
          ' caught. It is removed again in the Finally block.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          cmd.ExecuteNonQuery()
          result.Finalise(webUserName, startTicks)

        Catch ex As SqlException
          ' The SqlException goes in the fifth argument and other exceptions in the fourth, the
          ' same as in the Get methods.
          result.Finalise(webUserName, startTicks, , , ex)
        Catch ex As Exception
          result.Finalise(webUserName, startTicks, , ex)
        Finally
          ' Set on both success and failure, so a failed run still carries any messages sent
          ' before the error.
          result.Information = _infoMessage
          If cmd.Connection IsNot Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If
          ' Clears the product cache even when the procedure failed.
          CacheExpiry.ExpireProcessRelatedCache()
          conn?.CloseConn()
          conn.Dispose()
        End Try

        Return result

      Finally
        ' Pairs with the ShowDALHourGlass call above and runs on every exit.
        RENNONOR.HideDALHourGlass?.Invoke
      End Try
    End Function
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub
  End Class

  Public Class CacheExpiry
    Public Shared Sub ExpireProcessRelatedCache()
      RENNONOR.DataLayer.WooCommerceExport_Product.CacheItemList.Clear()
    End Sub
  End Class
End Namespace
