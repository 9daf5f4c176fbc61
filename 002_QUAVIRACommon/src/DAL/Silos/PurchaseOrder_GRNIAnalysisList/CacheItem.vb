' Holds the filter values for one GRNI analysis list query, turns them into stored-procedure
' parameters, and derives narrowed copies from rows already fetched. SQLParameters builds the
' currency, supplier and order-from-date parameters. ApplyLinq copies the cache metadata into a
' new item and filters the inherited MasterData in memory by currency and supplier, keeping the
' order date as the source item had it. The Fields module supplies the column names that the
' filter reads.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.PurchaseOrder_GRNIAnalysisList

	Public Class CacheItem
		Inherits Framework.CacheItem

		Public Property CurrencyID As Integer?
		Public Property SupplierID As Integer?
		Public Property OrderFromDate As Date?

		''' <summary>
		''' Built anew on each read, in the fixed order currency, supplier, order date; each value
		''' is passed to CreateParameter as it stands, including Nothing.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.Add(CreateParameter("CurrencyID", SqlDbType.Int, ParameterDirection.Input, Me.CurrencyID))
				parameters.Add(CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, Me.SupplierID))
				parameters.Add(CreateParameter("OrderFromDate", SqlDbType.Date, ParameterDirection.Input, Me.OrderFromDate))
				Return parameters
			End Get
		End Property

		''' <summary>
		''' Returns a fresh list holding the same parameters as SQLParameters.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
        parameters.AddRange(Me.SQLParameters)
        Return parameters
			End Get
		End Property

		Public Sub New

		End Sub

		Public Sub New(
			CurrencyID As Integer?,
			SupplierID As Integer?,
			OrderFromDate As Date?)

			Me.CurrencyID = CurrencyID
			Me.SupplierID = SupplierID
			Me.OrderFromDate = OrderFromDate

		End Sub

		''' <summary>
		''' Returns a new item whose filters are the given currency and supplier, with ID, expiry,
		''' procedure names and the row-limit flag copied from this one. For example, CurrencyID
		''' Nothing and SupplierID 7 keep only rows whose SUPPLIERID is 7, and a row with a null
		''' SUPPLIERID is dropped.
		''' </summary>
		Public Function ApplyLinq(
			CurrencyID As Integer?,
			SupplierID As Integer?) As CacheItem

			Dim LinqCacheItem As New CacheItem(Me.CurrencyID, Me.SupplierID, Me.OrderFromDate)
			LinqCacheItem.CurrencyID = CurrencyID
			LinqCacheItem.SupplierID = SupplierID
			LinqCacheItem.CacheItemID = Me.CacheItemID
			LinqCacheItem.CacheExpiryMins = Me.CacheExpiryMins
			LinqCacheItem.ExpiryDateTime = Me.ExpiryDateTime
			LinqCacheItem.ProcName = Me.ProcName
			LinqCacheItem.RootName = Me.RootName
			LinqCacheItem.RootDisplayName = Me.RootDisplayName
			LinqCacheItem.IsMaxRows = Me.IsMaxRows

			If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
				Dim LinqResult As IEnumerable(Of DataRow)
				Try
					' A Nothing argument keeps every row; a set argument drops rows whose column
					' is null. ToList runs the query inside this Try.
					LinqResult = From row In Me.MasterData
												 Where (If(LinqCacheItem.CurrencyID Is Nothing, True, If(row.Field(Of Integer?)(Fields.CURRENCYID) Is Nothing, False, row.Field(Of Integer?)(Fields.CURRENCYID) = LinqCacheItem.CurrencyID)) AndAlso If(LinqCacheItem.SupplierID Is Nothing, True, If(row.Field(Of Integer?)(Fields.SUPPLIERID) Is Nothing, False, row.Field(Of Integer?)(Fields.SUPPLIERID) = LinqCacheItem.SupplierID)))
												 Select row
					LinqResult = LinqResult.ToList()
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for PurchaseOrder_GRNIAnalysisList", ex)
				End Try

				' CopyToDataTable throws on an empty sequence, so an empty result gets a
				' schema-only clone of the source table instead.
				If LinqResult IsNot Nothing AndAlso LinqResult.Count > 0 Then
					LinqCacheItem.MasterData = LinqResult.CopyToDataTable
				Else
          LinqCacheItem.MasterData = MasterData.Clone
        End If
			Else
				LinqCacheItem.MasterData = Me.MasterData.Copy
			End If
			Return LinqCacheItem
		End Function

	End Class

  ''' <summary>
  ''' Column names read by ApplyLinq's filter; the rows in MasterData must carry these columns for
  ''' the Field lookups to succeed.
  ''' </summary>
  Public Module Fields

#Region "Properties"
    Public CURRENCYID As String = "CURRENCYID"
    Public GRNIVALUE As String = "GRNIVALUE"
    Public ORDERDATETIME As String = "ORDERDATETIME"
    Public ORDERSTATUSNAME As String = "ORDERSTATUSNAME"
    Public PURCHASEORDERID As String = "PURCHASEORDERID"
    Public PURCHASEORDERNOTEXT As String = "PURCHASEORDERNOTEXT"
    Public SUPPLIERID As String = "SUPPLIERID"
    Public SUPPLIERNAME As String = "SUPPLIERNAME"
    Public TOTALINCCREDITEXCVAT As String = "TOTALINCCREDITEXCVAT"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public ADDEDBYUSERDISPLAYNAME As String = "ADDEDBYUSERDISPLAYNAME"
#End Region

  End Module

End Namespace
