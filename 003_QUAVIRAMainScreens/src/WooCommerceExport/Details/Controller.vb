' Connects the screen's controls to BusinessLogic, giving each of the two action buttons and the
' event-log grid's button-click and double-click events one handler. The constructor reads
' config.Fields and config.BusinessLogic, so both must exist first, and every construction adds
' another set of handlers.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports QUAVIRA.Common.Structures
Imports QUAVIRA.Common.Helpers

Namespace WooCommerceExport.Details
    Public Class Controller

        Public Sub New(ByVal config As Configuration)
            With config
                AddHandler .Fields.ExportToWebButton.Click, AddressOf .BusinessLogic.ExportToWebButton_Click
                AddHandler .Fields.SyncPreviewButton.Click, AddressOf .BusinessLogic.SyncPreviewButton_Click

                AddHandler .Fields.EventLog_WooCommerceGrid.ButtonClick, AddressOf .BusinessLogic.EventLog_WooCommerceGrid_ButtonClick
                AddHandler .Fields.EventLog_WooCommerceGrid.RowDoubleClick, AddressOf .BusinessLogic.EventLog_WooCommerceGrid_RowDoubleClick
            End With
        End Sub

    End Class
End Namespace
