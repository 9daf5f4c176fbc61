' Declares, within the Fields class, shared GridColumn properties for the details grid, split into
' a standard group of status and error columns and a group of interface columns, each holding one
' column object that other code reads or sets through the type name.
Option Strict On
Option Explicit On

Imports CloudStreet.WinForms.Controls.Grids

Namespace SalesOrderLine_SalesAnalysis.Details
    Partial Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields

        Partial Friend Structure Grid_Columns

            '----------------------------------------------------------------------------------
            ' STANDARD COLUMN NAMES
            '----------------------------------------------------------------------------------

            Public Shared Property COLUMN_ISVALID As GridColumn

            ''' <summary>
            ''' Like every property here it is Shared, so one value serves all Fields instances and
            ''' Grid_Columns never needs an instance.
            ''' </summary>
            Public Shared Property COLUMN_HASCHANGED As GridColumn

            Public Shared Property COLUMN_ISDELETED As GridColumn

            Public Shared Property COLUMN_ERRORFLAG As GridColumn

            Public Shared Property COLUMN_ERRORBUTTON As GridColumn

            ''' <summary>
            ''' Auto-implemented, so a read before any assignment returns Nothing rather than
            ''' throwing.
            ''' </summary>
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            '----------------------------------------------------------------------------------
            ' INTERFACE COLUMNS
            '----------------------------------------------------------------------------------

            Public Shared Property AccountManagerUID As GridColumn

            ''' <summary>
            ''' Interface columns follow the same pattern as the standard ones: one shared, settable
            ''' GridColumn per name, with no checks on assignment.
            ''' </summary>
            Public Shared Property ClientID As GridColumn

            Public Shared Property ClientPriceGroupID As GridColumn

            Public Shared Property ClientTypeID As GridColumn

            Public Shared Property ColourID As GridColumn

            Public Shared Property DeliveryMethodID As GridColumn

            Public Shared Property DispatchLocationID As GridColumn

            Public Shared Property FilterOrderStatusID As GridColumn

            Public Shared Property FilterSaleLocationID As GridColumn

            ''' <summary>
            ''' Because it is Shared, a GridColumn assigned here stays referenced for the life of
            ''' the application domain unless it is reassigned.
            ''' </summary>
            Public Shared Property ID As GridColumn

            Public Shared Property IsAgency As GridColumn

            Public Shared Property IsAgencyOrVindies As GridColumn

            Public Shared Property IsBiodynamic As GridColumn

            Public Shared Property IsBonded As GridColumn

            Public Shared Property IsBroking As GridColumn

            Public Shared Property IsDutyPaid As GridColumn

            Public Shared Property IsFineWine As GridColumn

            Public Shared Property IsNotAgencyAndNotVindies As GridColumn

            Public Shared Property IsNotDelivery As GridColumn

            Public Shared Property IsOrganic As GridColumn

            Public Shared Property IsSparkling As GridColumn

            Public Shared Property IsTilburyDispatch As GridColumn

            Public Shared Property IsVegan As GridColumn

            ''' <summary>
            ''' The interface columns are listed in alphabetical order, which this last entry
            ''' completes.
            ''' </summary>
            Public Shared Property IsVegetarian As GridColumn
        End Structure
    End Class
End Namespace
