' Creates and holds the controls of the address editor screen so that other screen code can lay
' them out and use them. The constructor builds each control once. It gives the header labels
' their fonts and colours, the buttons their captions and heights, and each input its name,
' maximum length and required flag. Every input control, its label and the Save, Delete and Map
' buttons are placed in the "Addresses" security group, and every input gets a design permission
' type of read-only. The properties expose these instances together with AddressID, ClientID and
' PostcodeUrl, which start as Nothing and are not set by this class.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Helpers

Namespace Address.Editor
Public Class Fields : Implements IFields

    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' Neither header label, nor the Close button below, is given a SecurityGroup here, unlike
        ' every field control and the other buttons.
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Address"}

        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}

        ' All three main buttons use height 29 and have DefaultTabStop turned off; the Close
        ' button sets no IsDataAction value.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

        ' Save and Delete are flagged as data actions, while the Map button below sets
        ' IsDataAction to False explicitly.
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Addresses"

        MainDeleteButton = New Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
        MainDeleteButton.ControlPermissions.SecurityGroup = "Addresses"

        ' The Map button uses height 23 to match the input rows rather than the 29 of the main
        ' buttons.
        Main_ExtPostcodeMapButton = New Button With {.Caption = "M&ap", .Name = "ExtPostcodeMap", .Height = 23, .IsDataAction = False}
        Main_ExtPostcodeMapButton.ControlPermissions.SecurityGroup = "Addresses"

        Address1TextBox = New NonMaskedTextBox With {.Name = "Address1TextBox", .IsRequired = True, .MaxLength = 100, .Height = 23}
        Address1TextBox.ControlPermissions.SecurityGroup = "Addresses"
        ' Each input control gets this same read-only DesignPermissionType along with the
        ' "Addresses" group.
        Address1TextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly

        Address1TextBox_Label = New Label With {.Caption = "Address Line 1: *"}
        Address1TextBox_Label.ControlPermissions.SecurityGroup = "Addresses"

        Address2TextBox = New NonMaskedTextBox With {.Name = "Address2TextBox", .MaxLength = 100, .Height = 23}
        Address2TextBox.ControlPermissions.SecurityGroup = "Addresses"
        Address2TextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly

        Address2TextBox_Label = New Label With {.Caption = "Address Line 2:"}
        Address2TextBox_Label.ControlPermissions.SecurityGroup = "Addresses"

        Address3TextBox = New NonMaskedTextBox With {.Name = "Address3TextBox", .MaxLength = 100, .Height = 23}
        Address3TextBox.ControlPermissions.SecurityGroup = "Addresses"
        Address3TextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly

        Address3TextBox_Label = New Label With {.Caption = "Address Line 3:"}
        Address3TextBox_Label.ControlPermissions.SecurityGroup = "Addresses"

        ' Country, County and Town allow 50 characters, half the 100 allowed on each address line.
        CountryTextBox = New NonMaskedTextBox With {.Name = "CountryTextBox", .MaxLength = 50, .Height = 23}
        CountryTextBox.ControlPermissions.SecurityGroup = "Addresses"
        CountryTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly

        CountryTextBox_Label = New Label With {.Caption = "Country:"}
        CountryTextBox_Label.ControlPermissions.SecurityGroup = "Addresses"

        CountyTextBox = New NonMaskedTextBox With {.Name = "CountyTextBox", .MaxLength = 50, .Height = 23}
        CountyTextBox.ControlPermissions.SecurityGroup = "Addresses"
        CountyTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly

        CountyTextBox_Label = New Label With {.Caption = "County / State:"}
        CountyTextBox_Label.ControlPermissions.SecurityGroup = "Addresses"

        ' The two check boxes set no MaxLength or IsRequired; they carry only a name, a height and
        ' the same permission settings.
        IsMainDeliveryAddressCheckBox = New CheckBox With {.Name = "IsMainDeliveryAddressCheckBox", .Height = 23}
        IsMainDeliveryAddressCheckBox.ControlPermissions.SecurityGroup = "Addresses"
        IsMainDeliveryAddressCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly

        IsMainDeliveryAddressCheckBox_Label = New Label With {.Caption = "Main Delivery Address?:"}
        IsMainDeliveryAddressCheckBox_Label.ControlPermissions.SecurityGroup = "Addresses"

        IsMainInvoiceAddressCheckBox = New CheckBox With {.Name = "IsMainInvoiceAddressCheckBox", .Height = 23}
        IsMainInvoiceAddressCheckBox.ControlPermissions.SecurityGroup = "Addresses"
        IsMainInvoiceAddressCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly

        IsMainInvoiceAddressCheckBox_Label = New Label With {.Caption = "Main Invoice Address?:"}
        IsMainInvoiceAddressCheckBox_Label.ControlPermissions.SecurityGroup = "Addresses"

        ' Postcode has the shortest limit at 10 characters.
        PostcodeTextBox = New NonMaskedTextBox With {.Name = "PostcodeTextBox", .IsRequired = True, .MaxLength = 10, .Height = 23}
        PostcodeTextBox.ControlPermissions.SecurityGroup = "Addresses"
        PostcodeTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly

        PostcodeTextBox_Label = New Label With {.Caption = "Postcode: *"}
        PostcodeTextBox_Label.ControlPermissions.SecurityGroup = "Addresses"

        TownTextBox = New NonMaskedTextBox With {.Name = "TownTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
        TownTextBox.ControlPermissions.SecurityGroup = "Addresses"
        TownTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly

        TownTextBox_Label = New Label With {.Caption = "Town / City: *"}
        TownTextBox_Label.ControlPermissions.SecurityGroup = "Addresses"
    End Sub


    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    ''' <summary>
    ''' The constructor never creates this label, so it stays Nothing until other code assigns it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Nullable, but it starts as 142 rather than Nothing.
    ''' </summary>
    Public Property AppScreenID As Int32? = 142

    Public Property MainCancelButton As Button

    Public Property MainSaveButton As Button

    Public Property MainDeleteButton As Button

    Public Property Main_ExtPostcodeMapButton As Button

    ''' <summary>
    ''' These three values start as Nothing, and nothing in this class assigns them.
    ''' </summary>
    Public Property AddressID As Int32? = Nothing
    Public Property ClientID As Int32? = Nothing
    Public Property PostcodeUrl As String = Nothing

    Public Property Address1TextBox_Label As Label

    Public Property Address1TextBox As NonMaskedTextBox

    Public Property Address2TextBox_Label As Label

    Public Property Address2TextBox As NonMaskedTextBox

    Public Property Address3TextBox_Label As Label

    Public Property Address3TextBox As NonMaskedTextBox

    Public Property CountryTextBox_Label As Label

    Public Property CountryTextBox As NonMaskedTextBox

    Public Property CountyTextBox_Label As Label

    Public Property CountyTextBox As NonMaskedTextBox

    Public Property IsMainDeliveryAddressCheckBox_Label As Label

    Public Property IsMainDeliveryAddressCheckBox As CheckBox

    Public Property IsMainInvoiceAddressCheckBox_Label As Label

    Public Property IsMainInvoiceAddressCheckBox As CheckBox

    Public Property PostcodeTextBox_Label As Label

    Public Property PostcodeTextBox As NonMaskedTextBox

    Public Property TownTextBox_Label As Label

    Public Property TownTextBox As NonMaskedTextBox

End Class

End Namespace
