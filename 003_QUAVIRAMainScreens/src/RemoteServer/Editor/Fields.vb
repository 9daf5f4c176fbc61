Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security

Namespace RemoteServer.Editor
''' <summary>
''' Controls of the remote server editor: the server type, the name the administrators know it by,
''' the address and port, the sign-in and, for mail servers, the sender's display name and
''' signature.
''' </summary>
Public Class Fields
    Implements IFields

#Region "Constructor"

    ''' <summary>
    ''' Stored for the life of the object; the constructor does not read it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Creates every control up front so Controller, DataBinder and View can reference them as soon
    ''' as construction ends. Controller must be built after this, because it attaches handlers to
    ''' these exact instances.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title caption is fixed. The subtitle caption is set later by
        ' DataBinder.RefreshControls.
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Remote Server"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}

        ' Named "CancelButton", the same string that the list screen's IsCancelButtonActive
        ' compares with the active control's name.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        ' Marked as a data action and limited to the "System" security group, like the editable
        ' controls below.
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "System"

        ' Required controls carry a trailing "*" in their label caption. IsRequired and the
        ' caption are set separately, so change both together.
        ServerTypeIDComboBox = New ComboBox With {.Name = "ServerTypeIDComboBox", .IsRequired = True, .Height = 23}
        ServerTypeIDComboBox_Label = New Label With {.Caption = "Server Type: *"}
        AdminNameTextBox = New NonMaskedTextBox With {.Name = "AdminNameTextBox", .IsRequired = True, .MaxLength = 100}
        AdminNameTextBox_Label = New Label With {.Caption = "Name: *"}
        ServerNameTextBox = New NonMaskedTextBox With {.Name = "ServerNameTextBox", .IsRequired = True, .MaxLength = 255}
        ServerNameTextBox_Label = New Label With {.Caption = "Server: *"}
        ' Accepts integers from 0 to 65535, the full TCP/UDP port range, formatted with no
        ' decimals by "d0".
        PortTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "PortTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 65535, .FormatString = "d0", .Height = 23}
        PortTextBox_Label = New Label With {.Caption = "Port: *"}
        IsSecureCheckBox = New CheckBox With {.Name = "IsSecureCheckBox", .Height = 23}
        IsSecureCheckBox_Label = New Label With {.Caption = "Secure (SSL):"}
        UserNameTextBox = New NonMaskedTextBox With {.Name = "UserNameTextBox", .IsRequired = True, .MaxLength = 255}
        UserNameTextBox_Label = New Label With {.Caption = "User Name: *"}
        ' Password and display name are optional, unlike the user name.
        LoginPasswordTextBox = New NonMaskedTextBox With {.Name = "LoginPasswordTextBox", .MaxLength = 255}
        LoginPasswordTextBox_Label = New Label With {.Caption = "Password:"}
        DisplayNameTextBox = New NonMaskedTextBox With {.Name = "DisplayNameTextBox", .MaxLength = 255}
        DisplayNameTextBox_Label = New Label With {.Caption = "Display Name:"}
        ' No MaxLength is set on the signature box, unlike the other text boxes.
        EmailSignatureTextBox = New NonMaskedTextBox With {.Name = "EmailSignatureTextBox"}
        EmailSignatureTextBox_Label = New Label With {.Caption = "E-mail Signature:"}

        ' Gives the nine editable controls the same security group and edit permission. A new
        ' editable control must be added to this array to receive them; the labels and buttons are
        ' not in it.
        For Each ctl As CloudStreet.WinForms.Controls.Base.BaseControl In New CloudStreet.WinForms.Controls.Base.BaseControl() {
                ServerTypeIDComboBox, AdminNameTextBox, ServerNameTextBox, PortTextBox, IsSecureCheckBox, UserNameTextBox,
                LoginPasswordTextBox, DisplayNameTextBox, EmailSignatureTextBox}
            ctl.ControlPermissions.SecurityGroup = "System"
            ctl.ControlPermissions.DesignPermissionType = PermissionType.Edit
        Next
    End Sub

#End Region

#Region "Properties"

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' Not assigned in this constructor.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

    ''' <summary>
    ''' Nothing means a new server is being added. DataBinder fills it from the spawn parameters on
    ''' the first refresh, and from the saved row's ID after a successful save.
    ''' </summary>
    Public Property RemoteServerID As Integer? = Nothing

    Public Property ServerTypeIDComboBox_Label As Label
    Public Property ServerTypeIDComboBox As ComboBox
    Public Property AdminNameTextBox_Label As Label
    Public Property AdminNameTextBox As NonMaskedTextBox
    Public Property ServerNameTextBox_Label As Label
    Public Property ServerNameTextBox As NonMaskedTextBox
    Public Property PortTextBox_Label As Label
    Public Property PortTextBox As MaskedNumericTextBox(Of Integer)
    Public Property IsSecureCheckBox_Label As Label
    Public Property IsSecureCheckBox As CheckBox
    Public Property UserNameTextBox_Label As Label
    Public Property UserNameTextBox As NonMaskedTextBox
    Public Property LoginPasswordTextBox_Label As Label
    Public Property LoginPasswordTextBox As NonMaskedTextBox
    Public Property DisplayNameTextBox_Label As Label
    Public Property DisplayNameTextBox As NonMaskedTextBox
    Public Property EmailSignatureTextBox_Label As Label
    Public Property EmailSignatureTextBox As NonMaskedTextBox

#End Region

End Class
End Namespace
