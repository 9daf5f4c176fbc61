' Holds the filter criteria and cached result table for the sales-order client-invoice-summary
' list, and narrows an already cached result in memory instead of querying again. The five filter
' properties act both as stored-procedure parameters, through SQLParameters, and as LINQ filters
' in ApplyLinq. ApplyLinq returns a new item that carries the caller's criteria and this item's
' cache metadata. Its MasterData is filtered from this item's rows, so this item's own table is
' left unchanged.
Option Explicit On
Imports System.Linq
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SalesOrder_ClientInvoiceSummaryList
  Public Class CacheItem
    Inherits QUAVIRA.Common.DAL.Framework.CacheItem

    Public Property ClientID As Integer?
    Public Property ClientInvoiceSummaryID As Integer?
    Public Property HasInvoiceSummary As Boolean
    Public Property SaleByUID As Integer?
    Public Property SalesOrderNo As Integer?

    ''' <summary>
    ''' Builds a fresh list on every read from the current property values. HasInvoiceSummary is a
    ''' non-nullable Boolean, so it is always sent as a bit, while the Integer? properties are
    ''' passed as they stand, possibly Nothing.
    ''' </summary>
    Public ReadOnly Property SQLParameters As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
      Get
        Dim parameters As New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)()
        parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, Me.ClientID))
        parameters.Add(ParameterHelper.CreateParameter("ClientInvoiceSummaryID", SqlDbType.Int, ParameterDirection.Input, Me.ClientInvoiceSummaryID))
        parameters.Add(ParameterHelper.CreateParameter("HasInvoiceSummary", SqlDbType.Bit, ParameterDirection.Input, Me.HasInvoiceSummary))
        parameters.Add(ParameterHelper.CreateParameter("SaleByUID", SqlDbType.Int, ParameterDirection.Input, Me.SaleByUID))
        parameters.Add(ParameterHelper.CreateParameter("SalesOrderNo", SqlDbType.Int, ParameterDirection.Input, Me.SalesOrderNo))
        Return parameters
      End Get
    End Property

    ''' <summary>
    ''' Copies SQLParameters into a separate list, so adding to the returned list leaves the SQL set
    ''' unchanged.
    ''' </summary>
    Public ReadOnly Property LinqParameters As System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)
      Get
        Dim parameters As New System.Collections.Generic.List(Of System.Data.SqlClient.SqlParameter)()
        parameters.AddRange(Me.SQLParameters)
        Return parameters
      End Get
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ClientID As Integer?, ClientInvoiceSummaryID As Integer?, HasInvoiceSummary As Boolean, SaleByUID As Integer?, SalesOrderNo As Integer?)
      MyBase.New()
      Me.ClientID = ClientID
      Me.ClientInvoiceSummaryID = ClientInvoiceSummaryID
      Me.HasInvoiceSummary = HasInvoiceSummary
      Me.SaleByUID = SaleByUID
      Me.SalesOrderNo = SalesOrderNo
    End Sub

    ''' <summary>
    ''' An Integer? argument left as Nothing and a False HasInvoiceSummary impose no filter. For
    ''' example, ApplyLinq(5, Nothing, True, Nothing, Nothing) keeps only rows with CLIENTID 5 and
    ''' HASINVOICESUMMARY true.
    ''' </summary>
    Public Function ApplyLinq(ClientID As Integer?, ClientInvoiceSummaryID As Integer?, HasInvoiceSummary As Boolean, SaleByUID As Integer?, SalesOrderNo As Integer?) As CacheItem
      ' The constructor values are overwritten just below, so the new item's criteria are the
      ' arguments, not this item's.
      Dim newCacheItem As New QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryList.CacheItem(Me.ClientID, Me.ClientInvoiceSummaryID, Me.HasInvoiceSummary, Me.SaleByUID, Me.SalesOrderNo)
      newCacheItem.ClientID = ClientID
      newCacheItem.ClientInvoiceSummaryID = ClientInvoiceSummaryID
      newCacheItem.HasInvoiceSummary = HasInvoiceSummary
      newCacheItem.SaleByUID = SaleByUID
      newCacheItem.SalesOrderNo = SalesOrderNo

      ' Cache identity, expiry, procedure names and the max-rows flag carry over, so the narrowed
      ' item reports the same origin as its source.
      newCacheItem.CacheItemID = CacheItemID
      newCacheItem.CacheExpiryMins = CacheExpiryMins
      newCacheItem.ExpiryDateTime = ExpiryDateTime
      newCacheItem.ProcName = ProcName
      newCacheItem.RootName = RootName
      newCacheItem.RootDisplayName = RootDisplayName
      newCacheItem.IsMaxRows = IsMaxRows

      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim rows As System.Collections.Generic.IEnumerable(Of System.Data.DataRow)
        Try
          rows = From row In Me.MasterData Where _
                 (If(newCacheItem.ClientID Is Nothing, True, row.Field(Of Integer?)(Fields.CLIENTID) = newCacheItem.ClientID)) AndAlso _
                 (If(newCacheItem.ClientInvoiceSummaryID Is Nothing, True, row.Field(Of Integer?)(Fields.CLIENTINVOICESUMMARYID) = newCacheItem.ClientInvoiceSummaryID)) AndAlso _
                 (If(newCacheItem.HasInvoiceSummary, row.Field(Of Boolean)(Fields.HASINVOICESUMMARY) = True, True)) AndAlso _
                 (If(newCacheItem.SaleByUID Is Nothing, True, row.Field(Of Integer?)(Fields.SALEBYUID) = newCacheItem.SaleByUID)) AndAlso _
                 (If(newCacheItem.SalesOrderNo Is Nothing, True, row.Field(Of Integer?)(Fields.SALESORDERNO) = newCacheItem.SalesOrderNo))
                 Select row
          ' ToList makes the query run inside the Try, so a failing row access, such as a missing
          ' column, surfaces here and is wrapped with the list name.
          rows = rows.ToList()
        Catch ex As System.Exception
          Throw New System.Exception("Linq filtering exception for SalesOrder_ClientInvoiceSummaryList", ex)
        End Try
        ' CopyToDataTable throws on an empty sequence, so when nothing matches the code falls back
        ' to Clone, which gives the same columns with no rows.
        If rows IsNot Nothing AndAlso rows.Count > 0 Then
          newCacheItem.MasterData = rows.CopyToDataTable()
        Else
          newCacheItem.MasterData = Me.MasterData.Clone()
        End If
      Else
        ' Copy duplicates both schema and rows, keeping the new item's table independent of this
        ' one.
        newCacheItem.MasterData = Me.MasterData.Copy()
      End If
      ApplyLinq = newCacheItem
    End Function
  End Class
End Namespace
