Option Strict On
Option Explicit On

Imports System
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.SalesOrder_List
Partial Public Class CacheItem
	Inherits DAL.Framework.CacheItem
	Friend Property SalesOrderNo As Nullable(Of Integer) 
	ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Return New List(Of SqlParameter) From {
				ParameterHelper.CreateParameter("DispatchFromDate",SqlDbType.Date, ParameterDirection.Input, DispatchFromDate),
				ParameterHelper.CreateParameter("DispatchToDate",SqlDbType.Date, ParameterDirection.Input, DispatchToDate),
				ParameterHelper.CreateParameter("OrderFromDate",SqlDbType.Date, ParameterDirection.Input, OrderFromDate),
				ParameterHelper.CreateParameter("OrderToDate",SqlDbType.Date, ParameterDirection.Input, OrderToDate),
				ParameterHelper.CreateParameter("AccountManagerUID",SqlDbType.Int, ParameterDirection.Input, AccountManagerUID),
				ParameterHelper.CreateParameter("ClientID",SqlDbType.Int, ParameterDirection.Input, ClientID),
				ParameterHelper.CreateParameter("ClientTypeID",SqlDbType.Int, ParameterDirection.Input, ClientTypeID),
				ParameterHelper.CreateParameter("IsNotFullyDispatched",SqlDbType.Bit, ParameterDirection.Input, IsNotFullyDispatched),
				ParameterHelper.CreateParameter("IsUnPaid",SqlDbType.Bit, ParameterDirection.Input, IsUnPaid),
				ParameterHelper.CreateParameter("PaymentMethodID",SqlDbType.Int, ParameterDirection.Input, PaymentMethodID),
				ParameterHelper.CreateParameter("SaleByUID",SqlDbType.Int, ParameterDirection.Input, SaleByUID),
				ParameterHelper.CreateParameter("SalesOrderNo",SqlDbType.Int, ParameterDirection.Input, SalesOrderNo),
				ParameterHelper.CreateParameter("StockTypeID",SqlDbType.Int, ParameterDirection.Input, StockTypeID),
				ParameterHelper.CreateParameter("FilterOrderStatusID",SqlDbType.Int, ParameterDirection.Input, FilterOrderStatusID),
				ParameterHelper.CreateParameter("FilterSaleLocationID",SqlDbType.Int, ParameterDirection.Input, FilterSaleLocationID),
				ParameterHelper.CreateParameter("IsTilburyDispatch",SqlDbType.Bit, ParameterDirection.Input, IsTilburyDispatch),
				ParameterHelper.CreateParameter("WooCommerceNo",SqlDbType.Int, ParameterDirection.Input, WooCommerceNo),
				ParameterHelper.CreateParameter("ClientPORef",SqlDbType.VarChar, ParameterDirection.Input, ClientPORef)
			}
		End Get
	End Property
	ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			Dim parameters As New List(Of SqlParameter)
			parameters.AddRange(SQLParameters)
			Return parameters
		End Get
	End Property
	Public Sub New()
		MyBase.New()
	End Sub
	Public Sub New(
		ByVal DispatchFromDate As Date?, 
		ByVal DispatchToDate As Date?, 
		ByVal OrderFromDate As Date?, 
		ByVal OrderToDate As Date?, 
		ByVal AccountManagerUID As Integer?, 
		ByVal ClientID As Integer?, 
		ByVal ClientTypeID As Integer?, 
		ByVal IsNotFullyDispatched As Boolean, 
		ByVal IsUnPaid As Boolean, 
		ByVal PaymentMethodID As Integer?, 
		ByVal SaleByUID As Integer?, 
		ByVal SalesOrderNo As Integer?, 
		ByVal StockTypeID As Integer?, 
		ByVal FilterOrderStatusID As Integer?, 
		ByVal FilterSaleLocationID As Integer?, 
		ByVal IsTilburyDispatch As Boolean, 
		ByVal WooCommerceNo As Integer?, 
		ByVal ClientPORef As String)
		Me.New
		Me.DispatchFromDate = DispatchFromDate
		Me.DispatchToDate = DispatchToDate
		Me.OrderFromDate = OrderFromDate
		Me.OrderToDate = OrderToDate
		Me.AccountManagerUID = AccountManagerUID
		Me.ClientID = ClientID
		Me.ClientTypeID = ClientTypeID
		Me.IsNotFullyDispatched = IsNotFullyDispatched
		Me.IsUnPaid = IsUnPaid
		Me.PaymentMethodID = PaymentMethodID
		Me.SaleByUID = SaleByUID
		Me.SalesOrderNo = SalesOrderNo
		Me.StockTypeID = StockTypeID
		Me.FilterOrderStatusID = FilterOrderStatusID
		Me.FilterSaleLocationID = FilterSaleLocationID
		Me.IsTilburyDispatch = IsTilburyDispatch
		Me.WooCommerceNo = WooCommerceNo
		Me.ClientPORef = ClientPORef
	End Sub
End Class
End Namespace
