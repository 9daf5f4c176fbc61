' Connects the list screen's controls to BusinessLogic handlers once, in the constructor, and
' keeps no state of its own. Grid button clicks and row double clicks, the filter, clear, collapse
' and expand buttons, and each filter's value changes all route to BusinessLogic methods.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes

Namespace SalesOrderLine_Pending.List
Public Class Controller

#Region "Constructor"

  ''' <summary>
  ''' Needs config.Fields and config.BusinessLogic to exist already. Each new Controller adds
  ''' another set of handlers, so building two on the same Fields would make every event run its
  ''' handler twice.
  ''' </summary>
  Public Sub New(config As Configuration)
    With config

      AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
      AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
      AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click

      AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
      AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

          ' The product filter is a text selector with a separate lookup button, so it handles
          ' text changes and button clicks rather than a selected value.
          AddHandler .Fields.ProductIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ProductIDFilterSelector_TextChanged
          AddHandler .Fields.ProductIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ProductIDFilterSelector_Button_Click
          ' Pressing Enter in the product selector or in any of the four filter combo boxes calls
          ' FilterButton_Click, so it acts the same as clicking the filter button.
          AddHandler .Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

          AddHandler .Fields.StockTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockTypeIDFilterComboBox_SelectedValueChanged
          AddHandler .Fields.StockTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

          AddHandler .Fields.DispatchLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DispatchLocationIDFilterComboBox_SelectedValueChanged
          AddHandler .Fields.DispatchLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

          AddHandler .Fields.SaleByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SaleByUIDFilterComboBox_SelectedValueChanged
          AddHandler .Fields.SaleByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

          AddHandler .Fields.SaleLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SaleLocationIDFilterComboBox_SelectedValueChanged
          AddHandler .Fields.SaleLocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click


    End With
  End Sub


#End Region

End Class
End Namespace
