Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Grid
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Settings

Namespace TillReconciliation.Details
Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        '
        'HeaderPanelTitleLabel
        '
        HeaderPanelTitleLabel = New Labels.Label()
        HeaderPanelTitleLabel.Font = StyleHelper.GetFont(14, False, False)
        HeaderPanelTitleLabel.ForeColor = Drawing.Color.White
        HeaderPanelTitleLabel.Caption = "Till Reconciliation Details"
        '
        'HeaderPanelSubTitleLabel
        '
        HeaderPanelSubTitleLabel = New Labels.Label()
        HeaderPanelSubTitleLabel.Font = StyleHelper.GetFont(12, False, False)
        HeaderPanelSubTitleLabel.ForeColor = Drawing.Color.Yellow
        '
        'HeaderPanelUserInfoLabel
        '
        HeaderPanelUserInfoLabel = New Labels.Label()
        HeaderPanelUserInfoLabel.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole
        HeaderPanelUserInfoLabel.autosize = False
        HeaderPanelUserInfoLabel.Font = StyleHelper.GetFont(8.25, False, False)
        HeaderPanelUserInfoLabel.ForeColor = Drawing.Color.White
        HeaderPanelUserInfoLabel.TextAlignment = Drawing.ContentAlignment.TopRight


        '
        'MainTab
        '
        MainTab = New Tab()
        MainTab.Name = "Main"
        MainTab.Caption = "Main Details"
        MainTab.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'MainCancelButton
        '

        MainCancelButton = New Buttons.Button()
        MainCancelButton.Height = 29
        MainCancelButton.DefaultTabStop = False
        MainCancelButton.Name = "CancelButton"
        MainCancelButton.Caption = "&Cancel"

        '
        'MainSaveButton
        '

        MainSaveButton = New Buttons.Button()
        MainSaveButton.Height = 29
        MainSaveButton.DefaultTabStop = False
        MainSaveButton.IsDataAction = True
        MainSaveButton.Caption = "&Save"

        MainSaveButton.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'DetailsTab
        '
        DetailsTab = New Tab()
        DetailsTab.Name = "Details"
        DetailsTab.Caption = "Till Rec Details"
        DetailsTab.ControlPermissions.SecurityGroup = "Till Reconciliation"


        '
        'DeleteButton
        '

        DeleteButton = New Buttons.Button()
        DeleteButton.Height = 29
        DeleteButton.IsDataAction = True
        DeleteButton.Caption = "Delete Till Reconciliation"
        DeleteButton.Name = "Delete"
        DeleteButton.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'ConfirmTillReconciliationButton
        '

        ConfirmTillReconciliationButton = New Buttons.Button()
        ConfirmTillReconciliationButton.Height = 29
        ConfirmTillReconciliationButton.IsDataAction = True
        ConfirmTillReconciliationButton.Caption = "C&onfirm Till Reconciliation"
        ConfirmTillReconciliationButton.Name = "ConfirmTillReconciliation"
        ConfirmTillReconciliationButton.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'CardExpectedBalanceTextBox
        '

        CardExpectedBalanceTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        CardExpectedBalanceTextBox.Height = 23
        CardExpectedBalanceTextBox.Name = "CardExpectedBalanceTextBox"
        CardExpectedBalanceTextBox.FormatString = "c2"
        CardExpectedBalanceTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        CardExpectedBalanceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read

        '
        'CardReceiptsTextBox
        '

        CardReceiptsTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        CardReceiptsTextBox.Height = 23
        CardReceiptsTextBox.Name = "CardReceiptsTextBox"
        CardReceiptsTextBox.FormatString = "c2"
        CardReceiptsTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        CardReceiptsTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read

        '
        'CardsActualBalanceTextBox
        '

        CardsActualBalanceTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        CardsActualBalanceTextBox.Height = 23
        CardsActualBalanceTextBox.Name = "CardsActualBalanceTextBox"
        CardsActualBalanceTextBox.FormatString = "c2"
        CardsActualBalanceTextBox.MaxLength = 13
        CardsActualBalanceTextBox.MinValue = -1000000000000D
        CardsActualBalanceTextBox.MaxValue = 1000000000000D
        CardsActualBalanceTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        CardsActualBalanceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Write

        '
        'CardsWriteOffTextBox
        '

        CardsWriteOffTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        CardsWriteOffTextBox.Height = 23
        CardsWriteOffTextBox.Name = "CardsWriteOffTextBox"
        CardsWriteOffTextBox.FormatString = "c2"
        CardsWriteOffTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        CardsWriteOffTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read

        '
        'CashActualBalanceTextBox
        '

        CashActualBalanceTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        CashActualBalanceTextBox.IsRequired = True
        CashActualBalanceTextBox.Height = 23
        CashActualBalanceTextBox.Name = "CashActualBalanceTextBox"
        CashActualBalanceTextBox.FormatString = "c2"
        CashActualBalanceTextBox.MaxLength = 13
        CashActualBalanceTextBox.MinValue = -1000000000000D
        CashActualBalanceTextBox.MaxValue = 1000000000000D
        CashActualBalanceTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        CashActualBalanceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Write

        CashActualBalanceTextBox_Label = New Labels.Label
        CashActualBalanceTextBox_Label.Caption = "Actual Closing Balance: *"
        CashActualBalanceTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'CashBankedTextBox
        '

        CashBankedTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        CashBankedTextBox.IsRequired = True
        CashBankedTextBox.Height = 23
        CashBankedTextBox.Name = "CashBankedTextBox"
        CashBankedTextBox.FormatString = "c2"
        CashBankedTextBox.MaxLength = 13
        CashBankedTextBox.MinValue = -1000000000000D
        CashBankedTextBox.MaxValue = 1000000000000D
        CashBankedTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        CashBankedTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Write

        CashBankedTextBox_Label = New Labels.Label
        CashBankedTextBox_Label.Caption = "Cash / Cheques To Bank: *"
        CashBankedTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'CashExpectedBalanceTextBox
        ' 
        CashExpectedBalanceTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        CashExpectedBalanceTextBox.Height = 23
        CashExpectedBalanceTextBox.Name = "CashExpectedBalanceTextBox"
        CashExpectedBalanceTextBox.FormatString = "c2"
        CashExpectedBalanceTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        CashExpectedBalanceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read

        '
        'CashExpectedBalanceTextBox_Label
        '

        CashExpectedBalanceTextBox_Label = New Labels.Label
        CashExpectedBalanceTextBox_Label.Caption = "Expected Closing Balance:"
        CashExpectedBalanceTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'CashFloatBalanceTextBox
        ' 

        CashFloatBalanceTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        CashFloatBalanceTextBox.Height = 23
        CashFloatBalanceTextBox.Name = "CashFloatBalanceTextBox"
        CashFloatBalanceTextBox.FormatString = "c2"
        CashFloatBalanceTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        CashFloatBalanceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read

        CashFloatBalanceTextBox_Label = New Labels.Label
        CashFloatBalanceTextBox_Label.Caption = "Till Float Balance:"
        CashFloatBalanceTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'CashFromSafeTextBox
        '

        CashFromSafeTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        CashFromSafeTextBox.Height = 23
        CashFromSafeTextBox.Name = "CashFromSafeTextBox"
        CashFromSafeTextBox.FormatString = "c2"
        CashFromSafeTextBox.MaxLength = 13
        CashFromSafeTextBox.MinValue = 0.0
        CashFromSafeTextBox.MaxValue = 1000000000000D
        CashFromSafeTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        CashFromSafeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Write

        '
        'CashFromSafeTextBox_Label
        '

        CashFromSafeTextBox_Label = New Labels.Label
        CashFromSafeTextBox_Label.Caption = "Cash from Safe to Till:"
        CashFromSafeTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'CashOpeningBalanceTextBox
        '

        CashOpeningBalanceTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        CashOpeningBalanceTextBox.Height = 23
        CashOpeningBalanceTextBox.Name = "CashOpeningBalanceTextBox"
        CashOpeningBalanceTextBox.FormatString = "c2"
        CashOpeningBalanceTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        CashOpeningBalanceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read

        '
        'CashOpeningBalanceTextBox_Label
        '

        CashOpeningBalanceTextBox_Label = New Labels.Label
        CashOpeningBalanceTextBox_Label.Caption = "Opening Balance:"
        CashOpeningBalanceTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'CashReceiptsTextBox
        '

        CashReceiptsTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        CashReceiptsTextBox.Height = 23
        CashReceiptsTextBox.Name = "CashReceiptsTextBox"
        CashReceiptsTextBox.FormatString = "c2"
        CashReceiptsTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        CashReceiptsTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read

        '
        'CashReceiptsTextBox_Label
        '

        CashReceiptsTextBox_Label = New Labels.Label
        CashReceiptsTextBox_Label.Caption = "Receipts:"
        CashReceiptsTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'CashSpentTextBox
        '

        CashSpentTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        CashSpentTextBox.Height = 23
        CashSpentTextBox.Name = "CashSpentTextBox"
        CashSpentTextBox.FormatString = "c2"
        CashSpentTextBox.MaxLength = 13
        CashSpentTextBox.MinValue = 0.0
        CashSpentTextBox.MaxValue = 1000000000000D
        CashSpentTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        CashSpentTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Write

        '
        'CashSpentTextBox_Label
        '

        CashSpentTextBox_Label = New Labels.Label
        CashSpentTextBox_Label.Caption = "To Petty Cash From Till:"
        CashSpentTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'CashToSafeTextBox
        '

        CashToSafeTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        CashToSafeTextBox.Height = 23
        CashToSafeTextBox.Name = "CashToSafeTextBox"
        CashToSafeTextBox.FormatString = "c2"
        CashToSafeTextBox.MaxLength = 13
        CashToSafeTextBox.MinValue = 0.0
        CashToSafeTextBox.MaxValue = 1000000000000D
        CashToSafeTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        CashToSafeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Write

        '
        'CashToSafeTextBox_Label
        '

        CashToSafeTextBox_Label = New Labels.Label
        CashToSafeTextBox_Label.Caption = "Cash To Safe from Till:"
        CashToSafeTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'CashWriteOffTextBox
        '

        CashWriteOffTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        CashWriteOffTextBox.Height = 23
        CashWriteOffTextBox.Name = "CashWriteOffTextBox"
        CashWriteOffTextBox.FormatString = "c2"
        CashWriteOffTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        CashWriteOffTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read

        '
        'CashWriteOffTextBox_Label
        '

        CashWriteOffTextBox_Label = New Labels.Label
        CashWriteOffTextBox_Label.Caption = "Surplus / Write Off:"
        CashWriteOffTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'ChequeReceiptsTextBox
        '

        ChequeReceiptsTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        ChequeReceiptsTextBox.Height = 23
        ChequeReceiptsTextBox.Name = "ChequeReceiptsTextBox"
        ChequeReceiptsTextBox.FormatString = "c2"
        ChequeReceiptsTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        ChequeReceiptsTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read


        '
        'ChequeReceiptsTextBox_Label
        '

        ChequeReceiptsTextBox_Label = New Labels.Label
        ChequeReceiptsTextBox_Label.Caption = "Cheques:"
        ChequeReceiptsTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"


        '
        'ChequesActualBalanceTextBox
        '

        ChequesActualBalanceTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        ChequesActualBalanceTextBox.Height = 23
        ChequesActualBalanceTextBox.Name = "ChequesActualBalanceTextBox"
        ChequesActualBalanceTextBox.FormatString = "c2"
        ChequesActualBalanceTextBox.MaxLength = 13
        ChequesActualBalanceTextBox.MinValue = 0.0
        ChequesActualBalanceTextBox.MaxValue = 1000000000000D
        ChequesActualBalanceTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        ChequesActualBalanceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Write

        '
        'ChequesBankedTextBox
        '

        ChequesBankedTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        ChequesBankedTextBox.Height = 23
        ChequesBankedTextBox.Name = "ChequesBankedTextBox"
        ChequesBankedTextBox.FormatString = "c2"
        ChequesBankedTextBox.MaxLength = 13
        ChequesBankedTextBox.MinValue = 0.0
        ChequesBankedTextBox.MaxValue = 1000000000000D
        ChequesBankedTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        ChequesBankedTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Write


        '
        'ChequesExpectedBalanceTextBox
        '
        ChequesExpectedBalanceTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        ChequesExpectedBalanceTextBox.Height = 23
        ChequesExpectedBalanceTextBox.Name = "ChequesExpectedBalanceTextBox"
        ChequesExpectedBalanceTextBox.FormatString = "c2"
        ChequesExpectedBalanceTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        ChequesExpectedBalanceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read


        '
        'ChequesExpectedBalanceTextBox_Label
        '

        ChequesExpectedBalanceTextBox_Label = New Labels.Label
        ChequesExpectedBalanceTextBox_Label.Caption = "Cards:"
        ChequesExpectedBalanceTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"


        '
        'ChequesFloatBalanceTextBox
        '

        ChequesFloatBalanceTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        ChequesFloatBalanceTextBox.Height = 23
        ChequesFloatBalanceTextBox.Name = "ChequesFloatBalanceTextBox"
        ChequesFloatBalanceTextBox.FormatString = "c2"
        ChequesFloatBalanceTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        ChequesFloatBalanceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read

        '
        'ChequesOpeningBalanceTextBox
        '

        ChequesOpeningBalanceTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        ChequesOpeningBalanceTextBox.Height = 23
        ChequesOpeningBalanceTextBox.Name = "ChequesOpeningBalanceTextBox"
        ChequesOpeningBalanceTextBox.FormatString = "c2"
        ChequesOpeningBalanceTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        ChequesOpeningBalanceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read

        '
        'ChequesOpeningBalanceTextBox_Label
        '

        ChequesOpeningBalanceTextBox_Label = New Labels.Label
        ChequesOpeningBalanceTextBox_Label.Caption = "Cash:"
        ChequesOpeningBalanceTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'ChequesWriteOffTextBox
        '

        ChequesWriteOffTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        ChequesWriteOffTextBox.Height = 23
        ChequesWriteOffTextBox.Name = "ChequesWriteOffTextBox"
        ChequesWriteOffTextBox.FormatString = "c2"
        ChequesWriteOffTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        ChequesWriteOffTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read


        '
        'NotesTextBox
        '

        NotesTextBox = New TextBoxes.NonMaskedTextBox()
        NotesTextBox.Height = 23
        NotesTextBox.Name = "NotesTextBox"
        NotesTextBox.MaxLength = 250000
        NotesTextBox.IsMultiLine = True
        NotesTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        NotesTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Write


        '
        'NotesTextBox_Label
        '

        NotesTextBox_Label = New Labels.Label
        NotesTextBox_Label.Caption = "Notes:"
        NotesTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'SafeFloatBalanceTextBox
        '
        SafeFloatBalanceTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        SafeFloatBalanceTextBox.Height = 23
        SafeFloatBalanceTextBox.Name = "SafeFloatBalanceTextBox"
        SafeFloatBalanceTextBox.FormatString = "c2"
        SafeFloatBalanceTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        SafeFloatBalanceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
        '
        'SafeFloatBalanceTextBox_Label
        '

        SafeFloatBalanceTextBox_Label = New Labels.Label
        SafeFloatBalanceTextBox_Label.Caption = "Safe Closing Balance:"
        SafeFloatBalanceTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'SafeOpeningBalanceTextBox
        '
        SafeOpeningBalanceTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        SafeOpeningBalanceTextBox.Height = 23
        SafeOpeningBalanceTextBox.Name = "SafeOpeningBalanceTextBox"
        SafeOpeningBalanceTextBox.FormatString = "c2"
        SafeOpeningBalanceTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        SafeOpeningBalanceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read
        '
        'SafeOpeningBalanceTextBox_Label
        '

        SafeOpeningBalanceTextBox_Label = New Labels.Label
        SafeOpeningBalanceTextBox_Label.Caption = "Safe Opening Balance:"
        SafeOpeningBalanceTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'AddedDateTimeTextBox
        '
        AddedDateTimeTextBox = New TextBoxes.MaskedDateTimeTextBox(Of DateTime?)()
        AddedDateTimeTextBox.Height = 23
        AddedDateTimeTextBox.Name = "AddedDateTimeTextBox"
        AddedDateTimeTextBox.FormatString = "dd MMM yyyy HH:mm"
        AddedDateTimeTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        AddedDateTimeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read

        AddedDateTimeTextBox_Label = New Labels.Label
        AddedDateTimeTextBox_Label.Caption = "Till Reconcilliation Date:"
        AddedDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'ConfirmedDateTimeTextBox
        '

        ConfirmedDateTimeTextBox = New TextBoxes.MaskedDateTimeTextBox(Of DateTime?)()
        ConfirmedDateTimeTextBox.Height = 23
        ConfirmedDateTimeTextBox.Name = "ConfirmedDateTimeTextBox"
        ConfirmedDateTimeTextBox.FormatString = "dd MMM yyyy HH:mm"
        ConfirmedDateTimeTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        ConfirmedDateTimeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read

        ConfirmedDateTimeTextBox_Label = New Labels.Label
        ConfirmedDateTimeTextBox_Label.Caption = "Confirmed Date:"
        ConfirmedDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"


        '
        'LocationNameTextBox
        '

        LocationNameTextBox = New TextBoxes.NonMaskedTextBox()
        LocationNameTextBox.Height = 23
        LocationNameTextBox.Name = "LocationNameTextBox"
        LocationNameTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        LocationNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read

        LocationNameTextBox_Label = New Labels.Label
        LocationNameTextBox_Label.Caption = "Depot:"
        LocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'PrevDateTimeTextBox
        '

        PrevDateTimeTextBox = New TextBoxes.MaskedDateTimeTextBox(Of DateTime?)()
        PrevDateTimeTextBox.Height = 23
        PrevDateTimeTextBox.Name = "PrevDateTimeTextBox"
        PrevDateTimeTextBox.FormatString = "dd MMM yyyy HH:mm"
        PrevDateTimeTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        PrevDateTimeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read

        PrevDateTimeTextBox_Label = New Labels.Label
        PrevDateTimeTextBox_Label.Caption = "Prev Reconciliation Date:"
        PrevDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'TotalReceiptsTextBox
        '

        TotalReceiptsTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        TotalReceiptsTextBox.Height = 23
        TotalReceiptsTextBox.Name = "TotalReceiptsTextBox"
        TotalReceiptsTextBox.FormatString = "c2"
        TotalReceiptsTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        TotalReceiptsTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read

        '
        'TotalReceiptsTextBox_Label
        '

        TotalReceiptsTextBox_Label = New Labels.Label
        TotalReceiptsTextBox_Label.Caption = "Total Receipts:"
        TotalReceiptsTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'TotalSalesTextBox
        '

        TotalSalesTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        TotalSalesTextBox.Height = 23
        TotalSalesTextBox.Name = "TotalSalesTextBox"
        TotalSalesTextBox.FormatString = "c2"
        TotalSalesTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        TotalSalesTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read

        '
        'TotalSalesTextBox_Label
        '

        TotalSalesTextBox_Label = New Labels.Label
        TotalSalesTextBox_Label.Caption = "Total Sales:"
        TotalSalesTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'VouchersRedeemedTextBox
        '

        VouchersRedeemedTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        VouchersRedeemedTextBox.Height = 23
        VouchersRedeemedTextBox.Name = "VouchersRedeemedTextBox"
        VouchersRedeemedTextBox.FormatString = "c2"
        VouchersRedeemedTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        VouchersRedeemedTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read

        '
        'VouchersRedeemedTextBox_Label
        '

        VouchersRedeemedTextBox_Label = New Labels.Label
        VouchersRedeemedTextBox_Label.Caption = "Vouchers Redeemed:"
        VouchersRedeemedTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'VouchersSoldTextBox
        '

        VouchersSoldTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal)()
        VouchersSoldTextBox.Height = 23
        VouchersSoldTextBox.Name = "VouchersSoldTextBox"
        VouchersSoldTextBox.FormatString = "c2"
        VouchersSoldTextBox.ControlPermissions.SecurityGroup = "Till Reconciliation"
        VouchersSoldTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Read


        '
        'VouchersSoldTextBox_Label
        '

        VouchersSoldTextBox_Label = New Labels.Label
        VouchersSoldTextBox_Label.Caption = "Vouchers Sold:"
        VouchersSoldTextBox_Label.ControlPermissions.SecurityGroup = "Till Reconciliation"

        '
        'Tabs
        '
        Tabs = New TabStrip(New List(Of Tab) From {MainTab, DetailsTab}, "Main")
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub



    Public Property ConfirmedByUID() As Integer?
    Public Property SubtitleText() As String
    Public Property TillReconciliationID() As Integer?

    Public Property HeaderPanelTitleLabel() As Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel() As Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel() As Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID() As Integer? = 311

    '--------------------------- TAb Strip -------------------------''
    Public Property Tabs As TabStrip

    Public Property MainTab As Tab


    Public Property MainSaveButton As Buttons.Button
    Public Property MainCancelButton As Buttons.Button
    Public Property DeleteButton As Buttons.Button
    Public Property ConfirmTillReconciliationButton As Buttons.Button


    Public Property DetailsTab As Tab


    '----------------------------------------'
    Public Property CardExpectedBalanceTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property CardReceiptsTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property CardsActualBalanceTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property CardsWriteOffTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)

    Public Property CashActualBalanceTextBox_Label As Labels.Label
    Public Property CashActualBalanceTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property CashBankedTextBox_Label As Labels.Label
    Public Property CashBankedTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property CashExpectedBalanceTextBox_Label As Labels.Label
    Public Property CashExpectedBalanceTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property CashFloatBalanceTextBox_Label As Labels.Label
    Public Property CashFloatBalanceTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property CashFromSafeTextBox_Label As Labels.Label
    Public Property CashFromSafeTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property CashOpeningBalanceTextBox_Label As Labels.Label
    Public Property CashOpeningBalanceTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property CashReceiptsTextBox_Label As Labels.Label
    Public Property CashReceiptsTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property CashSpentTextBox_Label As Labels.Label
    Public Property CashSpentTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property CashToSafeTextBox_Label As Labels.Label
    Public Property CashToSafeTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property CashWriteOffTextBox_Label As Labels.Label
    Public Property CashWriteOffTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property ChequeReceiptsTextBox_Label As Labels.Label
    Public Property ChequeReceiptsTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property ChequesActualBalanceTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property ChequesBankedTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property ChequesExpectedBalanceTextBox_Label As Labels.Label
    Public Property ChequesExpectedBalanceTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property ChequesFloatBalanceTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property ChequesOpeningBalanceTextBox_Label As Labels.Label
    Public Property ChequesOpeningBalanceTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property ChequesWriteOffTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property NotesTextBox_Label As Labels.Label
    Public Property NotesTextBox As TextBoxes.NonMaskedTextBox

    Public Property SafeFloatBalanceTextBox_Label As Labels.Label
    Public Property SafeFloatBalanceTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)

    Public Property SafeOpeningBalanceTextBox_Label As Labels.Label
    Public Property SafeOpeningBalanceTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)

    Public Property AddedDateTimeTextBox_Label As Labels.Label
    Public Property AddedDateTimeTextBox As TextBoxes.MaskedDateTimeTextBox(Of DateTime?)
    Public Property ConfirmedDateTimeTextBox_Label As Labels.Label
    Public Property ConfirmedDateTimeTextBox As TextBoxes.MaskedDateTimeTextBox(Of DateTime?)
    Public Property LocationNameTextBox_Label As Labels.Label
    Public Property LocationNameTextBox As TextBoxes.NonMaskedTextBox
    Public Property PrevDateTimeTextBox_Label As Labels.Label
    Public Property PrevDateTimeTextBox As TextBoxes.MaskedDateTimeTextBox(Of DateTime?)
    Public Property TotalReceiptsTextBox_Label As Labels.Label
    Public Property TotalReceiptsTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property TotalSalesTextBox_Label As Labels.Label
    Public Property TotalSalesTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property VouchersRedeemedTextBox_Label As Labels.Label
    Public Property VouchersRedeemedTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property VouchersSoldTextBox_Label As Labels.Label
    Public Property VouchersSoldTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)


End Class

End Namespace
