' Declares, inside one partial part of the Fields class that implements IFields, a nested
' structure with one shared GridColumn property for each column of the client-price grid. Every
' property is Shared, so the structure works as a holder rather than something to instantiate, and
' all code reads and writes the same column objects. Each property is Nothing until it is
' assigned, so any code that reads a column needs it to be set first.
Imports CloudStreet.WinForms.Controls.Elements
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Enumerations
Imports CloudStreet.WinForms.Interfaces

Namespace ClientPrice.Details

    Partial Public Class Fields
        Implements IFields

#Region "Fields"

#Region "ClientPriceGrid"
        ''' <summary>
        ''' Friend limits these columns to this assembly. Because the structure has only Shared
        ''' members, an instance of it would carry no data of its own.
        ''' </summary>
        Friend Structure ClientPriceGrid_Columns

            ''' <summary>
            ''' The COLUMN_ entries form a block of their own, declared ahead of and apart from the
            ''' record columns below.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID() As GridColumn
            Public Shared Property COLUMN_HASCHANGED() As GridColumn
            Public Shared Property COLUMN_ISDELETED() As GridColumn
            Public Shared Property COLUMN_ERRORFLAG() As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON() As GridColumn
            Public Shared Property COLUMN_ERRORTEXT() As GridColumn

            ''' <summary>
            ''' These identifier and flag columns are listed alphabetically. Combined names such as
            ''' IsAgencyOrVindies are separate columns from IsAgency and IsVindies, so each one must
            ''' be assigned on its own.
            ''' </summary>
            Public Shared Property AccountManagerUID() As GridColumn
            Public Shared Property ClientID() As GridColumn
            Public Shared Property ClientPriceGroupID() As GridColumn
            Public Shared Property ClientPriceID() As GridColumn
            Public Shared Property IsActive() As GridColumn
            Public Shared Property IsAgency() As GridColumn
            Public Shared Property IsAgencyOrVindies() As GridColumn
            Public Shared Property IsBiodynamic() As GridColumn
            Public Shared Property IsFineWine() As GridColumn
            Public Shared Property IsNotAgencyAndNotVindies() As GridColumn
            Public Shared Property IsNotGroupPrice() As GridColumn
            Public Shared Property IsOrganic() As GridColumn
            Public Shared Property IsSparkling() As GridColumn
            Public Shared Property IsVegan() As GridColumn
            Public Shared Property IsVegetarian() As GridColumn
            Public Shared Property IsVindies() As GridColumn
            Public Shared Property MaxProductStrength() As GridColumn
            Public Shared Property MinProductStrength() As GridColumn
            Public Shared Property ProducerID() As GridColumn
            Public Shared Property ProductCategoryID() As GridColumn
            Public Shared Property ProductID() As GridColumn
            Public Shared Property ProductSubCategoryID() As GridColumn
            Public Shared Property ProductTypeID() As GridColumn
            Public Shared Property SupplierID() As GridColumn
            Public Shared Property TrafficLightID() As GridColumn

            ''' <summary>
            ''' The text name columns are kept in their own block, apart from the identifiers above.
            ''' </summary>
            Public Shared Property ClientPriceTypeName() As GridColumn
            Public Shared Property ClientName() As GridColumn
            Public Shared Property ProductFullName() As GridColumn
            Public Shared Property ProductTypeName() As GridColumn

            ''' <summary>
            ''' These columns follow a fixed listing order rather than the alphabetical order used
            ''' in the identifier block.
            ''' </summary>
            Public Shared Property ProductStrength() As GridColumn
            Public Shared Property PriceExcVAT() As GridColumn
            Public Shared Property PriceIncVAT() As GridColumn
            Public Shared Property ItemPrice() As GridColumn
            Public Shared Property ItemCostPrice() As GridColumn
            Public Shared Property Margin() As GridColumn
            Public Shared Property DaysSinceLastSale() As GridColumn
            Public Shared Property RefNo() As GridColumn
            Public Shared Property ClientResalePrice() As GridColumn
            Public Shared Property ClientMargin() As GridColumn
            Public Shared Property RRP() As GridColumn
            Public Shared Property AccountManagerUserDisplayName() As GridColumn
            ''' <summary>
            ''' DeleteButton is a GridColumn like the others, so it is declared and assigned the
            ''' same way as the data columns.
            ''' </summary>
            Public Shared Property DeleteButton() As GridColumn

        End Structure
#End Region

#End Region

    End Class

End Namespace
