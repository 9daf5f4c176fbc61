' Holds one cached supplier-invoice query: six filter values sent to the stored procedure and the
' result rows in MasterData. SQLParameters turns the filters into procedure parameters. ApplyLinq
' copies the cache metadata into a new item and keeps only rows matching the requested currency,
' invoice and supplier IDs, reading column names from Fields.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers
Imports QUAVIRA.Common.Helpers

Namespace DAL.Silos.SupplierInvoice
Public Class CacheItem

  Inherits QUAVIRA.Common.DAL.Framework.CacheItem

  Public Sub New()

  End Sub

  ''' <summary>
  ''' Stores the filters as given; a Nothing argument stays Nothing on the item.
  ''' </summary>
  Public Sub New(ByVal DateFrom As Date?, ByVal DateTo As Date?, ByVal DBSearchText As String, ByVal CurrencyID As Integer?, ByVal InvoiceID As Integer?, ByVal SupplierID As Integer?)
    Me.DateFrom = DateFrom
    Me.DateTo = DateTo
    Me.DBSearchText = DBSearchText
    Me.CurrencyID = CurrencyID
    Me.InvoiceID = InvoiceID
    Me.SupplierID = SupplierID
  End Sub

  Public Overloads Property DateFrom As Date?
  Public Overloads Property DateTo As Date?
  Public Overloads Property DBSearchText As String
  Public Overloads Property CurrencyID As Integer?
  Public Overloads Property InvoiceID As Integer?
  Public Overloads Property SupplierID As Integer?

  ''' <summary>
  ''' Builds a new list on each read, with one input parameter per filter in a fixed order and each
  ''' named after its property.
  ''' </summary>
  Public Overloads ReadOnly Property SQLParameters As List(Of SqlParameter)
    Get
      Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)()
      parameters.Add(ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, Me.DateFrom))
      parameters.Add(ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, Me.DateTo))
      parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText))
      parameters.Add(ParameterHelper.CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, Me.CurrencyID))
      parameters.Add(ParameterHelper.CreateParameter("InvoiceID", SqlDbType.Int, ParameterDirection.Input, Me.InvoiceID))
      parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, Me.SupplierID))
      Return parameters
    End Get
  End Property

  Public ReadOnly Property LinqParameters As List(Of SqlParameter)
    Get
      Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)()
      parameters.AddRange(Me.SQLParameters)
      Return parameters
    End Get
  End Property

  ''' <summary>
  ''' Returns a new item whose rows are this item's MasterData narrowed by the three IDs, and a
  ''' Nothing argument drops that test: ApplyLinq(Nothing, Nothing, 7) keeps only rows whose
  ''' SUPPLIERID equals 7. The dates and search text are carried over but not used to filter.
  ''' </summary>
  Public Overloads Function ApplyLinq(ByVal CurrencyID As Integer?, ByVal InvoiceID As Integer?, ByVal SupplierID As Integer?) As CacheItem
    Dim ci As CacheItem = New CacheItem(Me.DateFrom, Me.DateTo, Me.DBSearchText, Me.CurrencyID, Me.InvoiceID, Me.SupplierID)
    ci.CurrencyID = CurrencyID
    ci.InvoiceID = InvoiceID
    ci.SupplierID = SupplierID
    ' Copies the cache bookkeeping so the derived item reports the same identity, expiry,
    ' procedure and truncation state as its source.
    ci.CacheItemID = Me.CacheItemID
    ci.CacheExpiryMins = Me.CacheExpiryMins
    ci.ExpiryDateTime = Me.ExpiryDateTime
    ci.ProcName = Me.ProcName
    ci.RootName = Me.RootName
    ci.RootDisplayName = Me.RootDisplayName
    ci.IsMaxRows = Me.IsMaxRows

    If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
      Dim rows As IEnumerable(Of DataRow)
      Try
        rows = From row In Me.MasterData
               Where _
               (If(ci.CurrencyID Is Nothing, True, ci.CurrencyID.HasValue AndAlso (row.Field(Of Integer?)(Fields.CURRENCYID) = ci.CurrencyID))) AndAlso
               (If(ci.InvoiceID Is Nothing, True, ci.InvoiceID.HasValue AndAlso (row.Field(Of Integer?)(Fields.INVOICEID) = ci.InvoiceID))) AndAlso
               (If(ci.SupplierID Is Nothing, True, ci.SupplierID.HasValue AndAlso (row.Field(Of Integer?)(Fields.SUPPLIERID) = ci.SupplierID)))
               Select row
        ' Forces the query to run inside the Try, so errors raised while reading rows are wrapped
        ' with the SupplierInvoice message.
        rows = rows.ToList()
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for SupplierInvoice", ex)
      End Try
      If Not rows Is Nothing AndAlso rows.Count > 0 Then
        ' CopyToDataTable throws on an empty sequence, hence the Clone branch, which keeps the
        ' columns with no rows.
        ci.MasterData = rows.CopyToDataTable()
      Else
        ci.MasterData = Me.MasterData.Clone()
      End If
    Else
      ' Copy brings both schema and rows, so the result does not share a table with the cached
      ' item.
      ci.MasterData = Me.MasterData.Copy()
    End If

    Return ci
  End Function

End Class

''' <summary>
''' Column names read from MasterData rows; ApplyLinq filters on CURRENCYID, INVOICEID and
''' SUPPLIERID.
''' </summary>
Public Module Fields

  'SupplierInvoice
  Public CURRENCYCODE As String = "CURRENCYCODE"
  Public CURRENCYID As String = "CURRENCYID"
  Public INVOICEDATE As String = "INVOICEDATE"
  Public INVOICEID As String = "INVOICEID"
  Public INVOICENO As String = "INVOICENO"
  Public NOTES As String = "NOTES"
  Public SUPPLIERID As String = "SUPPLIERID"
  Public SUPPLIERNAME As String = "SUPPLIERNAME"
  Public TOTALEXCVAT As String = "TOTALEXCVAT"
  Public TOTALINCVAT As String = "TOTALINCVAT"
  Public TOTALVAT As String = "TOTALVAT"

End Module

End Namespace
