Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces

Namespace ErrorLog.Editor
''' <summary>
''' The controls of the read-only error log dialog: one text box per logged value and Close.
''' </summary>
Public Class Fields
  Implements IFields

  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' Each control is built once, when Configuration.Initialise first creates Fields. Every value
  ''' text box gets security group System and design permission ReadOnly, which
  ''' ApplyInitialPermissions later applies together with the labels.
  ''' </summary>
  Public Sub New(ByVal configuration As Configuration)
    _cfg = configuration
    ' The title caption is fixed here. The subtitle gets no caption, and HeaderPanelUserInfoLabel
    ' is not created in this class, which fits the dialog's View, since it places only the title
    ' and subtitle.
    HeaderPanelTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Error Log"}
    HeaderPanelSubTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = System.Drawing.Color.Yellow}
    ' The Name must stay CancelButton, because Configuration.IsCancelButtonActive compares the
    ' active control's name to that text. The ampersand marks C in the caption, matching the Alt+C
    ' handling in BusinessLogic.KeyDown.
    MainCancelButton = New Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
    ' Close gets no security group or design permission here, while BusinessLogic clicks it on
    ' Alt+C only when its current permission is Enabled.
    ErrorTypeNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ErrorTypeNameTextBox", .Height = 23}
    ErrorTypeNameTextBox.ControlPermissions.SecurityGroup = "System"
    ErrorTypeNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
    ErrorTypeNameTextBox_Label = New Labels.Label With {.Caption = "Error Type:"}
    ErrorNoTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ErrorNoTextBox", .Height = 23}
    ErrorNoTextBox.ControlPermissions.SecurityGroup = "System"
    ErrorNoTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
    ErrorNoTextBox_Label = New Labels.Label With {.Caption = "Error No:"}
    AddedDateTimeTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "AddedDateTimeTextBox", .Height = 23}
    AddedDateTimeTextBox.ControlPermissions.SecurityGroup = "System"
    AddedDateTimeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
    AddedDateTimeTextBox_Label = New Labels.Label With {.Caption = "Date/Time:"}
    EventNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "EventNameTextBox", .Height = 23}
    EventNameTextBox.ControlPermissions.SecurityGroup = "System"
    EventNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
    EventNameTextBox_Label = New Labels.Label With {.Caption = "Event:"}
    UserNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "UserNameTextBox", .Height = 23}
    UserNameTextBox.ControlPermissions.SecurityGroup = "System"
    UserNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
    UserNameTextBox_Label = New Labels.Label With {.Caption = "User Name:"}
    WebUserNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "WebUserNameTextBox", .Height = 23}
    WebUserNameTextBox.ControlPermissions.SecurityGroup = "System"
    WebUserNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
    WebUserNameTextBox_Label = New Labels.Label With {.Caption = "Web User Name:"}
    VersionTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "VersionTextBox", .Height = 23}
    VersionTextBox.ControlPermissions.SecurityGroup = "System"
    VersionTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
    VersionTextBox_Label = New Labels.Label With {.Caption = "Version:"}
    ' This is one of the two multi-line boxes. View gives its row 186 pixels, against 35 for the
    ' single-line rows.
    ErrorTextTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ErrorTextTextBox", .IsMultiLine = True, .Height = 23}
    ErrorTextTextBox.ControlPermissions.SecurityGroup = "System"
    ErrorTextTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
    ErrorTextTextBox_Label = New Labels.Label With {.Caption = "Error:"}
    ' This is the second multi-line box. View gives it a 126-pixel row.
    ParameterTextTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ParameterTextTextBox", .IsMultiLine = True, .Height = 23}
    ParameterTextTextBox.ControlPermissions.SecurityGroup = "System"
    ParameterTextTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
    ParameterTextTextBox_Label = New Labels.Label With {.Caption = "Parameters:"}
  End Sub

  ''' <summary>
  ''' These three properties implement IFields. The dialog's View places only the title and
  ''' subtitle.
  ''' </summary>
  Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel
  Public Property AppScreenID As Integer? = Nothing
  Public Property MainCancelButton As Buttons.Button
  ''' <summary>
  ''' RefreshControls sets this from SpawnParameters on the first load. While it is Nothing,
  ''' LoadScreenData clears the cache and no row is shown.
  ''' </summary>
  Public Property ErrorLogID As Integer? = Nothing
  ''' <summary>
  ''' Each value box has a matching _Label property. View puts the label in a fixed 110-pixel cell
  ''' to the left of its box.
  ''' </summary>
  Public Property ErrorTypeNameTextBox_Label As Labels.Label
  Public Property ErrorTypeNameTextBox As TextBoxes.NonMaskedTextBox
  Public Property ErrorNoTextBox_Label As Labels.Label
  Public Property ErrorNoTextBox As TextBoxes.NonMaskedTextBox
  Public Property AddedDateTimeTextBox_Label As Labels.Label
  Public Property AddedDateTimeTextBox As TextBoxes.NonMaskedTextBox
  Public Property EventNameTextBox_Label As Labels.Label
  Public Property EventNameTextBox As TextBoxes.NonMaskedTextBox
  Public Property UserNameTextBox_Label As Labels.Label
  Public Property UserNameTextBox As TextBoxes.NonMaskedTextBox
  Public Property WebUserNameTextBox_Label As Labels.Label
  Public Property WebUserNameTextBox As TextBoxes.NonMaskedTextBox
  Public Property VersionTextBox_Label As Labels.Label
  Public Property VersionTextBox As TextBoxes.NonMaskedTextBox
  Public Property ErrorTextTextBox_Label As Labels.Label
  Public Property ErrorTextTextBox As TextBoxes.NonMaskedTextBox
  Public Property ParameterTextTextBox_Label As Labels.Label
  Public Property ParameterTextTextBox As TextBoxes.NonMaskedTextBox

End Class
End Namespace
