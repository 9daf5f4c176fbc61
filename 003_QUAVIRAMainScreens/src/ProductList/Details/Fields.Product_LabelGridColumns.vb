' Declares the column slots of the product label grid inside the partial Fields class. Every
' property is Shared, so one set of columns is held for the whole process rather than one per
' Fields instance or per open screen.
Imports CloudStreet.WinForms.Factories
Imports CloudStreet.WinForms.Interfaces
Imports Telerik.WinControls.UI
Imports QUAVIRA.Common.DAL.Framework
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.FilterPanels

Namespace ProductList.Details

    Partial Public Class Fields
        Implements IFields

#Region " Column Declarations "
        ''' <summary>
        ''' The structure has no instance members, so creating a value of it holds nothing. Only the
        ''' Shared properties carry column references.
        ''' </summary>
        Friend Structure Product_LabelGrid_Columns
            ''' <summary>
            ''' The first six columns hold row state and error display, and the columns after them
            ''' hold the product data.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' ProductID sits among the data columns and is stored like any other column here.
            ''' </summary>
            Public Shared Property ProductID As GridColumn
            Public Shared Property ProductName As GridColumn
            Public Shared Property ProducerName As GridColumn
            Public Shared Property Vintage As GridColumn
            Public Shared Property RegionName As GridColumn
            Public Shared Property CountryName As GridColumn
            Public Shared Property ShortTastingNote As GridColumn
            Public Shared Property RetailPriceText As GridColumn
        End Structure
#End Region

    End Class

End Namespace
