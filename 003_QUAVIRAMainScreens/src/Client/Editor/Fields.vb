' Builds the controls for a client editing screen: header labels, Save and Close buttons, and a
' caption label paired with an input control for each client field. The constructor creates every
' control up front, setting its name, height, text length limit and caption. It tags the Save
' button, each input control and each label with the "Clients" security group. Each input control
' also gets a design permission type: ReadOnly for all of them except the client type name, which
' gets NoRights. The ID properties start empty and are never set here, so the owner of an instance
' must assign them.
Imports CloudStreet.WinForms.Enums
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layouts
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.CheckBoxes

Namespace Client.Editor
  ''' <summary>
  ''' Holds controls as public properties and has no behaviour beyond its constructor, so any code
  ''' holding an instance can read or replace each control after construction.
  ''' </summary>
  Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Assigned once from the constructor argument; ReadOnly stops it from being reassigned after
    ''' construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region "Screen Properties"

    ''' <summary>
    ''' These three labels satisfy IFields. The constructor creates only the title and subtitle
    ''' labels, so HeaderPanelUserInfoLabel is Nothing until something outside this class assigns
    ''' it.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Nullable, and set to 338 whenever an instance is created, before the constructor body runs.
    ''' </summary>
    Public Property AppScreenID As Integer? = 338
    ''' <summary>
    ''' The Save and Close buttons are not part of IFields, so code that sees the object only
    ''' through that interface cannot reach them.
    ''' </summary>
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

#End Region 'Screen Properties

#Region "Data Properties"

    ''' <summary>
    ''' All three start as Nothing and no member of this class sets them.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    Public Property ClientTypeID As Integer? = Nothing
    Public Property SalesOrderID As Integer? = Nothing

#End Region 'Data Properties

#Region "Data Fields"

    ''' <summary>
    ''' Each input control has a matching caption label whose property name adds the "_Label"
    ''' suffix. The pairing exists only through these names, so renaming one side means renaming the
    ''' other.
    ''' </summary>
    Public Property ClientNameTextBox_Label As Label
    Public Property ClientNameTextBox As NonMaskedTextBox

    Public Property IsWWAgencyCheckBox_Label As Label
    Public Property IsWWAgencyCheckBox As CheckBox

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

    Public Property EmailAddressTextBox_Label As Label
    Public Property EmailAddressTextBox As NonMaskedTextBox

    Public Property FirstNameTextBox_Label As Label
    Public Property FirstNameTextBox As NonMaskedTextBox

    Public Property HomePhoneTextBox_Label As Label
    Public Property HomePhoneTextBox As NonMaskedTextBox

    Public Property LastNameTextBox_Label As Label
    Public Property LastNameTextBox As NonMaskedTextBox

    Public Property MobilePhoneTextBox_Label As Label
    Public Property MobilePhoneTextBox As NonMaskedTextBox

    Public Property OfficePhoneTextBox_Label As Label
    Public Property OfficePhoneTextBox As NonMaskedTextBox

    Public Property PostcodeTextBox_Label As Label
    Public Property PostcodeTextBox As NonMaskedTextBox

    Public Property TitleIDComboBox_Label As Label
    Public Property TitleIDComboBox As ComboBox

    Public Property TownTextBox_Label As Label
    Public Property TownTextBox As NonMaskedTextBox

    Public Property ClientTypeNameTextBox_Label As Label
    Public Property ClientTypeNameTextBox As NonMaskedTextBox

#End Region 'Data Fields

    ''' <summary>
    ''' Assigns the configuration first, then builds the header controls, then the field controls in
    ''' the same order as the property declarations. Every control exists once the constructor
    ''' returns, apart from the user info label.
    ''' </summary>
    Public Sub New(configuration As Configuration)
      _cfg = configuration

#Region "Screen Properties"

      ' 14! is a Single literal for the font size; the subtitle below uses 12!. The subtitle gets
      ' no caption here.
      HeaderPanelTitleLabel = New Label() With {
  .Font = StyleHelper.GetFont(14!, False, False),
  .ForeColor = Color.White,
  .Caption = "Add New Client"
}
      HeaderPanelSubTitleLabel = New Label() With {
.Font = StyleHelper.GetFont(12!, False, False),
  .ForeColor = Color.Yellow
}
      ' Only this button gets a Name. Neither button is a default tab stop.
      MainCancelButton = New Button() With {
.Name = "CancelButton",
.Caption = "&Close",
.Height = 29,
  .DefaultTabStop = False
}

      ' IsDataAction is set only on Save, and only Save gets a security group; the Close button
      ' stays outside the "Clients" group.
      MainSaveButton = New Button() With {
.IsDataAction = True,
.Caption = "&Save",
.Height = 29,
  .DefaultTabStop = False
}

      MainSaveButton.ControlPermissions.SecurityGroup = "Clients"

#End Region 'Screen Properties

#Region "Data Fields"

      ' Each field follows the same four steps: create the control with a name equal to its
      ' property name and a height of 23, set its security group, set its design permission type,
      ' then create its label in the same security group. Labels get no design permission type.
      ClientNameTextBox = New NonMaskedTextBox() With {
  .Name = "ClientNameTextBox",
  .MaxLength = 100,
.Height = 23
}
      ClientNameTextBox.ControlPermissions.SecurityGroup = "Clients"
      ClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ClientNameTextBox_Label = New Label() With {
  .Caption = "Client Name:"
}
      ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

      IsWWAgencyCheckBox = New CheckBox() With {
  .Name = "IsWWAgencyCheckBox",
.Height = 23
}
      IsWWAgencyCheckBox.ControlPermissions.SecurityGroup = "Clients"
      IsWWAgencyCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      IsWWAgencyCheckBox_Label = New Label() With {
  .Caption = "QUAVIRA Agencies Client?:"
}
      IsWWAgencyCheckBox_Label.ControlPermissions.SecurityGroup = "Clients"

      Address1TextBox = New NonMaskedTextBox() With {
  .Name = "Address1TextBox",
  .MaxLength = 50,
.Height = 23
}
      Address1TextBox.ControlPermissions.SecurityGroup = "Clients"
      Address1TextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      Address1TextBox_Label = New Label() With {
  .Caption = "Address Line 1:"
}
      Address1TextBox_Label.ControlPermissions.SecurityGroup = "Clients"

      Address2TextBox = New NonMaskedTextBox() With {
  .Name = "Address2TextBox",
  .MaxLength = 35,
.Height = 23
}
      Address2TextBox.ControlPermissions.SecurityGroup = "Clients"
      Address2TextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      Address2TextBox_Label = New Label() With {
  .Caption = "Address Line 2:"
}
      Address2TextBox_Label.ControlPermissions.SecurityGroup = "Clients"

      Address3TextBox = New NonMaskedTextBox() With {
  .Name = "Address3TextBox",
  .MaxLength = 35,
.Height = 23
}
      Address3TextBox.ControlPermissions.SecurityGroup = "Clients"
      Address3TextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      Address3TextBox_Label = New Label() With {
  .Caption = "Address Line 3:"
}
      Address3TextBox_Label.ControlPermissions.SecurityGroup = "Clients"

      CountryTextBox = New NonMaskedTextBox() With {
  .Name = "CountryTextBox",
  .MaxLength = 35,
.Height = 23
}
      CountryTextBox.ControlPermissions.SecurityGroup = "Clients"
      CountryTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CountryTextBox_Label = New Label() With {
  .Caption = "Country:"
}
      CountryTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

      CountyTextBox = New NonMaskedTextBox() With {
  .Name = "CountyTextBox",
  .MaxLength = 35,
.Height = 23
}
      CountyTextBox.ControlPermissions.SecurityGroup = "Clients"
      CountyTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      CountyTextBox_Label = New Label() With {
  .Caption = "County/State:"
}
      CountyTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

      ' Email and Client Name share the largest limit, 100 characters; the phone fields allow 50.
      EmailAddressTextBox = New NonMaskedTextBox() With {
  .Name = "EmailAddressTextBox",
  .MaxLength = 100,
.Height = 23
}
      EmailAddressTextBox.ControlPermissions.SecurityGroup = "Clients"
      EmailAddressTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      EmailAddressTextBox_Label = New Label() With {
  .Caption = "Email Address:"
}
      EmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

      FirstNameTextBox = New NonMaskedTextBox() With {
  .Name = "FirstNameTextBox",
  .MaxLength = 35,
.Height = 23
}
      FirstNameTextBox.ControlPermissions.SecurityGroup = "Clients"
      FirstNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      FirstNameTextBox_Label = New Label() With {
  .Caption = "First Name:"
}
      FirstNameTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

      HomePhoneTextBox = New NonMaskedTextBox() With {
  .Name = "HomePhoneTextBox",
  .MaxLength = 50,
.Height = 23
}
      HomePhoneTextBox.ControlPermissions.SecurityGroup = "Clients"
      HomePhoneTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      HomePhoneTextBox_Label = New Label() With {
  .Caption = "Home Phone:"
}
      HomePhoneTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

      ' Last Name is the only control marked IsRequired.
      LastNameTextBox = New NonMaskedTextBox() With {
  .Name = "LastNameTextBox",
.IsRequired = True,
  .MaxLength = 35,
  .Height = 23
}
      LastNameTextBox.ControlPermissions.SecurityGroup = "Clients"
      LastNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      ' The trailing " *" in the caption is plain text. It must be kept in step with IsRequired by
      ' hand, because nothing here ties the caption to the flag.
      LastNameTextBox_Label = New Label() With {
  .Caption = "Last Name: *"
}
      LastNameTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

      MobilePhoneTextBox = New NonMaskedTextBox() With {
  .Name = "MobilePhoneTextBox",
  .MaxLength = 50,
.Height = 23
}
      MobilePhoneTextBox.ControlPermissions.SecurityGroup = "Clients"
      MobilePhoneTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      MobilePhoneTextBox_Label = New Label() With {
  .Caption = "Mobile Phone:"
}
      MobilePhoneTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

      OfficePhoneTextBox = New NonMaskedTextBox() With {
  .Name = "OfficePhoneTextBox",
  .MaxLength = 50,
.Height = 23
}
      OfficePhoneTextBox.ControlPermissions.SecurityGroup = "Clients"
      OfficePhoneTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      OfficePhoneTextBox_Label = New Label() With {
  .Caption = "Office Phone:"
}
      OfficePhoneTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

      ' At 8 characters, the postcode limit is the shortest of all the fields.
      PostcodeTextBox = New NonMaskedTextBox() With {
  .Name = "PostcodeTextBox",
  .MaxLength = 8,
.Height = 23
}
      PostcodeTextBox.ControlPermissions.SecurityGroup = "Clients"
      PostcodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      PostcodeTextBox_Label = New Label() With {
  .Caption = "Postcode:"
}
      PostcodeTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

      ' Only name, height and permissions are set; the constructor adds no items to the list.
      TitleIDComboBox = New ComboBox() With {
  .Name = "TitleIDComboBox",
.Height = 23
}
      TitleIDComboBox.ControlPermissions.SecurityGroup = "Clients"
      TitleIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      TitleIDComboBox_Label = New Label() With {
  .Caption = "Title:"
}
      TitleIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients"

      TownTextBox = New NonMaskedTextBox() With {
  .Name = "TownTextBox",
  .MaxLength = 35,
.Height = 23
}
      TownTextBox.ControlPermissions.SecurityGroup = "Clients"
      TownTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
      TownTextBox_Label = New Label() With {
  .Caption = "Town/City:"
}
      TownTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

      ' Has no MaxLength. It is the only input control given NoRights instead of ReadOnly as its
      ' design permission type.
      ClientTypeNameTextBox = New NonMaskedTextBox() With {
  .Name = "ClientTypeNameTextBox",
.Height = 23
}
      ClientTypeNameTextBox.ControlPermissions.SecurityGroup = "Clients"
      ClientTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.NoRights
      ClientTypeNameTextBox_Label = New Label() With {
  .Caption = "Client Type:"
}
      ClientTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

#End Region 'Data Fields
    End Sub
  End Class
End Namespace
