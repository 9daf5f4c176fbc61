Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.DataStructures
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL.Silos
Imports Telerik.WinControls.UI
Imports CloudStreet.WinForms.Controls.DateTimeControls
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.TextBoxes
Namespace VoucherNo.List
    Partial Public Class Fields

        Friend Structure Grid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn

            Public Shared Property COLUMN_HASCHANGED As GridColumn

            Public Shared Property COLUMN_ISDELETED As GridColumn

            Public Shared Property COLUMN_ERRORFLAG As GridColumn

            Public Shared Property COLUMN_ERRORBUTTON As GridColumn

            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property ClientID As GridColumn

            Public Shared Property HasValueRemaining As GridColumn

            Public Shared Property SalesOrderID As GridColumn

            Public Shared Property TrafficLightID As GridColumn

            Public Shared Property VoucherNo As GridColumn

            Public Shared Property VoucherNoText As GridColumn

            Public Shared Property WooCommerceVoucherNo As GridColumn

            Public Shared Property ClientName As GridColumn

            Public Shared Property OrderDateTime As GridColumn

            Public Shared Property VoucherValue As GridColumn

            Public Shared Property ValueRemaining As GridColumn

            Public Shared Property IsDispatched As GridColumn

            Public Shared Property ViewClientReceiptButton As GridColumn

            Public Shared Property EditSalesOrderButton As GridColumn
        End Structure

        Public Property ExportReportButton As CloudStreet.WinForms.Controls.Buttons.Button

        Public Property ClientIDFilterSelector As NonMaskedTextBox

        Public Property ClientID As Integer?

        Public Property ClientIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button

        Public Property ClientIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label

        Public Property VoucherNoFilterTextBox As MaskedNumericTextBox(Of Integer)

        Public Property VoucherNoFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label

        Public Property WooCommerceVoucherNoFilterTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property WooCommerceVoucherNoFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label

        Public Property HasValueRemainingFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox

        Public Property HasValueRemainingFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label

        Public Property IsDispatchedFilterCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox

        Public Property IsDispatchedFilterCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label

        Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid

    End Class

End Namespace
