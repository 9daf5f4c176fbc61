' Holds the shared column handles for the categorised stock grid, plus two module-level cache
' holders: one for the main grid and one for the categorised grid. The column properties are
' Shared and start as Nothing, so they must be assigned before any of them is read, and every
' reader sees the same instances. Each module keeps one CacheItem. Its IsValid check drops that
' item once the data layer no longer reports it or its expiry time has been reached, so callers
' should check IsValid before reading CacheItem.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Grids

Namespace Movement_RetailStock.Details
	Partial Public Class Fields
		Implements IFields

		''' <summary>
		''' The structure has no instance members; it serves only to group Shared column properties,
		''' so creating an instance of it adds nothing.
		''' </summary>
		Friend Structure CategorisedGrid_Columns
			Public Shared Property COLUMN_ISVALID As GridColumn
			Public Shared Property COLUMN_HASCHANGED As GridColumn
			Public Shared Property COLUMN_ISDELETED As GridColumn
			Public Shared Property COLUMN_ERRORFLAG As GridColumn
			Public Shared Property COLUMN_ERRORBUTTON As GridColumn
			Public Shared Property COLUMN_ERRORTEXT As GridColumn

			Public Shared Property ColourID As GridColumn
			Public Shared Property HasStock As GridColumn
			Public Shared Property IsActive As GridColumn
			Public Shared Property IsAgency As GridColumn
			Public Shared Property IsAgencyOrVindies As GridColumn
			Public Shared Property IsBiodynamic As GridColumn
			Public Shared Property IsFineWine As GridColumn
			Public Shared Property IsNotAgencyAndNotVindies As GridColumn
			Public Shared Property IsOrganic As GridColumn
			Public Shared Property IsSparkling As GridColumn
			Public Shared Property IsVegan As GridColumn
			Public Shared Property IsVegetarian As GridColumn
			Public Shared Property IsVindies As GridColumn
			Public Shared Property MaxProductStrength As GridColumn
			Public Shared Property MinProductStrength As GridColumn
			Public Shared Property ProducerID As GridColumn
			Public Shared Property ProductCategoryID As GridColumn
			Public Shared Property ProductID As GridColumn
			Public Shared Property ProductSubCategoryID As GridColumn
			Public Shared Property ProductTagID As GridColumn
			Public Shared Property ProductTypeID As GridColumn
			Public Shared Property ProductVarietyID As GridColumn
			Public Shared Property SearchRegionID As GridColumn
			Public Shared Property SupplierID As GridColumn

			Public Shared Property ProductFullName As GridColumn
			Public Shared Property Vintage As GridColumn
			Public Shared Property ProductStrength As GridColumn
			Public Shared Property ColourName As GridColumn
			Public Shared Property ProductTypeName As GridColumn
			Public Shared Property ProductCategoryName As GridColumn
			Public Shared Property ProductSubCategoryName As GridColumn
			Public Shared Property ContinentName As GridColumn
			Public Shared Property CountryName As GridColumn
			Public Shared Property ParentRegionName As GridColumn
			Public Shared Property SubRegionName As GridColumn
			Public Shared Property SubSubRegionName As GridColumn

			Public Shared Property RetailPriceExcVAT As GridColumn
			Public Shared Property RetailPrice As GridColumn
			Public Shared Property BondedPrice As GridColumn
			Public Shared Property ItemCostPrice As GridColumn
			Public Shared Property MarginPercent As GridColumn

			Public Shared Property TotalBondedStockQty As GridColumn
			Public Shared Property TotalDutyPaidStockQty As GridColumn
			Public Shared Property TotalNetStockQty As GridColumn
		End Structure

	End Class

	Friend Module Grid_DATA

		''' <summary>
		''' Module members are effectively Shared, so this single item is seen by every caller for
		''' the life of the application.
		''' </summary>
		Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

		Public Function IsValid() As Boolean
			If CacheItem Is Nothing Then
				Return False
			End If
			' VB's Or does not short-circuit, so both CacheExists and the date comparison run on
			' every call. An entry counts as expired at its ExpiryDateTime as well as after it;
			' for example, an expiry of 10:00:00 fails at exactly 10:00:00.
			If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_RetailStock.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
				' Clearing the item makes later calls return False at the null check without
				' querying the data layer again.
				CacheItem = Nothing
				Return False
			Else
				Return True
			End If
		End Function

	End Module

	Friend Module CategorisedGrid_DATA

		Public Property CacheItem As QUAVIRA.Common.DAL.Framework.CacheItem

		''' <summary>
		''' Follows the same rules as Grid_DATA.IsValid, but against this module's own CacheItem, so
		''' the two caches expire and are cleared independently.
		''' </summary>
		Public Function IsValid() As Boolean
			If CacheItem Is Nothing Then
				Return False
			End If
			If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.Movement_RetailStock.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
				CacheItem = Nothing
				Return False
			Else
				Return True
			End If
		End Function

	End Module

End Namespace
