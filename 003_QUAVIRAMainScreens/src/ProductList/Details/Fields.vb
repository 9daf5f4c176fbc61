' Groups references to a product list detail screen's controls as settable properties: header
' labels, filter panel buttons and labels, a tab strip with its tabs, grid and export buttons, and
' a search text box. Every property starts as Nothing, so whatever builds the screen must assign
' them before any code reads them.
Imports QUAVIRA.Common.Values
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Menus
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TreeViews
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.RadioButtons

Imports QUAVIRA.Common
Imports QUAVIRA.Main.Screens.Extensions

Namespace ProductList.Details
    Partial Public Class Fields
        Implements IFields

        ''' <summary>
        ''' ReadOnly, so it can be assigned only where it is declared or in a constructor of this
        ''' class.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' These three header labels are the only members mapped to IFields, so code holding the
        ''' interface reaches nothing else here.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        Public Property FilterPanelClearButton As Button

        Public Property FilterPanelFilterButton As Button

        Public Property FilterPanelExpandedFilterLabel As Label

        Public Property FilterPanelCollapsedFilterLabel As Label

        Public Property FilterPanelCollapseButton As Button

        Public Property FilterPanelExpandButton As Button

        Public Property Filter_ValidationLabel As Label

        ''' <summary>
        ''' Nullable, so Nothing stands for no screen ID having been set.
        ''' </summary>
        Public Property AppScreenID As Integer?

        Public Property Tabs As TabStrip
        Public Property GridTab As Tab

        ' Product_LabelTab
        Public Property Product_LabelTab As Tab

        Public Property GridSaveButton As Button

        Public Property GridCancelButton As Button

        Public Property AddProductButton As Button

        Public Property ExportReportButton As Button

        Public Property ExportLabelReportButton As Button

        Public Property DBUserProduct_ClearButton As Button

        Public Property DBSearchTextFilterTextBox As NonMaskedTextBox

    End Class
End Namespace
