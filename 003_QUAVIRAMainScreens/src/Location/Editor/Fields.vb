' Creates and holds the header labels, action buttons and captioned input controls for one depot
' record editor, exposing each as a settable property so other code can lay them out and bind
' them. The constructor builds every control up front: fonts and colours for the header labels,
' captions for the field labels, and length, multi-line and required settings for the inputs.
' Every control it creates except the two header labels and the close button is placed in the
' "Depots" security group. The inputs also get a design permission type, which is Insert for all
' of them except the supplier text box, which uses Update. The record key, sort order and supplier
' key sit beside the controls as nullable integers.
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security

Namespace Location.Editor
Public Class Fields
Implements IFields

  ''' <summary>
  ''' Set once from the constructor argument and read-only after that.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#Region " Control Declarations "

  ''' <summary>
  ''' The three header labels satisfy IFields; the constructor creates only the title and subtitle,
  ''' so the user info label stays Nothing until something assigns it.
  ''' </summary>
  Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
  ''' <summary>
  ''' Every new instance starts with this screen identifier set to 279, and the setter can replace
  ''' it.
  ''' </summary>
  Public Property AppScreenID As Integer? = 279

  Public Property MainSaveButton As Button
  Public Property MainCancelButton As Button
  Public Property MainDeleteButton As Button

  ''' <summary>
  ''' Starts as Nothing and is not set anywhere in this class.
  ''' </summary>
  Public Property LocationID As Integer? = Nothing

  ''' <summary>
  ''' Starts as Nothing and is not set anywhere in this class.
  ''' </summary>
  Public Property SortOrder As Integer? = Nothing

  Public Property AddressTextTextBox_Label As Label
  Public Property AddressTextTextBox As NonMaskedTextBox

  Public Property ContactTextTextBox_Label As Label
  Public Property ContactTextTextBox As NonMaskedTextBox

  Public Property DepartmentCodeTextBox_Label As Label
  Public Property DepartmentCodeTextBox As NonMaskedTextBox

  Public Property IsActiveCheckBox_Label As Label
  Public Property IsActiveCheckBox As CheckBox

  Public Property LocationNameTextBox_Label As Label
  Public Property LocationNameTextBox As NonMaskedTextBox

  Public Property LocationTypeIDComboBox_Label As Label
  Public Property LocationTypeIDComboBox As ComboBox

  Public Property RemoteServerIDComboBox_Label As Label
  Public Property RemoteServerIDComboBox As ComboBox

  Public Property SupplierIDSelector_Label As Label
  ''' <summary>
  ''' The supplier field is a text box with a "&gt;&gt;" button beside it; SupplierID below is a
  ''' separate nullable integer, so the text on show and the key are held apart.
  ''' </summary>
  Public Property SupplierIDSelector As NonMaskedTextBox
  Public Property SupplierIDSelector_Button As Button
  Public Property SupplierID As Integer?

  Public Property DefaultStockLocationIDComboBox_Label As Label
  Public Property DefaultStockLocationIDComboBox As ComboBox

#End Region

  ''' <summary>
  ''' Builds each control in turn; a caller gets a fully populated field set straight after New and
  ''' needs no further initialisation call.
  ''' </summary>
  Public Sub New(configuration As Configuration)

    _cfg = configuration

    ' The title has the fixed caption "Depot" at size 14 in white, while the subtitle is size 12
    ' in yellow and has no caption.
    HeaderPanelTitleLabel = New Label() With { _
                        .Font = StyleHelper.GetFont(14, False, False), _
                        .ForeColor = System.Drawing.Color.White, _
                        .Caption = "Depot"}

    HeaderPanelSubTitleLabel = New Label() With { _
                        .Font = StyleHelper.GetFont(12, False, False), _
                        .ForeColor = System.Drawing.Color.Yellow}

    ' The close button gets no security group and no IsDataAction flag, unlike the save and delete
    ' buttons, so the "Depots" settings do not apply to it.
    MainCancelButton = New Button() With { _
                                   .Name = "CancelButton", _
                                   .Caption = "&Close", _
                                   .Height = 29, _
                             .DefaultTabStop = False}
    ' Save and delete are both flagged as data actions and placed in the "Depots" group; the
    ' cancel button is the only one of the three with an explicit Name.
    MainSaveButton = New Button() With { _
                                        .IsDataAction = True, _
                                        .Caption = "&Save", _
                                        .Height = 29, _
                                    .DefaultTabStop = False}

    With MainSaveButton.ControlPermissions
      .SecurityGroup = "Depots"
    End With

    MainDeleteButton = New Button() With { _
                                        .IsDataAction = True, _
                                        .Caption = "&Delete", _
                                        .Height = 29, _
                                    .DefaultTabStop = False}

    With MainDeleteButton.ControlPermissions
      .SecurityGroup = "Depots"
    End With

    ' Address and contact details share the same settings: multi-line, up to 500 characters, and a
    ' starting height of 23.
    AddressTextTextBox = New NonMaskedTextBox() With { _
          .Name = "AddressTextTextBox", _
          .MaxLength = 500, _
          .IsMultiLine = True, _
                        .Height = 23}

    With AddressTextTextBox.ControlPermissions
      .SecurityGroup = "Depots"
      .DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Insert
    End With

    AddressTextTextBox_Label = New Label With {.Caption = "Address Details:"}
    With AddressTextTextBox_Label.ControlPermissions
      .SecurityGroup = "Depots"
    End With

    ContactTextTextBox = New NonMaskedTextBox() With { _
          .Name = "ContactTextTextBox", _
          .MaxLength = 500, _
          .IsMultiLine = True, _
                        .Height = 23}

    With ContactTextTextBox.ControlPermissions
      .SecurityGroup = "Depots"
      .DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Insert
    End With

    ContactTextTextBox_Label = New Label With {.Caption = "Contact Details:"}
    With ContactTextTextBox_Label.ControlPermissions
      .SecurityGroup = "Depots"
    End With

    ' The department code is capped at 10 characters and is single-line, unlike the two detail
    ' boxes above.
    DepartmentCodeTextBox = New NonMaskedTextBox() With { _
          .Name = "DepartmentCodeTextBox", _
          .MaxLength = 10, _
                        .Height = 23}

    With DepartmentCodeTextBox.ControlPermissions
      .SecurityGroup = "Depots"
      .DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Insert
    End With

    DepartmentCodeTextBox_Label = New Label With {.Caption = "Department Code:"}
    With DepartmentCodeTextBox_Label.ControlPermissions
      .SecurityGroup = "Depots"
    End With

    IsActiveCheckBox = New CheckBox() With { _
          .Name = "IsActiveCheckBox", _
                        .Height = 23}

    With IsActiveCheckBox.ControlPermissions
      .SecurityGroup = "Depots"
      .DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Insert
    End With

    IsActiveCheckBox_Label = New Label With {.Caption = "Active?:"}
    With IsActiveCheckBox_Label.ControlPermissions
      .SecurityGroup = "Depots"
    End With

    ' The depot name is required and capped at 50 characters; its label caption ends in "*",
    ' matching the IsRequired flag, and the depot type combo follows the same pattern.
    LocationNameTextBox = New NonMaskedTextBox() With { _
          .Name = "LocationNameTextBox", _
          .IsRequired = True, _
          .MaxLength = 50, _
                        .Height = 23}

    With LocationNameTextBox.ControlPermissions
      .SecurityGroup = "Depots"
      .DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Insert
    End With

    LocationNameTextBox_Label = New Label With {.Caption = "Depot Name: *"}
    With LocationNameTextBox_Label.ControlPermissions
      .SecurityGroup = "Depots"
    End With

    LocationTypeIDComboBox = New ComboBox() With { _
          .Name = "LocationTypeIDComboBox", _
          .IsRequired = True, _
                        .Height = 23}

    With LocationTypeIDComboBox.ControlPermissions
      .SecurityGroup = "Depots"
      .DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Insert
    End With

    LocationTypeIDComboBox_Label = New Label With {.Caption = "Depot Type: *"}
    With LocationTypeIDComboBox_Label.ControlPermissions
      .SecurityGroup = "Depots"
    End With

    ' The sender combo and the default stock location combo are not marked required, and their
    ' label captions carry no "*".
    RemoteServerIDComboBox = New ComboBox() With { _
          .Name = "RemoteServerIDComboBox", _
                        .Height = 23}

    With RemoteServerIDComboBox.ControlPermissions
      .SecurityGroup = "Depots"
      .DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Insert
    End With

    RemoteServerIDComboBox_Label = New Label With {.Caption = "Sender:"}
    With RemoteServerIDComboBox_Label.ControlPermissions
      .SecurityGroup = "Depots"
    End With

    ' The ">>" button is a data action in the "Depots" group but, like the other buttons, gets no
    ' design permission type.
    SupplierIDSelector_Button = New Button() With { _
          .Caption = ">>", _
          .IsDataAction = True}
    With SupplierIDSelector_Button.ControlPermissions
      .SecurityGroup = "Depots"
    End With

    ' This is the only input given the Update design permission type instead of Insert, and it is
    ' set up with no height or length limit.
    SupplierIDSelector = New NonMaskedTextBox() With {.Name = "SupplierIDSelector"}
    With SupplierIDSelector.ControlPermissions
      .SecurityGroup = "Depots"
      .DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Update
    End With

    SupplierIDSelector_Label = New Label With {.Caption = "Supplier:"}
    With SupplierIDSelector_Label.ControlPermissions
      .SecurityGroup = "Depots"
    End With

    ' Not marked required, so the form can be filled in without a default stock location.
    DefaultStockLocationIDComboBox = New ComboBox() With { _
          .Name = "DefaultStockLocationIDComboBox", _
                        .Height = 23}

    With DefaultStockLocationIDComboBox.ControlPermissions
      .SecurityGroup = "Depots"
      .DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Insert
    End With

    DefaultStockLocationIDComboBox_Label = New Label With {.Caption = "Default Stock Location:"}
    With DefaultStockLocationIDComboBox_Label.ControlPermissions
      .SecurityGroup = "Depots"
    End With

  End Sub

End Class
End Namespace
