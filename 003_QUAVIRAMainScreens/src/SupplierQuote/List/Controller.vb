' Connects the supplier quote list screen's controls to its event handlers when the controller is
' built. The Configuration passed in supplies both the controls (Fields) and the handlers
' (BusinessLogic), so both must already exist before the constructor runs. Nothing else happens
' here: the grid, filter panel and add button only react to the user once these subscriptions are
' in place.
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.PageControls
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Timers
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Presenters
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Settings

Namespace SupplierQuote.List
Public Class Controller

#Region " Constructor(s) "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Wires Grid, Filter-Panel and Others.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Sub New(ByVal config As Configuration)
        ' Each AddHandler adds a subscription, so building a second Controller on the same
        ' Configuration would make every handler run twice per event.
        With config
           AddHandler .Fields.AddSupplierQuoteButton.Click, AddressOf .BusinessLogic.ADDSUPPLIERQUOTEBUTTON_Click
           
           AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
           
            AddHandler .Fields.StockTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockTypeIDFilterComboBox_SelectedValueChanged
            ' Pressing Enter in the stock type combo runs the same handler as the filter button,
            ' so the grid can be refreshed from the keyboard.
            AddHandler .Fields.StockTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
           
            AddHandler .Fields.SupplierIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SupplierIDFilterSelector_TextChanged
            AddHandler .Fields.SupplierIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SupplierIDFilterSelector_Button_Click
            ' The supplier selector reacts to three inputs: text edits, its lookup button, and
            ' Enter, which applies the filters the same way the filter button does.
            AddHandler .Fields.SupplierIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            
            ' Ticking the active-only box changes the filter, and the handler decides what
            ' follows.
            AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged
        End With
    End Sub

#End Region

End Class
End Namespace
