' Connects the screen's controls to the BusinessLogic handlers when it is constructed, so Fields
' and BusinessLogic must already exist. No handler is ever removed here, so each new Controller
' adds another set, which is why Configuration creates it only once.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Grids

Namespace DeliveryMethod.List

  Public Class Controller

    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.AddDeliveryMethodButton.Click, AddressOf .BusinessLogic.ADDDELIVERYMETHODBUTTON_Click

        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

        ' Toggling IsActive re-checks filter validity and hides stale results.
        AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged
      End With
    End Sub

  End Class

End Namespace
