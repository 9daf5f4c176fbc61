' Holds a readable title string for the supplier selector and the key of its grid select button.
Namespace Supplier.Selector

    Module Constants
        Public Const SILO_TITLE As String = "Select Supplier Selection"

        Public Const GRID_SELECTBUTTON As String = "GRID_SELECTBUTTON"
    End Module

End Namespace
