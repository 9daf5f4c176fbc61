' Builds and holds the controls of an options editor screen. The constructor creates the title and
' subtitle labels, both buttons, and each input field with its caption label, and exposes them as
' public properties for whichever form lays them out and binds them. Each input control and its
' label go into the "Admin" security group. Each input control is also given a VisibleButDisabled
' design permission. The save button carries the same group, while the close button gets none.
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Helpers

Namespace Config.Editor
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Set once in the constructor and never replaced, since it is ReadOnly.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Sub New(
            configuration As Configuration
        )
            _cfg = configuration

            ' The header labels are built first. The title has a fixed caption, but the subtitle
            ' gets none, so its text must be supplied later. The user-info label is not created
            ' here and stays Nothing until assigned from outside.
            HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Soltemex Options"}
            HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

            ' The close button is named "CancelButton", and both buttons have DefaultTabStop
            ' turned off. Only the save button is flagged IsDataAction.
            MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            ' Only the save button is put in the Admin group here; the close button is left with
            ' no group.
            MainSaveButton.ControlPermissions.SecurityGroup = "Admin"

            ' Each field below follows the same pattern. Create the control with a Name matching
            ' its property, set SecurityGroup to Admin and set DesignPermissionType to
            ' VisibleButDisabled. Then create its caption label in the same group. A new field
            ' should repeat every step, or its permissions will differ from its neighbours'.
            BankDetailsTextTextBox = New NonMaskedTextBox With {.Name = "BankDetailsTextTextBox", .MaxLength = 500, .IsMultiLine = True, .Height = 23}
            BankDetailsTextTextBox.ControlPermissions.SecurityGroup = "Admin"
            BankDetailsTextTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleButDisabled
            BankDetailsTextTextBox_Label = New Label With {.Caption = "Non Agency Bank Details:"}
            BankDetailsTextTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
            CompanyFooterTextTextBox = New NonMaskedTextBox With {.Name = "CompanyFooterTextTextBox", .MaxLength = 500, .Height = 23}
            CompanyFooterTextTextBox.ControlPermissions.SecurityGroup = "Admin"
            CompanyFooterTextTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleButDisabled
            CompanyFooterTextTextBox_Label = New Label With {.Caption = "Non Agency Footer Text:"}
            CompanyFooterTextTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
            ' Percentage fields take Decimal values from 0 up to 100000000000, with at most 28
            ' typed characters. "p2" is the standard .NET percent format, which multiplies by 100,
            ' so a stored 0.15 would display as 15.00 %.
            CriticalStockLevelPercentTextBox = New MaskedNumericTextBox(Of Decimal)() With {.Name = "CriticalStockLevelPercentTextBox", .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "p2", .Height = 23}
            CriticalStockLevelPercentTextBox.ControlPermissions.SecurityGroup = "Admin"
            CriticalStockLevelPercentTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleButDisabled
            CriticalStockLevelPercentTextBox_Label = New Label With {.Caption = "Critical Stock Level %:"}
            CriticalStockLevelPercentTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
            ' The picker is bounded from 1 January 1900 to 1 January 2050. The bounds are strings,
            ' and because the day and month are both 01, they read the same whether parsed
            ' day-first or month-first.
            CurrentDateTimeDateTimePicker = New DateTimePicker With {.Name = "CurrentDateTimeDateTimePicker", .MinValue = "01/01/1900 00:00", .MaxValue = "01/01/2050 00:00", .FormatString = "dd/MM/yyyy HH:mm", .Height = 23}
            CurrentDateTimeDateTimePicker.ControlPermissions.SecurityGroup = "Admin"
            CurrentDateTimeDateTimePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleButDisabled
            CurrentDateTimeDateTimePicker_Label = New Label With {.Caption = "Current Date/Time:"}
            CurrentDateTimeDateTimePicker_Label.ControlPermissions.SecurityGroup = "Admin"
            ' The CC address is limited to 50 characters, shorter than the 100 allowed for the
            ' test address further down.
            PurchaseOrderEmailCCTextBox = New NonMaskedTextBox With {.Name = "PurchaseOrderEmailCCTextBox", .MaxLength = 50, .Height = 23}
            PurchaseOrderEmailCCTextBox.ControlPermissions.SecurityGroup = "Admin"
            PurchaseOrderEmailCCTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleButDisabled
            PurchaseOrderEmailCCTextBox_Label = New Label With {.Caption = "Purchase Order Email CC:"}
            PurchaseOrderEmailCCTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
            RRPMarginTextBox = New MaskedNumericTextBox(Of Decimal)() With {.Name = "RRPMarginTextBox", .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "p2", .Height = 23}
            RRPMarginTextBox.ControlPermissions.SecurityGroup = "Admin"
            RRPMarginTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleButDisabled
            RRPMarginTextBox_Label = New Label With {.Caption = "RRP Margin:"}
            RRPMarginTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
            ' The export from-date is the only control marked IsRequired, matching the asterisk in
            ' its label caption. The to-date below is optional, and nothing here checks that it
            ' falls after the from-date.
            SageFromDateDatePicker = New DatePicker With {.Name = "SageFromDateDatePicker", .IsRequired = True, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd/MM/yyyy", .Height = 23}
            SageFromDateDatePicker.ControlPermissions.SecurityGroup = "Admin"
            SageFromDateDatePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleButDisabled
            SageFromDateDatePicker_Label = New Label With {.Caption = "Sage Export From Date: *"}
            SageFromDateDatePicker_Label.ControlPermissions.SecurityGroup = "Admin"
            SageToDateDatePicker = New DatePicker With {.Name = "SageToDateDatePicker", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd/MM/yyyy", .Height = 23}
            SageToDateDatePicker.ControlPermissions.SecurityGroup = "Admin"
            SageToDateDatePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleButDisabled
            SageToDateDatePicker_Label = New Label With {.Caption = "Sage Export To Date:"}
            SageToDateDatePicker_Label.ControlPermissions.SecurityGroup = "Admin"
            TestEmailAddressTextBox = New NonMaskedTextBox With {.Name = "TestEmailAddressTextBox", .MaxLength = 100, .Height = 23}
            TestEmailAddressTextBox.ControlPermissions.SecurityGroup = "Admin"
            TestEmailAddressTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleButDisabled
            TestEmailAddressTextBox_Label = New Label With {.Caption = "Test Email Address:"}
            TestEmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
            ' The agency variants mirror the non-agency bank details and footer boxes above. They
            ' have the same 500-character limit, and the bank details box is multi-line in both.
            WWAgencyBankDetailsTextTextBox = New NonMaskedTextBox With {.Name = "WWAgencyBankDetailsTextTextBox", .MaxLength = 500, .IsMultiLine = True, .Height = 23}
            WWAgencyBankDetailsTextTextBox.ControlPermissions.SecurityGroup = "Admin"
            WWAgencyBankDetailsTextTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleButDisabled
            WWAgencyBankDetailsTextTextBox_Label = New Label With {.Caption = "Agency Bank Details:"}
            WWAgencyBankDetailsTextTextBox_Label.ControlPermissions.SecurityGroup = "Admin"
            WWAgencyCompanyFooterTextTextBox = New NonMaskedTextBox With {.Name = "WWAgencyCompanyFooterTextTextBox", .MaxLength = 500, .Height = 23}
            WWAgencyCompanyFooterTextTextBox.ControlPermissions.SecurityGroup = "Admin"
            WWAgencyCompanyFooterTextTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.VisibleButDisabled
            WWAgencyCompanyFooterTextTextBox_Label = New Label With {.Caption = "Agency Footer Text:"}
            WWAgencyCompanyFooterTextTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

        End Sub

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Nullable, starting at 307 for each new instance unless a caller overwrites it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 307
        ''' <summary>
        ''' Unlike the header labels, the buttons and fields below declare no Implements clause. So
        ''' they are reachable through the Fields type, not through IFields.
        ''' </summary>
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        ''' <summary>
        ''' CompanyName, ConfigID and ReportTitle start as Nothing and are not filled by the
        ''' constructor, so readers must handle Nothing until a caller sets them.
        ''' </summary>
        Public Property CompanyName As String = Nothing

        Public Property ConfigID As Integer? = Nothing

        Public Property ReportTitle As String = Nothing

        ''' <summary>
        ''' Every field property is settable, so a caller can swap a control after construction. A
        ''' replacement control does not inherit the Admin group or the design permission set in the
        ''' constructor.
        ''' </summary>
        Public Property BankDetailsTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property BankDetailsTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property CompanyFooterTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property CompanyFooterTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property CriticalStockLevelPercentTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property CriticalStockLevelPercentTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property CurrentDateTimeDateTimePicker_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property CurrentDateTimeDateTimePicker As CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker
        Public Property PurchaseOrderEmailCCTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property PurchaseOrderEmailCCTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property RRPMarginTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property RRPMarginTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property SageFromDateDatePicker_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property SageFromDateDatePicker As CloudStreet.WinForms.Controls.DateTimePickers.DatePicker
        Public Property SageToDateDatePicker_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property SageToDateDatePicker As CloudStreet.WinForms.Controls.DateTimePickers.DatePicker
        Public Property TestEmailAddressTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property TestEmailAddressTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property WWAgencyBankDetailsTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property WWAgencyBankDetailsTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property WWAgencyCompanyFooterTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' This is the last label and control pair. The constructor builds the pairs in the same
        ''' alphabetical order as these properties, which keeps the two lists easy to compare when
        ''' adding or removing a field.
        ''' </summary>
        Public Property WWAgencyCompanyFooterTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    End Class
End Namespace
