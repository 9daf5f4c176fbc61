' Builds and holds the producer editor's controls and its current ProducerID, which DataBinder
' reads and writes during load, save and delete. The constructor creates every header label,
' button and input control that it sets up, giving each its caption, size and security settings.
' The three input controls carry the active flag, notes and name that are passed to the data layer
' on save.
Option Explicit On
Option Strict On

Imports QUAVIRA.Common.DAL
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces

Namespace Producer.Editor
Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration

#Region "Fields - Standard"

    Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer? = 4089

    Public Property MainSaveButton As Buttons.Button
    Public Property MainCancelButton As Buttons.Button
    Public Property MainDeleteButton As Buttons.Button

#End Region

    'Custom Fields
    Public Property ProducerID As Integer? = Nothing

#Region "Fields - Screen Specific"

    Public Property IsActiveCheckBox_Label As Labels.Label
    Public Property IsActiveCheckBox As CheckBoxes.CheckBox
    Public Property NotesTextBox_Label As Labels.Label
    Public Property NotesTextBox As TextBoxes.NonMaskedTextBox
    Public Property ProducerNameTextBox_Label As Labels.Label
    Public Property ProducerNameTextBox As TextBoxes.NonMaskedTextBox

#End Region

#Region "New"

    ''' <summary>
    ''' Keeps the configuration and creates the controls in a fixed order: header labels, the action
    ''' buttons, then each input control followed by its label.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration

#Region "New - Standard Fields Initialization"

        ' The title has a fixed caption, while the subtitle gets only its font and colour here.
        Me.HeaderPanelTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Producer"}
        Me.HeaderPanelSubTitleLabel = New Labels.Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = System.Drawing.Color.Yellow}
        ' Close is not marked as a data action and has no security group. Save and Delete are data
        ' actions tied to the "Producers" group.
        Me.MainCancelButton = New Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        Me.MainSaveButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "Producers"
        Me.MainDeleteButton = New Buttons.Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
        Me.MainDeleteButton.ControlPermissions.SecurityGroup = "Producers"
#End Region

#Region "New - Custom Fields Initialization"

#End Region

#Region "New - Screen Specific Fields Initialization"

        ' Each input control gets the "Producers" group and a Require design permission type,
        ' while its label gets only the group.
        Me.IsActiveCheckBox = New CheckBoxes.CheckBox With {
    .Name = "IsActiveCheckBox",
    .Height = 23
}
        Me.IsActiveCheckBox.ControlPermissions.SecurityGroup = "Producers"
        Me.IsActiveCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Require
        Me.IsActiveCheckBox_Label = New Labels.Label With {.Caption = "Active?:"}
        Me.IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Producers"
        ' Notes accept up to 250000 characters across multiple lines.
        Me.NotesTextBox = New TextBoxes.NonMaskedTextBox With {
    .Name = "NotesTextBox",
    .MaxLength = 250000,
    .IsMultiLine = True,
    .Height = 23
}
        Me.NotesTextBox.ControlPermissions.SecurityGroup = "Producers"
        Me.NotesTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Require
        Me.NotesTextBox_Label = New Labels.Label With {.Caption = "Producer Note:"}
        Me.NotesTextBox_Label.ControlPermissions.SecurityGroup = "Producers"
        ' The name is required and limited to 50 characters; the asterisk in its label caption
        ' matches the IsRequired setting.
        Me.ProducerNameTextBox = New TextBoxes.NonMaskedTextBox With {
    .Name = "ProducerNameTextBox",
    .IsRequired = True,
    .MaxLength = 50,
    .Height = 23
}
        Me.ProducerNameTextBox.ControlPermissions.SecurityGroup = "Producers"
        Me.ProducerNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Require
        Me.ProducerNameTextBox_Label = New Labels.Label With {.Caption = "Producer Name: *"}
        Me.ProducerNameTextBox_Label.ControlPermissions.SecurityGroup = "Producers"
#End Region

    End Sub

#End Region

End Class
End Namespace
