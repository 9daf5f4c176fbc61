' Holds one shared set of GridColumn references for the product list details fields, kept as
' properties of a structure nested in the Fields partial class. Every property is Shared, so all
' Fields instances, and any code in the assembly given Friend access, read and write the same
' column objects. Assigning a property therefore replaces that column for every reader at once.
Imports CloudStreet.WinForms.Controls.Grids

Namespace ProductList.Details
    Partial Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields

#Region "Grid_Columns"
        ''' <summary>
        ''' The structure has no instance members, so an instance of it carries nothing; members are
        ''' reached as Grid_Columns.Name. No property has an initializer, so each stays Nothing
        ''' until it is assigned, and reading one before then yields Nothing.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' These six upper-case properties form their own group ahead of the alphabetical block
            ''' below.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' From here to SupplierID the properties run in alphabetical order. Each is an
            ''' independent shared slot, so changing one never affects another.
            ''' </summary>
            Public Shared Property ColourID As GridColumn
            Public Shared Property ExciseCodeID As GridColumn
            Public Shared Property IsActive As GridColumn
            Public Shared Property IsAgency As GridColumn
            Public Shared Property IsAgencyOrVindies As GridColumn
            Public Shared Property IsBiodynamic As GridColumn
            Public Shared Property IsFineWine As GridColumn
            Public Shared Property IsNotAgencyAndNotVindies As GridColumn
            Public Shared Property IsNotSelection As GridColumn
            Public Shared Property IsOrganic As GridColumn
            Public Shared Property IsPending As GridColumn
            Public Shared Property IsSelection As GridColumn
            Public Shared Property IsSparkling As GridColumn
            Public Shared Property IsVegan As GridColumn
            Public Shared Property IsVegetarian As GridColumn
            Public Shared Property IsVindies As GridColumn
            Public Shared Property IsWebAlways As GridColumn
            Public Shared Property IsWebBonded As GridColumn
            Public Shared Property IsWebDutyPaid As GridColumn
            Public Shared Property IsWebIfStock As GridColumn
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

            ''' <summary>
            ''' This block is not alphabetical, unlike the one above. Like the rest, each entry
            ''' holds a single reference common to the whole process.
            ''' </summary>
            Public Shared Property ProducerName As GridColumn
            Public Shared Property ProductNoText As GridColumn
            Public Shared Property ProductName As GridColumn
            Public Shared Property Vintage As GridColumn
            Public Shared Property ProductStrength As GridColumn
            Public Shared Property RegionName As GridColumn
            Public Shared Property ColourName As GridColumn
            Public Shared Property ProductTypeName As GridColumn
            Public Shared Property ProductCategoryName As GridColumn
            Public Shared Property ProductSubCategoryName As GridColumn
            Public Shared Property ExciseCode As GridColumn
            Public Shared Property RetailPrice As GridColumn
            Public Shared Property ItemCostPrice As GridColumn

            Public Shared Property IsUserProduct As GridColumn
            Public Shared Property EditProductSelectionButton As GridColumn

            ''' <summary>
            ''' This property is declared apart from the groups above, but it is Shared in the same
            ''' way, so every user sees the same column.
            ''' </summary>
            Public Shared Property GridDropdownButton As GridColumn
        End Structure
#End Region

    End Class
End Namespace
