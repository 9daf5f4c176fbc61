' Declares, inside the Fields partial class, a nested structure that holds one shared
' Grids.GridColumn reference per grid column of the details screen. The file has no logic: it only
' declares the slots, and any code that builds or reads the grid uses them through Grid_Columns.
' Since every member is Shared, one set of references serves the whole process, not each open
' form.
Imports Telerik.WinControls.UI
Imports CloudStreet.WinForms.Controls

Namespace Movement_RetailStock.Details
Partial Public Class Fields

	Implements CloudStreet.WinForms.Interfaces.IFields

#Region "Fields"

	''' <summary>
	''' Acts only as a namespace-like holder: it has no instance members, so creating a Grid_Columns
	''' value stores nothing, and a second open Fields screen sees the same column references as the
	''' first.
	''' </summary>
	Friend Structure Grid_Columns

		''' <summary>
		''' Each property starts as Nothing until a column is assigned, so reading one earlier
		''' yields Nothing rather than an error.
		''' </summary>
		Public Shared Property COLUMN_ISVALID As Grids.GridColumn
		Public Shared Property COLUMN_HASCHANGED As Grids.GridColumn
		Public Shared Property COLUMN_ISDELETED As Grids.GridColumn
		Public Shared Property COLUMN_ERRORFLAG As Grids.GridColumn
		Public Shared Property COLUMN_ERRORBUTTON As Grids.GridColumn
		Public Shared Property COLUMN_ERRORTEXT As Grids.GridColumn


		''' <summary>
		''' The ID-named properties are typed as GridColumn like the visible data columns; nothing
		''' here marks which columns are hidden or visible.
		''' </summary>
		Public Shared Property ColourID As Grids.GridColumn

		Public Shared Property HasStock As Grids.GridColumn

		Public Shared Property IsActive As Grids.GridColumn
		Public Shared Property IsAgency As Grids.GridColumn
		Public Shared Property IsAgencyOrVindies As Grids.GridColumn
		Public Shared Property IsBiodynamic As Grids.GridColumn
		Public Shared Property IsFineWine As Grids.GridColumn
		Public Shared Property IsNotAgencyAndNotVindies As Grids.GridColumn
		Public Shared Property IsOrganic As Grids.GridColumn
		Public Shared Property IsSparkling As Grids.GridColumn
		Public Shared Property IsVegan As Grids.GridColumn
		Public Shared Property IsVegetarian As Grids.GridColumn
		Public Shared Property IsVindies As Grids.GridColumn

		Public Shared Property MaxProductStrength As Grids.GridColumn
		Public Shared Property MinProductStrength As Grids.GridColumn

		Public Shared Property ProducerID As Grids.GridColumn
		Public Shared Property ProductCategoryID As Grids.GridColumn
		Public Shared Property ProductID As Grids.GridColumn
		Public Shared Property ProductSubCategoryID As Grids.GridColumn
		Public Shared Property ProductTagID As Grids.GridColumn
		Public Shared Property ProductTypeID As Grids.GridColumn
		Public Shared Property ProductVarietyID As Grids.GridColumn

		Public Shared Property SearchRegionID As Grids.GridColumn
		Public Shared Property SupplierID As Grids.GridColumn

		Public Shared Property ProductFullName As Grids.GridColumn
		''' <summary>
		''' Separator-named entries are ordinary GridColumn slots, declared the same way as the data
		''' columns around them.
		''' </summary>
		Public Shared Property PostSeparator19015 As Grids.GridColumn

		Public Shared Property Vintage As Grids.GridColumn
		Public Shared Property ProductStrength As Grids.GridColumn

		Public Shared Property RetailPriceExcVAT As Grids.GridColumn
		Public Shared Property RetailPrice As Grids.GridColumn
		Public Shared Property BondedPrice As Grids.GridColumn
		Public Shared Property ItemCostPrice As Grids.GridColumn
		Public Shared Property MarginPercent As Grids.GridColumn

		Public Shared Property UnitStockLocationName As Grids.GridColumn
		Public Shared Property UnitNetStockQty As Grids.GridColumn
		Public Shared Property BoANetStockQty As Grids.GridColumn
		Public Shared Property EdinNetStockQty As Grids.GridColumn
		Public Shared Property InvNetStockQty As Grids.GridColumn
		Public Shared Property TilburyDutyPaidNetStockQty As Grids.GridColumn
		Public Shared Property OtherDutyPaidNetStockQty As Grids.GridColumn
		Public Shared Property TilburyBondedNetStockQty As Grids.GridColumn
		Public Shared Property OtherBondedNetStockQty As Grids.GridColumn
		Public Shared Property PreSeparator20520 As Grids.GridColumn
		Public Shared Property TotalNetStockQty As Grids.GridColumn

		''' <summary>
		''' Declared last, but nothing in this structure sets the order of the grid's columns.
		''' </summary>
		Public Shared Property GridDropdownButton As Grids.GridColumn

	End Structure

#End Region

End Class
End Namespace
