Imports QUAVIRA.Common.Helpers.GeneralHelpers
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.ClientReceipt

	''' <summary>
	''' One cached ClientReceipt result, keyed by the parameters it was filled with.
	''' </summary>
	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem
		Public Property DateFrom As Date?
		Public Property DateTo As Date?
		Public Property ClientID As Integer?
		Public Property ClientReceiptID As Integer?
		Public Property LocationID As Integer?
		Public Property PaymentMethodID As Integer?
		Public Property VoucherNo As Integer?
		Public Property IsNotWWAgency As Boolean
		Public Property IsWWAgency As Boolean

		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.Add(ParameterHelper.CreateParameter("DateFrom", SqlDbType.Date, ParameterDirection.Input, Me.DateFrom))
				parameters.Add(ParameterHelper.CreateParameter("DateTo", SqlDbType.Date, ParameterDirection.Input, Me.DateTo))
				parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, Me.ClientID))
				parameters.Add(ParameterHelper.CreateParameter("ClientReceiptID", SqlDbType.Int, ParameterDirection.Input, Me.ClientReceiptID))
				parameters.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, Me.LocationID))
				parameters.Add(ParameterHelper.CreateParameter("PaymentMethodID", SqlDbType.Int, ParameterDirection.Input, Me.PaymentMethodID))
				parameters.Add(ParameterHelper.CreateParameter("VoucherNo", SqlDbType.Int, ParameterDirection.Input, Me.VoucherNo))
				parameters.Add(ParameterHelper.CreateParameter("IsNotWWAgency", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotWWAgency))
				parameters.Add(ParameterHelper.CreateParameter("IsWWAgency", SqlDbType.Bit, ParameterDirection.Input, Me.IsWWAgency))
				Return parameters
			End Get
		End Property

		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.AddRange(SQLParameters)
				Return parameters
			End Get
		End Property

		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(ByVal DateFrom As Date?, ByVal DateTo As Date?, ByVal ClientID As Integer?, ByVal ClientReceiptID As Integer?, ByVal LocationID As Integer?, ByVal PaymentMethodID As Integer?, ByVal VoucherNo As Integer?, ByVal IsNotWWAgency As Boolean, ByVal IsWWAgency As Boolean)
			MyBase.New()
			Me.DateFrom = DateFrom
			Me.DateTo = DateTo
			Me.ClientID = ClientID
			Me.ClientReceiptID = ClientReceiptID
			Me.LocationID = LocationID
			Me.PaymentMethodID = PaymentMethodID
			Me.VoucherNo = VoucherNo
			Me.IsNotWWAgency = IsNotWWAgency
			Me.IsWWAgency = IsWWAgency
		End Sub

		''' <summary>
		''' A copy of this item narrowed to the rows that match the given filters; Nothing (or False
		''' for a flag) leaves a filter off.
		''' </summary>
		Public Function ApplyLinq(ByVal ClientID As Integer?, ByVal ClientReceiptID As Integer?, ByVal LocationID As Integer?, ByVal PaymentMethodID As Integer?, ByVal VoucherNo As Integer?, ByVal IsNotWWAgency As Boolean, ByVal IsWWAgency As Boolean) As CacheItem
			Dim item As New CacheItem(Me.DateFrom, Me.DateTo, Me.ClientID, Me.ClientReceiptID, Me.LocationID, Me.PaymentMethodID, Me.VoucherNo, Me.IsNotWWAgency, Me.IsWWAgency)
			item.ClientID = ClientID
			item.ClientReceiptID = ClientReceiptID
			item.LocationID = LocationID
			item.PaymentMethodID = PaymentMethodID
			item.VoucherNo = VoucherNo
			item.IsNotWWAgency = IsNotWWAgency
			item.IsWWAgency = IsWWAgency
			item.CacheItemID = Me.CacheItemID
			item.CacheExpiryMins = Me.CacheExpiryMins
			item.ExpiryDateTime = Me.ExpiryDateTime
			item.ProcName = Me.ProcName
			item.RootName = Me.RootName
			item.RootDisplayName = Me.RootDisplayName
			item.IsMaxRows = Me.IsMaxRows
			Dim rows = Me.MasterData.AsEnumerable.Where(Function(row) (item.ClientID Is Nothing OrElse ExactMatch(row.Field(Of Integer?)(Fields.CLIENTID), item.ClientID)) AndAlso
						(item.ClientReceiptID Is Nothing OrElse ExactMatch(row.Field(Of Integer?)(Fields.CLIENTRECEIPTID), item.ClientReceiptID)) AndAlso
						(item.LocationID Is Nothing OrElse ExactMatch(row.Field(Of Integer?)(Fields.LOCATIONID), item.LocationID)) AndAlso
						(item.PaymentMethodID Is Nothing OrElse ExactMatch(row.Field(Of Integer?)(Fields.PAYMENTMETHODID), item.PaymentMethodID)) AndAlso
						(item.VoucherNo Is Nothing OrElse ExactMatch(row.Field(Of Integer?)(Fields.VOUCHERNO), item.VoucherNo)) AndAlso
						(item.IsNotWWAgency = False OrElse row.Field(Of Boolean)(Fields.ISNOTWWAGENCY) = True) AndAlso
						(item.IsWWAgency = False OrElse row.Field(Of Boolean)(Fields.ISWWAGENCY) = True)).ToList
			item.MasterData = If(rows.Count > 0, rows.CopyToDataTable, Me.MasterData.Clone)
			Return item
		End Function

	End Class

End Namespace
