' Builds the controls for a bonded stock broking editor screen and exposes them as properties for
' a form to lay out and bind. The constructor creates each control with its caption, size,
' validation limits and display format. It tags most controls with the "Stock Control" security
' group and, on inputs, a design permission type. Inputs come in pairs with a caption label, and
' each input marked IsRequired has a label caption ending in " *". Only the three header labels
' are reached through IFields; the rest are plain public properties, next to nullable ID
' properties that nothing here assigns.
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security

Namespace BrokingBondedStock.Editor

''' <summary>
''' Holds one fully built set of editor controls per instance, so each screen that creates its own
''' Fields gets controls not shared with any other instance.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Keeps the configuration passed to the constructor for the lifetime of this instance; nothing
    ''' else in this class reads it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Every property below that holds a control is filled here, except HeaderPanelUserInfoLabel,
    ''' which stays Nothing until something outside this constructor assigns it.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title caption is fixed, while the subtitle below is left blank and smaller, with a
        ' yellow rather than white fore colour.
        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False),
                                                  .ForeColor = Color.White,
                                                  .Caption = "Bonded Stock Broking"}

        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False),
                                                     .ForeColor = Color.Yellow}

        ' Close gets no security group and no IsDataAction flag, unlike Save and Delete, so it is
        ' configured the same way whatever group a user belongs to.
        MainCancelButton = New Button With {.Name = "CancelButton",
                                            .Caption = "&Close",
                                            .Height = 29,
                                            .DefaultTabStop = False}

        ' Save and Delete share the same height, tab-stop setting and data-action flag; both
        ' heights are 29, against 23 for the field controls.
        MainSaveButton = New Button With {.IsDataAction = True,
                                          .Caption = "&Save",
                                          .Height = 29,
                                          .DefaultTabStop = False}
        ' The security group is set after the With block because it goes through the nested
        ' ControlPermissions object rather than a direct property of the button.
        MainSaveButton.ControlPermissions.SecurityGroup = "Stock Control"

        MainDeleteButton = New Button With {.IsDataAction = True,
                                          .Caption = "&Delete",
                                          .Height = 29,
                                          .DefaultTabStop = False}
        MainDeleteButton.ControlPermissions.SecurityGroup = "Stock Control"

        ' This ">>" button has the same data-action flag and security group as Save and Delete,
        ' but it is shorter, at height 23, in line with the field controls.
        Main_EditSalesOrderLine_RotationNoButton = New Button With {.Caption = ">>",
                                                                    .Name = "EditSalesOrderLine_RotationNo",
                                                                    .Height = 23,
                                                                    .IsDataAction = True}
        Main_EditSalesOrderLine_RotationNoButton.ControlPermissions.SecurityGroup = "Stock Control"

        ' The limits are given as Decimal even though the box holds Integer values; the
        ' 2,000,000,000 maximum has ten digits, which matches MaxLength 10 and stays below the
        ' Int32 limit of 2,147,483,647.
        BatchSizeTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "BatchSizeTextBox",
                                                                         .IsRequired = True,
                                                                         .MinValue = CDec(0),
                                                                         .MaxValue = CDec(2000000000),
                                                                         .MaxLength = 10,
                                                                         .FormatString = "n0",
                                                                         .Height = 23}
        BatchSizeTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        BatchSizeTextBox.ControlPermissions.DesignPermissionType = PermissionType.EditEnable
        ' The trailing " *" in a caption marks a field built with IsRequired = True; Notes and the
        ' sales order line box are not required and have no asterisk.
        BatchSizeTextBox_Label = New Label() With {.Caption = "Case Size: *"}
        BatchSizeTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

        ' The client selector button has no Name or Height set, unlike most controls here, so it
        ' keeps whatever defaults the Button type supplies.
        ClientIDSelector_Button = New Button With {.Caption = ">>",
                                                   .IsDataAction = True}
        ClientIDSelector_Button.ControlPermissions.SecurityGroup = "Stock Control"

        ' The client box is required, but its design permission below is EditDisabled, unlike the
        ' EditEnable used on the other required inputs.
        ClientIDSelector = New NonMaskedTextBox With {.IsRequired = True,
                                                      .Name = "ClientIDSelector"}
        ClientIDSelector.ControlPermissions.SecurityGroup = "Stock Control"
        ClientIDSelector.ControlPermissions.DesignPermissionType = PermissionType.EditDisabled
        ClientIDSelector_Label = New Label() With {.Caption = "Client: *"}
        ClientIDSelector_Label.ControlPermissions.SecurityGroup = "Stock Control"

        ' Commission and selling price share the same settings: zero up to 1,000,000,000,000,
        ' whose thirteen digits match MaxLength 13, shown with the "c2" currency format at two
        ' decimal places.
        CommissionExcVATTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "CommissionExcVATTextBox",
                                                                             .IsRequired = True,
                                                                             .MinValue = CDec(0),
                                                                             .MaxValue = CDec(1000000000000),
                                                                             .MaxLength = 13,
                                                                             .FormatString = "c2",
                                                                             .Height = 23}
        CommissionExcVATTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        CommissionExcVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.EditEnable
        CommissionExcVATTextBox_Label = New Label() With {.Caption = "Commission Exc VAT: *"}
        CommissionExcVATTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

        ItemPriceExcVATTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "ItemPriceExcVATTextBox",
                                                                            .IsRequired = True,
                                                                            .MinValue = CDec(0),
                                                                            .MaxValue = CDec(1000000000000),
                                                                            .MaxLength = 13,
                                                                            .FormatString = "c2",
                                                                            .Height = 23}
        ItemPriceExcVATTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        ItemPriceExcVATTextBox.ControlPermissions.DesignPermissionType = PermissionType.EditEnable
        ItemPriceExcVATTextBox_Label = New Label() With {.Caption = "Selling Price Exc VAT: *"}
        ItemPriceExcVATTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

        ' The quantity is held as Decimal but formatted with "n0", so it displays with group
        ' separators and no decimal places; its range runs from zero to 100,000,000,000.
        ItemQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "ItemQtyTextBox",
                                                                    .IsRequired = True,
                                                                    .MinValue = CDec(0),
                                                                    .MaxValue = CDec(100000000000),
                                                                    .MaxLength = 28,
                                                                    .FormatString = "n0",
                                                                    .Height = 23}
        ItemQtyTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        ItemQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.EditEnable
        ItemQtyTextBox_Label = New Label() With {.Caption = "Item Qty: *"}
        ItemQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

        ' Depot and product are both required combo boxes created empty; nothing in this class
        ' fills their item lists.
        LocationIDComboBox = New ComboBox With {.Name = "LocationIDComboBox",
                                                .IsRequired = True,
                                                .Height = 23}
        LocationIDComboBox.ControlPermissions.SecurityGroup = "Stock Control"
        LocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.EditEnable
        LocationIDComboBox_Label = New Label() With {.Caption = "Depot: *"}
        LocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

        ' Notes is the only multi-line input and the only one with a 250,000 character limit; it
        ' is optional, so its label caption has no asterisk.
        NotesTextBox = New NonMaskedTextBox With {.Name = "NotesTextBox",
                                                  .MaxLength = 250000,
                                                  .IsMultiLine = True,
                                                  .Height = 23}
        NotesTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.EditEnable
        NotesTextBox_Label = New Label() With {.Caption = "Notes:"}
        NotesTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

        ProductIDComboBox = New ComboBox With {.Name = "ProductIDComboBox",
                                               .IsRequired = True,
                                                  .Height = 23}
        ProductIDComboBox.ControlPermissions.SecurityGroup = "Stock Control"
        ProductIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.EditEnable
        ProductIDComboBox_Label = New Label() With {.Caption = "Product: *"}
        ProductIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

        ' RotationNoTextBox is the only input built here without a companion label, and it is
        ' optional, with at most 25 characters.
        RotationNoTextBox = New NonMaskedTextBox With {.Name = "RotationNoTextBox",
                                                       .MaxLength = 25,
                                                       .Height = 23}
        RotationNoTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        RotationNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.EditEnable

        ' This box has no MaxLength and uses the EditDisabled design permission, the same setting
        ' as the client box.
        SalesOrderLineNoTextTextBox = New NonMaskedTextBox With {.Name = "SalesOrderLineNoTextTextBox",
                                                                 .Height = 23}
        SalesOrderLineNoTextTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        SalesOrderLineNoTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.EditDisabled
        SalesOrderLineNoTextTextBox_Label = New Label() With {.Caption = "Sales Order/Rotation No:"}
        SalesOrderLineNoTextTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

    End Sub

    ''' <summary>
    ''' Only this property and the two header label properties below carry an Implements clause, so
    ''' code that works through IFields reaches just these three.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' The initializer runs before the constructor body, so every new instance starts with 871
    ''' unless a caller changes it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 871

    Public Property MainSaveButton As Button

    Public Property MainCancelButton As Button

    Public Property MainDeleteButton As Button

    Public Property Main_EditSalesOrderLine_RotationNoButton As Button

    ''' <summary>
    ''' Both record IDs start as Nothing, and nothing in this class sets them.
    ''' </summary>
    Public Property BrokingBondedStockID As Integer? = Nothing

    Public Property SalesOrderLineID As Integer? = Nothing

    Public Property BatchSizeTextBox_Label As Label

    Public Property BatchSizeTextBox As MaskedNumericTextBox(Of Integer)

    Public Property ClientIDSelector_Label As Label

    Public Property ClientIDSelector As NonMaskedTextBox

    Public Property ClientIDSelector_Button As Button

    ''' <summary>
    ''' ClientID is a nullable value kept apart from ClientIDSelector; this class never copies
    ''' between the two.
    ''' </summary>
    Public Property ClientID As Integer?

    Public Property CommissionExcVATTextBox_Label As Label

    Public Property CommissionExcVATTextBox As MaskedNumericTextBox(Of Decimal)

    Public Property ItemPriceExcVATTextBox_Label As Label

    Public Property ItemPriceExcVATTextBox As MaskedNumericTextBox(Of Decimal)

    Public Property ItemQtyTextBox_Label As Label

    ''' <summary>
    ''' Item quantity is typed Decimal, while case size above is typed Integer.
    ''' </summary>
    Public Property ItemQtyTextBox As MaskedNumericTextBox(Of Decimal)

    Public Property LocationIDComboBox_Label As Label

    Public Property LocationIDComboBox As ComboBox

    Public Property NotesTextBox_Label As Label

    Public Property NotesTextBox As NonMaskedTextBox

    Public Property ProductIDComboBox_Label As Label

    Public Property ProductIDComboBox As ComboBox

    ''' <summary>
    ''' The property order here differs from the order of construction, which has no effect, because
    ''' each control is created only in the constructor.
    ''' </summary>
    Public Property RotationNoTextBox As NonMaskedTextBox

    Public Property SalesOrderLineNoTextTextBox_Label As Label

    Public Property SalesOrderLineNoTextTextBox As NonMaskedTextBox

End Class

End Namespace
