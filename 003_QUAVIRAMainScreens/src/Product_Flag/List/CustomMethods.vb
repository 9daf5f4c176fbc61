' Keeps a product-flag grid row's flag columns consistent after one cell changes: agency and
' Vindies exclude each other, and vegan implies vegetarian. The constructor's configuration
' supplies the column objects, which are matched by reference against the changed column.
Imports CloudStreet.WinForms.Settings

Namespace Product_Flag.List
    Public Class CustomMethods
        Inherits CloudStreet.WinForms.Base.CustomMethods

        Private _cfg As Configuration

        Friend Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        Friend Function Grid_CellValueChanged(ByVal sender As Object, ByVal column As CloudStreet.WinForms.Controls.Grids.GridColumn, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow) As QUAVIRA.Common.Structures.ICustomMethodResult
            Dim fld As Fields = _cfg.Fields

            ' Suppression keeps the cascaded writes below from being handled as further cell
            ' changes.
            WFSV.IsSuppressEvents = True
            ' Only checking a flag clears its partner, so unchecking agency leaves Vindies as it
            ' was.
            If column Is fld.Grid_Columns.IsAgency AndAlso
                row.Value(fld.Grid_Columns.IsAgency) Then
                row.Value(fld.Grid_Columns.IsVindies) = False
            End If

            If column Is fld.Grid_Columns.IsVindies AndAlso
                row.Value(fld.Grid_Columns.IsVindies) Then
                row.Value(fld.Grid_Columns.IsAgency) = False
            End If

            If column Is fld.Grid_Columns.IsVegan AndAlso
                row.Value(fld.Grid_Columns.IsVegan) Then
                row.Value(fld.Grid_Columns.IsVegetarian) = True
            End If

            ' This mirrors the vegan rule, so unchecking vegetarian cannot leave the row vegan.
            If column Is fld.Grid_Columns.IsVegetarian AndAlso
                row.Value(fld.Grid_Columns.IsVegetarian) = False Then
                row.Value(fld.Grid_Columns.IsVegan) = False
            End If
            WFSV.IsSuppressEvents = False
            Return New QUAVIRA.Common.Structures.CustomMethodSuccess()
        End Function
    End Class
End Namespace
