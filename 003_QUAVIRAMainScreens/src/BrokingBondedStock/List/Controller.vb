Namespace BrokingBondedStock.List
  Public Class Controller

    ''' <summary>
    ''' Wires each control event on the bonded stock list to its BusinessLogic handler.
    ''' config.Fields and config.BusinessLogic must already exist, because each AddHandler reads
    ''' them when the constructor runs. This constructor only adds handlers, so building a second
    ''' Controller on the same controls would attach every handler again.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.AddBrokingBondedStockButton.Click, AddressOf .BusinessLogic.ADDBROKINGBONDEDSTOCKBUTTON_Click
        AddHandler .Fields.CalculateStockButton.Click, AddressOf .BusinessLogic.CalculateStockButton_Click
        AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
        ' Grid rows respond only to button clicks and double clicks; no edit or change events are
        ' wired here.
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
        ' Each selector has two entry points: its picker button here and its TextChanged handler
        ' below.
        AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
        AddHandler .Fields.ProductIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ProductIDFilterSelector_Button_Click
        AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
        ' Pressing Enter in either selector or in the location combo box applies the filters
        ' through the same handler as the Filter button.
        AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ProductIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ProductIDFilterSelector_TextChanged
        AddHandler .Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      End With
    End Sub

  End Class
End Namespace
