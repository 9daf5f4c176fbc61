Imports QUAVIRA.Common.Helpers.GeneralHelpers
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Movement_TotalStockList

	''' <summary>
	''' One cached Movement_TotalStockList result, keyed by the parameters it was filled with.
	''' </summary>
	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem
		Public Property DBSearchText As String
		Public Property FilterSupplierID As Integer?
		Public Property FilterSupplierQuoteID As Integer?
		Public Property HasDutyPaidStock As Boolean
		Public Property IsActive As Boolean
		Public Property IsBiodynamic As Boolean
		Public Property IsDutyPaidStockRequired As Boolean
		Public Property IsFineWine As Boolean
		Public Property IsOrganic As Boolean
		Public Property IsRecentLowDutyPaidStock As Boolean
		Public Property IsSparkling As Boolean
		Public Property IsStockItem As Boolean
		Public Property IsVegan As Boolean
		Public Property IsVegetarian As Boolean
		Public Property ProductCategoryID As Integer?
		Public Property ProductID As Integer?
		Public Property ProductSubCategoryID As Integer?
		Public Property ProductTagID As Integer?
		Public Property ProductTypeID As Integer?
		Public Property Vintage As Integer?
		Public Property ProducerID As Integer?
		Public Property IsAgency As Boolean
		Public Property IsVindies As Boolean

		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, Me.DBSearchText))
				parameters.Add(ParameterHelper.CreateParameter("FilterSupplierID", SqlDbType.Int, ParameterDirection.Input, Me.FilterSupplierID))
				parameters.Add(ParameterHelper.CreateParameter("FilterSupplierQuoteID", SqlDbType.Int, ParameterDirection.Input, Me.FilterSupplierQuoteID))
				parameters.Add(ParameterHelper.CreateParameter("HasDutyPaidStock", SqlDbType.Bit, ParameterDirection.Input, Me.HasDutyPaidStock))
				parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive))
				parameters.Add(ParameterHelper.CreateParameter("IsBiodynamic", SqlDbType.Bit, ParameterDirection.Input, Me.IsBiodynamic))
				parameters.Add(ParameterHelper.CreateParameter("IsDutyPaidStockRequired", SqlDbType.Bit, ParameterDirection.Input, Me.IsDutyPaidStockRequired))
				parameters.Add(ParameterHelper.CreateParameter("IsFineWine", SqlDbType.Bit, ParameterDirection.Input, Me.IsFineWine))
				parameters.Add(ParameterHelper.CreateParameter("IsOrganic", SqlDbType.Bit, ParameterDirection.Input, Me.IsOrganic))
				parameters.Add(ParameterHelper.CreateParameter("IsRecentLowDutyPaidStock", SqlDbType.Bit, ParameterDirection.Input, Me.IsRecentLowDutyPaidStock))
				parameters.Add(ParameterHelper.CreateParameter("IsSparkling", SqlDbType.Bit, ParameterDirection.Input, Me.IsSparkling))
				parameters.Add(ParameterHelper.CreateParameter("IsStockItem", SqlDbType.Bit, ParameterDirection.Input, Me.IsStockItem))
				parameters.Add(ParameterHelper.CreateParameter("IsVegan", SqlDbType.Bit, ParameterDirection.Input, Me.IsVegan))
				parameters.Add(ParameterHelper.CreateParameter("IsVegetarian", SqlDbType.Bit, ParameterDirection.Input, Me.IsVegetarian))
				parameters.Add(ParameterHelper.CreateParameter("ProductCategoryID", SqlDbType.Int, ParameterDirection.Input, Me.ProductCategoryID))
				parameters.Add(ParameterHelper.CreateParameter("ProductID", SqlDbType.Int, ParameterDirection.Input, Me.ProductID))
				parameters.Add(ParameterHelper.CreateParameter("ProductSubCategoryID", SqlDbType.Int, ParameterDirection.Input, Me.ProductSubCategoryID))
				parameters.Add(ParameterHelper.CreateParameter("ProductTagID", SqlDbType.Int, ParameterDirection.Input, Me.ProductTagID))
				parameters.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, Me.ProductTypeID))
				parameters.Add(ParameterHelper.CreateParameter("Vintage", SqlDbType.Int, ParameterDirection.Input, Me.Vintage))
				parameters.Add(ParameterHelper.CreateParameter("ProducerID", SqlDbType.Int, ParameterDirection.Input, Me.ProducerID))
				parameters.Add(ParameterHelper.CreateParameter("IsAgency", SqlDbType.Bit, ParameterDirection.Input, Me.IsAgency))
				parameters.Add(ParameterHelper.CreateParameter("IsVindies", SqlDbType.Bit, ParameterDirection.Input, Me.IsVindies))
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

		Public Sub New(ByVal DBSearchText As String, ByVal FilterSupplierID As Integer?, ByVal FilterSupplierQuoteID As Integer?, ByVal HasDutyPaidStock As Boolean, ByVal IsActive As Boolean, ByVal IsBiodynamic As Boolean, ByVal IsDutyPaidStockRequired As Boolean, ByVal IsFineWine As Boolean, ByVal IsOrganic As Boolean, ByVal IsRecentLowDutyPaidStock As Boolean, ByVal IsSparkling As Boolean, ByVal IsStockItem As Boolean, ByVal IsVegan As Boolean, ByVal IsVegetarian As Boolean, ByVal ProductCategoryID As Integer?, ByVal ProductID As Integer?, ByVal ProductSubCategoryID As Integer?, ByVal ProductTagID As Integer?, ByVal ProductTypeID As Integer?, ByVal Vintage As Integer?, ByVal ProducerID As Integer?, ByVal IsAgency As Boolean, ByVal IsVindies As Boolean)
			MyBase.New()
			Me.DBSearchText = DBSearchText
			Me.FilterSupplierID = FilterSupplierID
			Me.FilterSupplierQuoteID = FilterSupplierQuoteID
			Me.HasDutyPaidStock = HasDutyPaidStock
			Me.IsActive = IsActive
			Me.IsBiodynamic = IsBiodynamic
			Me.IsDutyPaidStockRequired = IsDutyPaidStockRequired
			Me.IsFineWine = IsFineWine
			Me.IsOrganic = IsOrganic
			Me.IsRecentLowDutyPaidStock = IsRecentLowDutyPaidStock
			Me.IsSparkling = IsSparkling
			Me.IsStockItem = IsStockItem
			Me.IsVegan = IsVegan
			Me.IsVegetarian = IsVegetarian
			Me.ProductCategoryID = ProductCategoryID
			Me.ProductID = ProductID
			Me.ProductSubCategoryID = ProductSubCategoryID
			Me.ProductTagID = ProductTagID
			Me.ProductTypeID = ProductTypeID
			Me.Vintage = Vintage
			Me.ProducerID = ProducerID
			Me.IsAgency = IsAgency
			Me.IsVindies = IsVindies
		End Sub

		''' <summary>
		''' A copy of this item narrowed to the rows that match the given filters; Nothing (or False
		''' for a flag) leaves a filter off.
		''' </summary>
		Public Function ApplyLinq(ByVal HasDutyPaidStock As Boolean, ByVal IsActive As Boolean, ByVal IsBiodynamic As Boolean, ByVal IsDutyPaidStockRequired As Boolean, ByVal IsFineWine As Boolean, ByVal IsOrganic As Boolean, ByVal IsRecentLowDutyPaidStock As Boolean, ByVal IsSparkling As Boolean, ByVal IsStockItem As Boolean, ByVal IsVegan As Boolean, ByVal IsVegetarian As Boolean, ByVal ProductCategoryID As Integer?, ByVal ProductID As Integer?, ByVal ProductSubCategoryID As Integer?, ByVal ProductTypeID As Integer?, ByVal Vintage As Integer?, ByVal ProducerID As Integer?, ByVal IsAgency As Boolean, ByVal IsVindies As Boolean) As CacheItem
			Dim item As New CacheItem(Me.DBSearchText, Me.FilterSupplierID, Me.FilterSupplierQuoteID, Me.HasDutyPaidStock, Me.IsActive, Me.IsBiodynamic, Me.IsDutyPaidStockRequired, Me.IsFineWine, Me.IsOrganic, Me.IsRecentLowDutyPaidStock, Me.IsSparkling, Me.IsStockItem, Me.IsVegan, Me.IsVegetarian, Me.ProductCategoryID, Me.ProductID, Me.ProductSubCategoryID, Me.ProductTagID, Me.ProductTypeID, Me.Vintage, Me.ProducerID, Me.IsAgency, Me.IsVindies)
			item.HasDutyPaidStock = HasDutyPaidStock
			item.IsActive = IsActive
			item.IsBiodynamic = IsBiodynamic
			item.IsDutyPaidStockRequired = IsDutyPaidStockRequired
			item.IsFineWine = IsFineWine
			item.IsOrganic = IsOrganic
			item.IsRecentLowDutyPaidStock = IsRecentLowDutyPaidStock
			item.IsSparkling = IsSparkling
			item.IsStockItem = IsStockItem
			item.IsVegan = IsVegan
			item.IsVegetarian = IsVegetarian
			item.ProductCategoryID = ProductCategoryID
			item.ProductID = ProductID
			item.ProductSubCategoryID = ProductSubCategoryID
			item.ProductTypeID = ProductTypeID
			item.Vintage = Vintage
			item.ProducerID = ProducerID
			item.IsAgency = IsAgency
			item.IsVindies = IsVindies
			item.CacheItemID = Me.CacheItemID
			item.CacheExpiryMins = Me.CacheExpiryMins
			item.ExpiryDateTime = Me.ExpiryDateTime
			item.ProcName = Me.ProcName
			item.RootName = Me.RootName
			item.RootDisplayName = Me.RootDisplayName
			item.IsMaxRows = Me.IsMaxRows
			Dim rows = Me.MasterData.AsEnumerable.Where(Function(row) (item.HasDutyPaidStock = False OrElse row.Field(Of Boolean)(Fields.HASDUTYPAIDSTOCK) = True) AndAlso
						(item.IsActive = False OrElse row.Field(Of Boolean)(Fields.ISACTIVE) = True) AndAlso
						(item.IsBiodynamic = False OrElse row.Field(Of Boolean)(Fields.ISBIODYNAMIC) = True) AndAlso
						(item.IsDutyPaidStockRequired = False OrElse row.Field(Of Boolean)(Fields.ISDUTYPAIDSTOCKREQUIRED) = True) AndAlso
						(item.IsFineWine = False OrElse row.Field(Of Boolean)(Fields.ISFINEWINE) = True) AndAlso
						(item.IsOrganic = False OrElse row.Field(Of Boolean)(Fields.ISORGANIC) = True) AndAlso
						(item.IsRecentLowDutyPaidStock = False OrElse row.Field(Of Boolean)(Fields.ISRECENTLOWDUTYPAIDSTOCK) = True) AndAlso
						(item.IsSparkling = False OrElse row.Field(Of Boolean)(Fields.ISSPARKLING) = True) AndAlso
						(item.IsStockItem = False OrElse row.Field(Of Boolean)(Fields.ISSTOCKITEM) = True) AndAlso
						(item.IsVegan = False OrElse row.Field(Of Boolean)(Fields.ISVEGAN) = True) AndAlso
						(item.IsVegetarian = False OrElse row.Field(Of Boolean)(Fields.ISVEGETARIAN) = True) AndAlso
						(item.ProductCategoryID Is Nothing OrElse ExactMatch(row.Field(Of Integer?)(Fields.PRODUCTCATEGORYID), item.ProductCategoryID)) AndAlso
						(item.ProductID Is Nothing OrElse ExactMatch(row.Field(Of Integer?)(Fields.PRODUCTID), item.ProductID)) AndAlso
						(item.ProductSubCategoryID Is Nothing OrElse ExactMatch(row.Field(Of Integer?)(Fields.PRODUCTSUBCATEGORYID), item.ProductSubCategoryID)) AndAlso
						(item.ProductTypeID Is Nothing OrElse ExactMatch(row.Field(Of Integer?)(Fields.PRODUCTTYPEID), item.ProductTypeID)) AndAlso
						(item.Vintage Is Nothing OrElse ExactMatch(row.Field(Of Integer?)(Fields.VINTAGE), item.Vintage)) AndAlso
						(item.ProducerID Is Nothing OrElse ExactMatch(row.Field(Of Integer?)(Fields.PRODUCERID), item.ProducerID)) AndAlso
						(item.IsAgency = False OrElse row.Field(Of Boolean)(Fields.ISAGENCY) = True) AndAlso
						(item.IsVindies = False OrElse row.Field(Of Boolean)(Fields.ISVINDIES) = True)).ToList
			item.MasterData = If(rows.Count > 0, rows.CopyToDataTable, Me.MasterData.Clone)
			Return item
		End Function

	End Class

End Namespace
