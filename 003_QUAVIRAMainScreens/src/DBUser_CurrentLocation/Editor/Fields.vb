' Builds the controls for an editor screen that shows a user's name and lets the user pick a
' current sale depot from a combo box. The constructor creates the header labels, Close and Save
' buttons, and each field with its caption label, and it assigns security group "Universal Full
' Access" to every field, every caption label and the Save button. Public properties expose these
' controls, together with the record key, a display name and a screen ID, to whatever hosts the
' editor.
Imports QUAVIRA.Main.Screens.DBUser_CurrentLocation

Namespace DBUser_CurrentLocation.Editor

    Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The configuration is only stored. Every control except HeaderPanelUserInfoLabel is
        ''' created here, so that label stays Nothing until something else assigns it.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration
            HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Change Current Sale Depot"}
            ' The subtitle label is created without a caption, so its text must be assigned
            ' elsewhere before it shows anything.
            HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

            ' Only the Close button is given a Name, and it gets no security group.
            MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            ' IsDataAction marks Save, unlike Close, as the button that acts on the record's data.
            MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Universal Full Access"

            CurrentLocationIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "CurrentLocationIDComboBox", .Height = 23}
            CurrentLocationIDComboBox.ControlPermissions.SecurityGroup = "Universal Full Access"
            ' This is the only field given the Edit design permission type. Within the same
            ' security group, the username box gets View instead.
            CurrentLocationIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
            CurrentLocationIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Current Sale Depot:"}
            CurrentLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

            UserNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "UserNameTextBox", .Height = 23}
            UserNameTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
            UserNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.View
            UserNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Username:"}
            UserNameTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"
        End Sub

#Region " Header Fields "

        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Each new instance starts with this screen ID. Other properties hold no value until
        ''' assigned.
        ''' </summary>
        Public Property AppScreenID As Integer? = 425
        Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

#End Region

        ''' <summary>
        ''' The record key is nullable and stays Nothing until set.
        ''' </summary>
        Public Property DBUserID As Integer?
        Public Property DisplayName As String = Nothing


        Public Property CurrentLocationIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property CurrentLocationIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property UserNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property UserNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    End Class

End Namespace
