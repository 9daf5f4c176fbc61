Namespace ProductSubCategory.List
''' <summary>
''' Wires the product sub category list controls to their BusinessLogic handlers.
''' </summary>
Public Class Controller

    ''' <summary>
    ''' Needs config.Fields and config.BusinessLogic to be built already. Each construction attaches
    ''' every handler again, so Configuration creates the Controller only once.
    ''' </summary>
    Public Sub New(config As Configuration)
        With config
            AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
            ' The grid's cancel button is routed to the general CancelButton_Click handler.
            AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
            AddHandler .Fields.Grid.CellEditorInitialised, AddressOf .BusinessLogic.Grid_CellEditorInitialised
            AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
            AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick

            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            AddHandler .Fields.ProductCategoryIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProductCategoryIDFilterComboBox_SelectedValueChanged
            ' Pressing Enter in the category combo runs the same handler as the filter button, so
            ' it applies the filter directly.
            AddHandler .Fields.ProductCategoryIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        End With
    End Sub

End Class
End Namespace
