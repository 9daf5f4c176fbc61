' Declares the Grid property and a structure whose shared properties hold every column of the
' Actions grid. The Fields constructor assigns all of these columns before building the grid.
Imports QUAVIRA.Common
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces


Namespace Action.List
Partial Public Class Fields

    Public Property Grid As Grid


    ''' <summary>
    ''' Holds no instance data; every member is Shared, so all Fields instances see one set of
    ''' columns. Each member is Nothing until a Fields constructor first runs, and each later
    ''' construction replaces them.
    ''' </summary>
    Friend Structure Grid_Columns

#Region " Common "

        Public Shared Property COLUMN_ISVALID As GridColumn

        Public Shared Property COLUMN_HASCHANGED As GridColumn

        Public Shared Property COLUMN_ISDELETED As GridColumn

        Public Shared Property COLUMN_ERRORFLAG As GridColumn

        Public Shared Property COLUMN_ERRORBUTTON As GridColumn

        Public Shared Property COLUMN_ERRORTEXT As GridColumn

#End Region

#Region " Cols "

        Public Shared Property AccountManagerUID As GridColumn
        Public Shared Property ActionByUID As GridColumn
        Public Shared Property ActionFilterID As GridColumn
        Public Shared Property ClientID As GridColumn
        Public Shared Property ContactLogID As GridColumn
        Public Shared Property IsClient As GridColumn
        Public Shared Property IsSupplier As GridColumn
        Public Shared Property SupplierID As GridColumn
        Public Shared Property TrafficLightID As GridColumn

        Public Shared Property CompanyName As GridColumn
        Public Shared Property PostSeparator8033 As GridColumn
        Public Shared Property ContactName As GridColumn
        Public Shared Property Subject As GridColumn
        Public Shared Property ShortNotes As GridColumn
        Public Shared Property ActionDate As GridColumn
        Public Shared Property ActionByUserInitials As GridColumn
        Public Shared Property ActionPriorityName As GridColumn
        Public Shared Property AddedByUserDisplayName As GridColumn
        Public Shared Property AddedDateTime As GridColumn
        Public Shared Property ContactLogStatusName As GridColumn
    
#End Region

#Region " Grid Dropdown Button Items "

        ''' <summary>
        ''' Assigned last in the constructor because its menu items read IsClient and IsSupplier
        ''' from this same structure.
        ''' </summary>
        Public Shared Property GridDropdownButton As GridColumn

#End Region

    End Structure

End Class
End Namespace
