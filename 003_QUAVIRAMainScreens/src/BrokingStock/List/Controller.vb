Option Explicit On
Option Strict On

Imports CSWF = CloudStreet.WinForms

Namespace BrokingStock.List

    ''' <summary>
    ''' Attaches field events to BusinessLogic handlers. It must be constructed after Fields and
    ''' BusinessLogic exist.
    ''' </summary>
    Public Class Controller


#Region "CONSTRUCTOR"

        ''' <summary>
        ''' The constructor keeps no reference to config; it only subscribes BusinessLogic methods
        ''' to control events. AddHandler does not skip duplicates, so building a second Controller
        ''' on the same config makes each handler run twice per event.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            With config
                AddHandler .Fields.AddBrokingStock_AddButton.Click, AddressOf .BusinessLogic.ADDBROKINGSTOCK_ADDBUTTON_Click
                AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click

                ' One handler receives every ButtonClick the grid raises.
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick

                ' Pressing Enter in any of the three filters runs the same handler as the Filter
                ' button.
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                ' Clear, collapse and expand each have their own handler, separate from the Filter
                ' button's.
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                ' Typing in the client filter and clicking its lookup button go to two different
                ' handlers.
                AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
                AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
                AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The location filter is a combo box, so it reacts to SelectedValueChanged instead
                ' of TextChanged and has no lookup button.
                AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

                ' The product filter is wired the same way as the client filter: text changes, a
                ' lookup button and Enter.
                AddHandler .Fields.ProductIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ProductIDFilterSelector_TextChanged
                AddHandler .Fields.ProductIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ProductIDFilterSelector_Button_Click
                AddHandler .Fields.ProductIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            End With
        End Sub

#End Region

    End Class

End Namespace
