' Wires the screen's tab, button and grid events to BusinessLogic handlers in its constructor and
' keeps no state of its own. Configuration.Initialise must create Fields and BusinessLogic before
' building it.
Option Explicit On
Option Strict On

Namespace SupplierPriceImport.Details

    Public Class Controller

        Public Sub New(ByVal config As Configuration)
            With config
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

                ' Control Handlers
                AddHandler .Fields.EditExcelImport_SupplierPriceButton.Click, AddressOf .BusinessLogic.EDITEXCELIMPORT_SUPPLIERPRICEBUTTON_Click
                AddHandler .Fields.CommitImportedRecordsButton.Click, AddressOf .BusinessLogic.CommitImportedRecordsButton_Click

                ' Grid Handlers
                AddHandler .Fields.SupplierPrice_InvalidImportGrid.ButtonClick, AddressOf .BusinessLogic.SupplierPrice_InvalidImportGrid_ButtonClick
                ' Double-clicks on the invalid-rows grid reach the same custom method as the
                ' button click, through RowDoubleClick.
                AddHandler .Fields.SupplierPrice_InvalidImportGrid.RowDoubleClick, AddressOf .BusinessLogic.SupplierPrice_InvalidImportGrid_RowDoubleClick

            End With
        End Sub

    End Class ' Controller

End Namespace
