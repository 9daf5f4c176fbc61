' Holds the filter settings for a cached product list and either turns them into SQL parameters or
' applies part of them in memory to the cached rows. SQLParameters builds one input SqlParameter
' per filter, and LinqParameters copies that list. ApplyLinq builds a new item from this one's
' filters and replaces the in-memory filter values with its arguments. It then copies the
' base-class cache settings and keeps only the MasterData rows that pass every active filter. The
' returned item gets its own table, and this item's MasterData is only read.
Imports System.Data.SqlClient
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Helpers

Namespace DAL.Silos.Product_List
	''' <summary>
	''' MasterData, CacheItemID, CacheExpiryMins, ExpiryDateTime, ProcName, RootName,
	''' RootDisplayName and IsMaxRows come from the framework base class. ApplyLinq reads or copies
	''' them but does not define them.
	''' </summary>
	Public Class CacheItem
		Inherits QUAVIRA.Common.DAL.Framework.CacheItem
#Region " Shared Method declarations "
#End Region
#Region " Properties "
#Region " Filter Properties "
		''' <summary>
		''' ApplyLinq reads each nullable filter as "no filter" when it is Nothing, and each Boolean
		''' filter as "no filter" when it is False. A False flag never selects rows whose column is
		''' false. It only stops that column from being tested.
		''' </summary>
		Public Property AddedDateFrom As Date?
		Public Property DBSearchText As String
		Public Property ColourID As Integer?
		Public Property ExciseCodeID As Integer?
		Public Property IsActive As Boolean
		Public Property IsBiodynamic As Boolean
		Public Property IsFineWine As Boolean
		Public Property IsOrganic As Boolean
		Public Property IsSparkling As Boolean
		Public Property ProducerID As Integer?
		Public Property ProductCategoryID As Integer?
		Public Property ProductSubCategoryID As Integer?
		''' <summary>
		''' ProductTagID, ProductVarietyID, SearchRegionID and SupplierID reach SQLParameters and
		''' are copied by ApplyLinq, but the in-memory row filter never tests them.
		''' </summary>
		Public Property ProductTagID As Integer?
		Public Property ProductTypeID As Integer?
		Public Property ProductVarietyID As Integer?
		Public Property SearchRegionID As Integer?
		Public Property SupplierID As Integer?
		Public Property Vintage As Integer?
		Public Property IsAgency As Boolean
		Public Property IsPending As Boolean
		Public Property IsVegan As Boolean
		Public Property IsVegetarian As Boolean
		Public Property IsVindies As Boolean
		Public Property IsWebAlways As Boolean
		Public Property IsWebIfStock As Boolean
		Public Property IsAgencyOrVindies As Boolean
		Public Property IsNotAgencyAndNotVindies As Boolean
		Public Property IsWebBonded As Boolean
		Public Property IsWebDutyPaid As Boolean
		Public Property IsUserProduct As Boolean
		''' <summary>
		''' The strength bounds are sent only through SQLParameters. ApplyLinq keeps this item's
		''' values without overriding them and does not compare rows against them.
		''' </summary>
		Public Property MaxProductStrength As Decimal?
		Public Property MinProductStrength As Decimal?
#End Region
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				' A new list is built on every read, so changes a caller makes to it are lost on
				' the next access. Parameter names match the property names, and all 32 entries
				' are added in this fixed order.
				Dim parameters As New List(Of SqlParameter)
				parameters.Add(ParameterHelper.CreateParameter("AddedDateFrom", SqlDbType.Date, ParameterDirection.Input, AddedDateFrom))
				' No size is given here for the VarChar parameter or precision for the Decimal
				' ones. Whatever CreateParameter sets for these, and how it treats a Nothing
				' value, is decided inside ParameterHelper.
				parameters.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
				parameters.Add(ParameterHelper.CreateParameter("ColourID", SqlDbType.Int, ParameterDirection.Input, ColourID))
				parameters.Add(ParameterHelper.CreateParameter("ExciseCodeID", SqlDbType.Int, ParameterDirection.Input, ExciseCodeID))
				parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
				parameters.Add(ParameterHelper.CreateParameter("IsBiodynamic", SqlDbType.Bit, ParameterDirection.Input, IsBiodynamic))
				parameters.Add(ParameterHelper.CreateParameter("IsFineWine", SqlDbType.Bit, ParameterDirection.Input, IsFineWine))
				parameters.Add(ParameterHelper.CreateParameter("IsOrganic", SqlDbType.Bit, ParameterDirection.Input, IsOrganic))
				parameters.Add(ParameterHelper.CreateParameter("IsSparkling", SqlDbType.Bit, ParameterDirection.Input, IsSparkling))
				parameters.Add(ParameterHelper.CreateParameter("ProducerID", SqlDbType.Int, ParameterDirection.Input, ProducerID))
				parameters.Add(ParameterHelper.CreateParameter("ProductCategoryID", SqlDbType.Int, ParameterDirection.Input, ProductCategoryID))
				parameters.Add(ParameterHelper.CreateParameter("ProductSubCategoryID", SqlDbType.Int, ParameterDirection.Input, ProductSubCategoryID))
				parameters.Add(ParameterHelper.CreateParameter("ProductTagID", SqlDbType.Int, ParameterDirection.Input, ProductTagID))
				parameters.Add(ParameterHelper.CreateParameter("ProductTypeID", SqlDbType.Int, ParameterDirection.Input, ProductTypeID))
				parameters.Add(ParameterHelper.CreateParameter("ProductVarietyID", SqlDbType.Int, ParameterDirection.Input, ProductVarietyID))
				parameters.Add(ParameterHelper.CreateParameter("SearchRegionID", SqlDbType.Int, ParameterDirection.Input, SearchRegionID))
				parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
				parameters.Add(ParameterHelper.CreateParameter("Vintage", SqlDbType.Int, ParameterDirection.Input, Vintage))
				parameters.Add(ParameterHelper.CreateParameter("IsAgency", SqlDbType.Bit, ParameterDirection.Input, IsAgency))
				parameters.Add(ParameterHelper.CreateParameter("IsPending", SqlDbType.Bit, ParameterDirection.Input, IsPending))
				parameters.Add(ParameterHelper.CreateParameter("IsVegan", SqlDbType.Bit, ParameterDirection.Input, IsVegan))
				parameters.Add(ParameterHelper.CreateParameter("IsVegetarian", SqlDbType.Bit, ParameterDirection.Input, IsVegetarian))
				parameters.Add(ParameterHelper.CreateParameter("IsVindies", SqlDbType.Bit, ParameterDirection.Input, IsVindies))
				parameters.Add(ParameterHelper.CreateParameter("IsWebAlways", SqlDbType.Bit, ParameterDirection.Input, IsWebAlways))
				parameters.Add(ParameterHelper.CreateParameter("IsWebIfStock", SqlDbType.Bit, ParameterDirection.Input, IsWebIfStock))
				parameters.Add(ParameterHelper.CreateParameter("IsAgencyOrVindies", SqlDbType.Bit, ParameterDirection.Input, IsAgencyOrVindies))
				parameters.Add(ParameterHelper.CreateParameter("IsNotAgencyAndNotVindies", SqlDbType.Bit, ParameterDirection.Input, IsNotAgencyAndNotVindies))
				parameters.Add(ParameterHelper.CreateParameter("IsWebBonded", SqlDbType.Bit, ParameterDirection.Input, IsWebBonded))
				parameters.Add(ParameterHelper.CreateParameter("IsWebDutyPaid", SqlDbType.Bit, ParameterDirection.Input, IsWebDutyPaid))
				parameters.Add(ParameterHelper.CreateParameter("IsUserProduct", SqlDbType.Bit, ParameterDirection.Input, IsUserProduct))
				parameters.Add(ParameterHelper.CreateParameter("MaxProductStrength", SqlDbType.Decimal, ParameterDirection.Input, MaxProductStrength))
				parameters.Add(ParameterHelper.CreateParameter("MinProductStrength", SqlDbType.Decimal, ParameterDirection.Input, MinProductStrength))

				Return parameters
			End Get
		End Property
		''' <summary>
		''' Returns a separate list holding the same parameter objects as SQLParameters. Each read
		''' rebuilds SQLParameters underneath, so the two reads in ApplyLinq's condition create two
		''' lists.
		''' </summary>
		Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
			Get
				Dim parameters As New List(Of SqlParameter)
				parameters.AddRange(SQLParameters)
				Return parameters
			End Get
		End Property
#End Region
#Region " Public Methods "
		''' <summary>
		''' With nothing set, every nullable filter is Nothing and every Boolean is False, so
		''' ApplyLinq on such an item tests no column.
		''' </summary>
		Public Sub New()
			'# Empty function to create a new CacheItem without having to pass a DataRow.
		End Sub
		''' <summary>
		''' All 32 arguments are positional, and many neighbouring ones share a type. Swapping two
		''' Booleans here or in ApplyLinq's call compiles silently and moves a filter to the wrong
		''' column.
		''' </summary>
		Public Sub New(ByVal AddedDateFrom As Date?, ByVal DBSearchText As String, ByVal ColourID As Integer?, ByVal ExciseCodeID As Integer?, _
			 ByVal IsActive As Boolean, ByVal IsBiodynamic As Boolean, ByVal IsFineWine As Boolean, _
			 ByVal IsOrganic As Boolean, ByVal IsSparkling As Boolean, ByVal ProducerID As Integer?, _
			 ByVal ProductCategoryID As Integer?, ByVal ProductSubCategoryID As Integer?, ByVal ProductTagID As Integer?, _
			 ByVal ProductTypeID As Integer?, ByVal ProductVarietyID As Integer?, ByVal SearchRegionID As Integer?, _
			 ByVal SupplierID As Integer?, ByVal Vintage As Integer?, ByVal IsAgency As Boolean, _
			 ByVal IsPending As Boolean, ByVal IsVegan As Boolean, ByVal IsVegetarian As Boolean, _
			 ByVal IsVindies As Boolean, ByVal IsWebAlways As Boolean, ByVal IsWebIfStock As Boolean, _
			 ByVal IsAgencyOrVindies As Boolean, ByVal IsNotAgencyAndNotVindies As Boolean, ByVal IsWebBonded As Boolean, _
			 ByVal IsWebDutyPaid As Boolean, ByVal IsUserProduct As Boolean, ByVal MaxProductStrength As Decimal?, ByVal MinProductStrength As Decimal?)

			Me.AddedDateFrom = AddedDateFrom
			Me.DBSearchText = DBSearchText
			Me.ColourID = ColourID
			Me.ExciseCodeID = ExciseCodeID
			Me.IsActive = IsActive
			Me.IsBiodynamic = IsBiodynamic
			Me.IsFineWine = IsFineWine
			Me.IsOrganic = IsOrganic
			Me.IsSparkling = IsSparkling
			Me.ProducerID = ProducerID
			Me.ProductCategoryID = ProductCategoryID
			Me.ProductSubCategoryID = ProductSubCategoryID
			Me.ProductTagID = ProductTagID
			Me.ProductTypeID = ProductTypeID
			Me.ProductVarietyID = ProductVarietyID
			Me.SearchRegionID = SearchRegionID
			Me.SupplierID = SupplierID
			Me.Vintage = Vintage
			Me.IsAgency = IsAgency
			Me.IsPending = IsPending
			Me.IsVegan = IsVegan
			Me.IsVegetarian = IsVegetarian
			Me.IsVindies = IsVindies
			Me.IsWebAlways = IsWebAlways
			Me.IsWebIfStock = IsWebIfStock
			Me.IsAgencyOrVindies = IsAgencyOrVindies
			Me.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies
			Me.IsWebBonded = IsWebBonded
			Me.IsWebDutyPaid = IsWebDutyPaid
			Me.IsUserProduct = IsUserProduct
			Me.MaxProductStrength = MaxProductStrength
			Me.MinProductStrength = MinProductStrength

		End Sub
		''' <summary>
		''' Returns a new filtered item rather than changing this one. The arguments cover only the
		''' filters tested against MasterData below. AddedDateFrom, DBSearchText, ProductTagID,
		''' ProductVarietyID, SearchRegionID, SupplierID and the strength bounds are not among them.
		''' </summary>
		Public Function ApplyLinq(ColourID As Integer?, ExciseCodeID As Integer?, IsActive As Boolean, IsBiodynamic As Boolean, IsFineWine As Boolean, IsOrganic As Boolean, IsSparkling As Boolean, ProducerID As Integer?, ProductCategoryID As Integer?, ProductSubCategoryID As Integer?, ProductTypeID As Integer?, Vintage As Integer?, IsAgency As Boolean, IsPending As Boolean, IsVegan As Boolean, IsVegetarian As Boolean, IsVindies As Boolean, IsWebAlways As Boolean, IsWebIfStock As Boolean, IsAgencyOrVindies As Boolean, IsNotAgencyAndNotVindies As Boolean, IsWebBonded As Boolean, IsWebDutyPaid As Boolean, IsUserProduct As Boolean) As CacheItem

			' First copies every filter of this item, so the filters that no argument overrides
			' keep their current values on the result.
			Dim oItem As New CacheItem(Me.AddedDateFrom, Me.DBSearchText, Me.ColourID, Me.ExciseCodeID, _
			Me.IsActive, Me.IsBiodynamic, Me.IsFineWine, Me.IsOrganic, Me.IsSparkling, Me.ProducerID, Me.ProductCategoryID, _
			Me.ProductSubCategoryID, Me.ProductTagID, Me.ProductTypeID, Me.ProductVarietyID, Me.SearchRegionID, Me.SupplierID, _
			Me.Vintage, Me.IsAgency, Me.IsPending, Me.IsVegan, Me.IsVegetarian, Me.IsVindies, Me.IsWebAlways, _
			Me.IsWebIfStock, Me.IsAgencyOrVindies, Me.IsNotAgencyAndNotVindies, Me.IsWebBonded, Me.IsWebDutyPaid, Me.IsUserProduct, Me.MaxProductStrength, Me.MinProductStrength)


			'# We're Only Focusing Here on Item that Can Get Into Lists So Far from Ticked Search Options

			oItem.ColourID = ColourID
			' Together with ColourID just above, these assignments make the arguments, not this
			' item's values, decide the row filter. For example, passing IsVegan False removes a
			' vegan filter that this item had set.
			oItem.ExciseCodeID = ExciseCodeID
			oItem.IsActive = IsActive
			oItem.IsBiodynamic = IsBiodynamic
			oItem.IsFineWine = IsFineWine
			oItem.IsOrganic = IsOrganic
			oItem.IsSparkling = IsSparkling
			oItem.ProducerID = ProducerID
			oItem.ProductCategoryID = ProductCategoryID
			oItem.ProductSubCategoryID = ProductSubCategoryID
			oItem.ProductTypeID = ProductTypeID
			oItem.Vintage = Vintage

			oItem.IsAgency = IsAgency
			oItem.IsPending = IsPending
			oItem.IsVegan = IsVegan
			oItem.IsVegetarian = IsVegetarian
			oItem.IsVindies = IsVindies
			oItem.IsWebAlways = IsWebAlways
			oItem.IsWebIfStock = IsWebIfStock
			oItem.IsAgencyOrVindies = IsAgencyOrVindies
			oItem.IsNotAgencyAndNotVindies = IsNotAgencyAndNotVindies
			oItem.IsWebBonded = IsWebBonded
			oItem.IsWebDutyPaid = IsWebDutyPaid
			oItem.IsUserProduct = IsUserProduct

			' The base-class cache settings pass over unchanged, so the filtered item keeps the
			' same CacheItemID, expiry, ProcName and root names as its source.
			oItem.CacheItemID = CacheItemID
			oItem.CacheExpiryMins = CacheExpiryMins
			oItem.ExpiryDateTime = ExpiryDateTime
			oItem.ProcName = ProcName
			oItem.RootName = RootName
			oItem.RootDisplayName = RootDisplayName
			oItem.IsMaxRows = IsMaxRows

			' The filter runs only when the parameter list has entries. The list is built from the
			' 32 fixed Add calls, so its count does not depend on the filter values.
			If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
				' An ID filter with no value is skipped. With a value, a row whose column is null
				' makes the comparison give Nothing, so that row is dropped. ToList reads the
				' rows inside the Try below.
				Dim dL As IEnumerable(Of DataRow)
				' Each clause gives True when its filter is off, so only switched-on filters can
				' reject a row. Worked example: ColourID 5 and IsOrganic True, all else off, keeps
				' rows whose COLOURID is 5 and whose ISORGANIC is true. A row with COLOURID 7 is
				' rejected. A Boolean column holding DBNull makes Field(Of Boolean) throw when its
				' filter is on.
				Try
					' # LINQ Filters 
					dL = From row In MasterData _
						 Where If(oItem.ColourID.HasValue, oItem.ColourID.HasValue AndAlso row.Field(Of Integer?)(Fields.COLOURID) = oItem.ColourID, True) _
						 AndAlso If(oItem.ExciseCodeID.HasValue, oItem.ExciseCodeID.HasValue AndAlso row.Field(Of Integer?)(Fields.EXCISECODEID) = oItem.ExciseCodeID, True) _
						 AndAlso If(oItem.IsActive, row.Field(Of Boolean)(Fields.ISACTIVE), True) _
						 AndAlso If(oItem.IsBiodynamic, row.Field(Of Boolean)(Fields.ISBIODYNAMIC), True) _
						 AndAlso If(oItem.IsFineWine, row.Field(Of Boolean)(Fields.ISFINEWINE), True) _
						 AndAlso If(oItem.IsOrganic, row.Field(Of Boolean)(Fields.ISORGANIC), True) _
						 AndAlso If(oItem.IsSparkling, row.Field(Of Boolean)(Fields.ISSPARKLING), True) _
						 AndAlso If(oItem.ProducerID.HasValue, oItem.ProducerID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCERID) = oItem.ProducerID, True) _
						 AndAlso If(oItem.ProductCategoryID.HasValue, oItem.ProductCategoryID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTCATEGORYID) = oItem.ProductCategoryID, True) _
						 AndAlso If(oItem.ProductSubCategoryID.HasValue, oItem.ProductSubCategoryID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTSUBCATEGORYID) = oItem.ProductSubCategoryID, True) _
						 AndAlso If(oItem.ProductTypeID.HasValue, oItem.ProductTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.PRODUCTTYPEID) = oItem.ProductTypeID, True) _
						 AndAlso If(oItem.Vintage.HasValue, oItem.Vintage.HasValue AndAlso row.Field(Of Integer?)(Fields.VINTAGE) = oItem.Vintage, True) _
						 AndAlso If(oItem.IsAgency, row.Field(Of Boolean)(Fields.ISAGENCY), True) _
						 AndAlso If(oItem.IsPending, row.Field(Of Boolean)(Fields.ISPENDING), True) _
						 AndAlso If(oItem.IsVegan, row.Field(Of Boolean)(Fields.ISVEGAN), True) _
						 AndAlso If(oItem.IsVegetarian, row.Field(Of Boolean)(Fields.ISVEGETARIAN), True) _
						 AndAlso If(oItem.IsVindies, row.Field(Of Boolean)(Fields.ISVINDIES), True) _
						 AndAlso If(oItem.IsWebAlways, row.Field(Of Boolean)(Fields.ISWEBALWAYS), True) _
						 AndAlso If(oItem.IsWebIfStock, row.Field(Of Boolean)(Fields.ISWEBIFSTOCK), True) _
						 AndAlso If(oItem.IsAgencyOrVindies, row.Field(Of Boolean)(Fields.ISAGENCYORVINDIES), True) _
						 AndAlso If(oItem.IsNotAgencyAndNotVindies, row.Field(Of Boolean)(Fields.ISNOTAGENCYANDNOTVINDIES), True) _
						 AndAlso If(oItem.IsWebBonded, row.Field(Of Boolean)(Fields.ISWEBBONDED), True) _
						 AndAlso If(oItem.IsWebDutyPaid, row.Field(Of Boolean)(Fields.ISWEBDUTYPAID), True) _
						 AndAlso If(oItem.IsUserProduct, row.Field(Of Boolean)(Fields.ISUSERPRODUCT), True) _
						 Select row
					' Materialising here also means the later Count and CopyToDataTable read a
					' fixed list and do not run the query again over MasterData.
					dL = dL.ToList()
				Catch ex As Exception
					' Any failure while reading rows, such as a missing column name or a null in a
					' tested Boolean column, leaves as this one exception type. The original error
					' is kept as InnerException.
					Throw New Exception("Linq filtering exception for Product_List", ex)
				End Try

				' CopyToDataTable throws when given no rows, so an empty match must take the other
				' branch.
				If dL IsNot Nothing AndAlso dL.Count > 0 Then
					' Builds a new DataTable holding copies of the matching rows, so the result
					' does not share rows with this item's table.
					oItem.MasterData = dL.CopyToDataTable
				Else
					' Clone copies only the schema, so a search with no matches still returns a
					' table with the right columns and zero rows instead of Nothing.
					oItem.MasterData = MasterData.Clone()
				End If
			Else
				' Copy gives the result its own table with the full schema and every row, so later
				' changes to either item's MasterData do not reach the other.
				oItem.MasterData = MasterData.Copy()
			End If

			' The caller receives the new item, and this item's filters and MasterData are left as
			' they were before the call.
			Return oItem


		End Function

#End Region
	End Class
End Namespace
