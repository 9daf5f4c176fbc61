' Builds and holds every control of the supplier invoice editor screen: the header labels, the
' main Save, Close and Delete buttons, and a labelled input for each invoice field. The
' constructor creates all controls in one pass, so each property is ready as soon as the object
' exists. For each input it also sets validation (required flag, length, numeric or date range,
' display format) and a security group. Alongside the controls it keeps nullable keys for the
' invoice, currency and supplier, which no control here holds. Only the three header labels are
' reached through IFields; everything else is reached through this class directly.
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Panels
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.UI
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.ComboBox
Imports CloudStreet.WinForms.Helpers

Namespace SupplierInvoice.Editor
    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Each field follows the same order: create the control with its limits, give it the
        ''' shared "Supplier Invoices" security group, give inputs a design permission type, then
        ''' create its label in the same group.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' The subtitle gets no caption here. HeaderPanelUserInfoLabel is not assigned at all,
            ' so it stays Nothing until code outside this constructor sets it.
            HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Supplier Invoice"}
            HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}

            ' Close is the only main button given a Name. Unlike Save and Delete, it gets neither
            ' IsDataAction nor a security group.
            Me.MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

            Me.MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            Me.MainSaveButton.ControlPermissions.SecurityGroup = "Supplier Invoices"

            Me.MainDeleteButton = New Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
            Me.MainDeleteButton.ControlPermissions.SecurityGroup = "Supplier Invoices"

            ' Both bounds use 01 for the day and the month, so CDate reads them the same under
            ' either day/month order of the current culture. Only the display format fixes
            ' day-first order.
            Me.InvoiceDateDatePicker = New DatePicker With {.Name = "InvoiceDateDatePicker", .IsRequired = True,
                                                   .MinValue = CDate("01/01/1900"),
                                                   .MaxValue = CDate("01/01/2050"),
                                                   .FormatString = "dd/MM/yyyy",
                                                   .Height = 23
                                                  }
            Me.InvoiceDateDatePicker.ControlPermissions.SecurityGroup = "Supplier Invoices"
            Me.InvoiceDateDatePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Update
            ' A trailing " *" in a caption marks exactly the inputs built with IsRequired = True:
            ' date, invoice number, supplier and the three totals. Notes and Currency have
            ' neither, so change the flag and the caption together.
            Me.InvoiceDateDatePicker_Label = New Label With {.Caption = "Invoice Date: *"}
            Me.InvoiceDateDatePicker_Label.ControlPermissions.SecurityGroup = "Supplier Invoices"
            Me.InvoiceNoTextBox = New NonMaskedTextBox With {.Name = "InvoiceNoTextBox", .IsRequired = True, .MaxLength = 25, .Height = 23}
            Me.InvoiceNoTextBox.ControlPermissions.SecurityGroup = "Supplier Invoices"
            Me.InvoiceNoTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Update
            Me.InvoiceNoTextBox_Label = New Label With {.Caption = "Supplier Invoice No: *"}
            Me.InvoiceNoTextBox_Label.ControlPermissions.SecurityGroup = "Supplier Invoices"
            Me.NotesTextBox = New NonMaskedTextBox With {.Name = "NotesTextBox", .MaxLength = 500, .IsMultiLine = True, .Height = 23}
            Me.NotesTextBox.ControlPermissions.SecurityGroup = "Supplier Invoices"
            Me.NotesTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Update
            Me.NotesTextBox_Label = New Label With {.Caption = "Notes:"}
            Me.NotesTextBox_Label.ControlPermissions.SecurityGroup = "Supplier Invoices"
            ' Unlike the other inputs, the supplier text box gets the View design permission type.
            ' Its ">>" button, like Save and Delete, is flagged IsDataAction.
            Me.SupplierIDSelector_Button = New Button With {.Caption = ">>", .IsDataAction = True}
            Me.SupplierIDSelector_Button.ControlPermissions.SecurityGroup = "Supplier Invoices"
            ' Unlike the other text boxes, this one sets no MaxLength and no Height.
            Me.SupplierIDSelector = New NonMaskedTextBox With {.IsRequired = True, .Name = "SupplierIDSelector"}
            Me.SupplierIDSelector.ControlPermissions.SecurityGroup = "Supplier Invoices"
            Me.SupplierIDSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.View
            Me.SupplierIDSelector_Label = New Label With {.Caption = "Supplier: *"}
            Me.SupplierIDSelector_Label.ControlPermissions.SecurityGroup = "Supplier Invoices"
            ' The bound 1000000000000 has 13 digits, the same count as MaxLength 13. The "n2"
            ' format shows two decimals with group separators, so 1234.5 appears as 1,234.50 under
            ' a culture that groups with commas.
            Me.TotalExcVATTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "TotalExcVATTextBox", .IsRequired = True,
                                                                              .MinValue = -1000000000000D, .MaxValue = 1000000000000D,
                                                                              .MaxLength = 13,
                                                                              .FormatString = "n2",
                                                                              .Height = 23}
            Me.TotalExcVATTextBox.ControlPermissions.SecurityGroup = "Supplier Invoices"
            Me.TotalExcVATTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Update
            Me.TotalExcVATTextBox_Label = New Label With {.Caption = "Total Exc VAT: *"}
            Me.TotalExcVATTextBox_Label.ControlPermissions.SecurityGroup = "Supplier Invoices"
            ' Unlike the other two totals, Total Inc VAT sets no MinValue, MaxValue or MaxLength,
            ' and it gets the View design permission type instead of Update.
            Me.TotalIncVATTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "TotalIncVATTextBox", .IsRequired = True,
                                                 .FormatString = "n2", .Height = 23
            }
            Me.TotalIncVATTextBox.ControlPermissions.SecurityGroup = "Supplier Invoices"
            Me.TotalIncVATTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.View
            Me.TotalIncVATTextBox_Label = New Label With {.Caption = "Total Inc VAT: *"}
            Me.TotalIncVATTextBox_Label.ControlPermissions.SecurityGroup = "Supplier Invoices"
            ' Total VAT repeats the range, length and format of Total Exc VAT, so a change to one
            ' pair of limits likely needs the same change here.
            Me.TotalVATTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "TotalVATTextBox", .IsRequired = True,
                                             .MinValue = -1000000000000D, .MaxValue = 1000000000000D,
                                             .MaxLength = 13,
                                             .FormatString = "n2", .Height = 23
            }
            Me.TotalVATTextBox.ControlPermissions.SecurityGroup = "Supplier Invoices"
            Me.TotalVATTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Update
            Me.TotalVATTextBox_Label = New Label With {.Caption = "Total VAT: *"}
            Me.TotalVATTextBox_Label.ControlPermissions.SecurityGroup = "Supplier Invoices"
            ' Currency is neither required nor length-limited, and like the supplier and inc-VAT
            ' boxes it is given the View design permission type.
            Me.CurrencyCodeTextBox = New NonMaskedTextBox With {.Name = "CurrencyCodeTextBox", .Height = 23}
            Me.CurrencyCodeTextBox.ControlPermissions.SecurityGroup = "Supplier Invoices"
            Me.CurrencyCodeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.View
            Me.CurrencyCodeTextBox_Label = New Label With {.Caption = "Currency:"}
            Me.CurrencyCodeTextBox_Label.ControlPermissions.SecurityGroup = "Supplier Invoices"
        End Sub


        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Unlike the three header labels above, this property has no Implements clause, so it is
        ''' not part of IFields.
        ''' </summary>
        Public Property AppScreenID As Integer? = 717


        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property MainDeleteButton As Button

        ''' <summary>
        ''' Both keys start as Nothing. No control in this class is bound to them.
        ''' </summary>
        Public Property InvoiceID As Integer? = Nothing
        Public Property CurrencyID As Integer? = Nothing

        Public Property InvoiceDateDatePicker_Label As Label
        Public Property InvoiceDateDatePicker As DatePicker
        Public Property InvoiceNoTextBox_Label As Label
        Public Property InvoiceNoTextBox As NonMaskedTextBox
        Public Property NotesTextBox_Label As Label
        Public Property NotesTextBox As NonMaskedTextBox
        Public Property SupplierIDSelector_Label As Label
        Public Property SupplierIDSelector As NonMaskedTextBox
        Public Property SupplierIDSelector_Button As Button
        ''' <summary>
        ''' SupplierID is held apart from the SupplierIDSelector text box, and nothing in this class
        ''' copies a value from one to the other.
        ''' </summary>
        Public Property SupplierID As Integer?
        Public Property TotalExcVATTextBox_Label As Label
        Public Property TotalExcVATTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property TotalIncVATTextBox_Label As Label
        Public Property TotalIncVATTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property TotalVATTextBox_Label As Label
        Public Property TotalVATTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property CurrencyCodeTextBox_Label As Label
        Public Property CurrencyCodeTextBox As NonMaskedTextBox
    End Class
End Namespace
