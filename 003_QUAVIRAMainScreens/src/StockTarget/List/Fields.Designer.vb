Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Interfaces

Namespace StockTarget.List
Partial Public Class Fields
    Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    Property FilterPanelClearButton As CloudStreet.WinForms.Controls.Buttons.Button
    Property FilterPanelFilterButton As CloudStreet.WinForms.Controls.Buttons.Button
    Property FilterPanelExpandedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
    Property FilterPanelCollapsedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
    Property FilterPanelCollapseButton As CloudStreet.WinForms.Controls.Buttons.Button
    Property FilterPanelExpandButton As CloudStreet.WinForms.Controls.Buttons.Button
    Property Filter_ValidationLabel As CloudStreet.WinForms.Controls.Labels.Label

    Property AppScreenID As Integer? = 333

    Public Property Tabs As CloudStreet.WinForms.Layout.Tabs.TabStrip
    Public Property GridTab As CloudStreet.WinForms.Layout.Tabs.Tab
    Public Property GridSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property GridCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property AddStockTargetButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property ExportReportButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property DBSearchTextFilterTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property DBSearchTextFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property LocationIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property LocationIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property DefaultStockLocationIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property DefaultStockLocationIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ProducerIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProducerIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ProductIDFilterSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ProductID As Integer?
    Public Property ProductIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property ProductIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property SupplierIDFilterSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property SupplierID As Integer?
    Public Property SupplierIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property SupplierIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label

    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property DefaultStockLocationID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property LocationID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProducerID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property StockTargetID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property SupplierID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property TrafficLightID As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property LocationName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property ProductFullName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property DefaultStockLocationName As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property StockQty As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property Last90DaySalesQty As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property SalesDays As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property DaysSinceLastSale As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property MinQty As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property MaxQty As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property EditStockTargetButton As CloudStreet.WinForms.Controls.Grids.GridColumn
        Public Shared Property DeleteButton As CloudStreet.WinForms.Controls.Grids.GridColumn
    End Structure
    Property Grid As CloudStreet.WinForms.Controls.Grids.Grid

End Class
End Namespace
