' Connects the tab change, three buttons and two invalid-import grid events to handlers on the
' configuration's BusinessLogic, so Fields and BusinessLogic must exist before construction. A
' second Controller on the same configuration would attach each handler again, and each event
' would then run twice.
Option Explicit On
Option Strict On

Namespace ProductPriceImport.Details

    Public Class Controller

        Public Sub New(ByVal config As Configuration)
            With config
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

                ' Control Handlers
                AddHandler .Fields.EditExcelImport_ProductPriceButton.Click, AddressOf .BusinessLogic.EDITEXCELIMPORT_PRODUCTPRICEBUTTON_Click
                AddHandler .Fields.CommitImportedRecordsButton.Click, AddressOf .BusinessLogic.CommitImportedRecordsButton_Click
                AddHandler .Fields.ProductPriceImport_DeleteButton.Click, AddressOf .BusinessLogic.ProductPriceImport_DeleteButton_Click

                ' Grid Handlers
                AddHandler .Fields.ProductPrice_InvalidImportGrid.ButtonClick, AddressOf .BusinessLogic.ProductPrice_InvalidImportGrid_ButtonClick
                AddHandler .Fields.ProductPrice_InvalidImportGrid.RowDoubleClick, AddressOf .BusinessLogic.ProductPrice_InvalidImportGrid_RowDoubleClick

            End With
        End Sub

    End Class ' Controller

End Namespace
