' Gives the partial Fields class, which implements the IFields interface, a nested holder of grid
' column references for the internal client price grid. Each column is a Shared auto-property, so
' one reference per column is held at type level and seen by every Fields instance and by any code
' in the assembly that reads it. No property is given a value in this file, so each reads as
' Nothing until it is assigned.
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.ORM

Namespace ClientPrice.Details
Partial Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields


#Region " Members "

    ''' <summary>
    ''' Declared as a Structure but it has only Shared members, so a value of this type holds no
    ''' data and every access goes through the type name. Friend scope limits visibility to this
    ''' assembly.
    ''' </summary>
    Friend Structure ClientPrice_InternalGrid_Columns

        ''' <summary>
        ''' The six upper-case COLUMN_ properties are named apart from the field-named columns
        ''' below. Assigning any one of them replaces the reference for every reader at once,
        ''' because there is one copy per application domain.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' From here on the properties are named after data fields, covering identifiers and flags
        ''' alike. Each holds only a GridColumn reference and says nothing about the field's type.
        ''' </summary>
        Public Shared Property AccountManagerUID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ClientID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ClientPriceGroupID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ClientPriceID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsActive As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsAgency As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsAgencyOrVindies As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsBiodynamic As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsFineWine As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsNotAgencyAndNotVindies As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsOrganic As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsSparkling As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsVegan As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsVegetarian As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property IsVindies As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property MaxProductStrength As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property MinProductStrength As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProducerID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductCategoryID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductSubCategoryID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductTypeID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property SupplierID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property TrafficLightID As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Name and display columns such as ClientName sit beside the ID columns above. This type
        ''' does not link the two kinds in any way.
        ''' </summary>
        Public Shared Property ClientName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductFullName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ClientPriceTypeName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductTypeName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductStrength As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' PriceExcVAT and PriceIncVAT are separate references. Nothing here derives one from the
        ''' other, so each must be assigned on its own.
        ''' </summary>
        Public Shared Property PriceExcVAT As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property PriceIncVAT As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ItemPrice As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ItemCostPrice As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property Margin As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property DaysSinceLastSale As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property RefNo As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ClientResalePrice As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ClientMargin As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property RRP As CloudStreet.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' To add a grid column, declare another Shared property in this list. Like the others, it
        ''' reads as Nothing until assigned.
        ''' </summary>
        Public Shared Property AccountManagerUserDisplayName As CloudStreet.WinForms.Controls.Grids.GridColumn

    End Structure

#End Region

#Region " Custom "

#End Region

End Class
End Namespace
