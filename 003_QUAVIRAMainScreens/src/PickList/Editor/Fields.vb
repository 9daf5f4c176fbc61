' Creates and holds the controls of the pick list editor screen, plus the PickListID and
' StockTypeID values that DataBinder reads and writes. The constructor builds the header labels,
' the Close and Save buttons, two required depot combo boxes, a multi-line notes box and a
' suggestion checkbox, each input paired with a caption label. The Save button, the inputs and
' their labels are placed in the "Stock Control" security group, and the four input controls also
' get an Admin design permission type. The same instance is reached through the Configuration, so
' the values held here are the ones DataBinder binds and saves.
Namespace PickList.Editor
    Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields

        Private ReadOnly _cfg As Main.Screens.PickList.Editor.Configuration

        ''' <summary>For inserts/updates to Control Security, be sure to update ID etc on the AppScreen table in the DB</summary>
        Public Property AppScreenID As Integer? = 229

        ''' <summary>
        ''' Only the configuration is kept. All controls are created eagerly here, so every control
        ''' property except HeaderPanelUserInfoLabel is set after construction.
        ''' </summary>
        Public Sub New(configuration As Main.Screens.PickList.Editor.Configuration)
            MyBase.New
            Me._cfg = configuration
            ' The title caption is fixed to "Add Pick List", and the subtitle is created without a
            ' caption.
            Me.HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Add Pick List"}
            Me.HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The Close button is built here without a security group. Both buttons are 29 high
            ' and have DefaultTabStop turned off.
            Dim newCtrl_MainCancelButton As New CloudStreet.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close"}
            newCtrl_MainCancelButton.Height = 29
            newCtrl_MainCancelButton.DefaultTabStop = False
            Me.MainCancelButton = newCtrl_MainCancelButton
            ' IsDataAction is set on Save and not on Close, and Save shares the Stock Control
            ' security group with the inputs.
            Dim newCtrl_MainSaveButton As New CloudStreet.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save"}
            newCtrl_MainSaveButton.Height = 29
            newCtrl_MainSaveButton.DefaultTabStop = False
            Me.MainSaveButton = newCtrl_MainSaveButton
            Me.MainSaveButton.ControlPermissions.SecurityGroup = "Stock Control"

            Dim newCtrl_FromLocationIDComboBox As New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "FromLocationIDComboBox"}
            ' IsRequired matches the asterisk in the label caption. DataBinder fills the items
            ' from a location list at refresh time.
            newCtrl_FromLocationIDComboBox.IsRequired = True
            newCtrl_FromLocationIDComboBox.Height = 23
            Me.FromLocationIDComboBox = newCtrl_FromLocationIDComboBox
            Me.FromLocationIDComboBox.ControlPermissions.SecurityGroup = "Stock Control"
            Me.FromLocationIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Admin
            Me.FromLocationIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "From Depot: *"}
            Me.FromLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

            ' Notes accepts up to 250000 characters across multiple lines, though its initial
            ' height matches the single-line controls.
            Dim newCtrl_NotesTextBox As New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "NotesTextBox", .MaxLength = 250000, .IsMultiLine = True}
            newCtrl_NotesTextBox.Height = 23
            Me.NotesTextBox = newCtrl_NotesTextBox
            Me.NotesTextBox.ControlPermissions.SecurityGroup = "Stock Control"
            Me.NotesTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Admin
            Me.NotesTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Notes:"}
            Me.NotesTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

            ' Built the same way as the From combo box and filled by DataBinder from the same kind
            ' of location list.
            Dim newCtrl_ToLocationIDComboBox As New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ToLocationIDComboBox"}
            newCtrl_ToLocationIDComboBox.IsRequired = True
            newCtrl_ToLocationIDComboBox.Height = 23
            Me.ToLocationIDComboBox = newCtrl_ToLocationIDComboBox
            Me.ToLocationIDComboBox.ControlPermissions.SecurityGroup = "Stock Control"
            Me.ToLocationIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Admin
            Me.ToLocationIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "To Depot: *"}
            Me.ToLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

            ' Not required and has no asterisk in its label. DataBinder unchecks it whenever the
            ' configuration is not initialised.
            Dim newCtrl_PopulateWithSuggestionCheckBox As New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox With {.Name = "PopulateWithSuggestionCheckBox"}
            newCtrl_PopulateWithSuggestionCheckBox.Height = 23
            Me.PopulateWithSuggestionCheckBox = newCtrl_PopulateWithSuggestionCheckBox
            Me.PopulateWithSuggestionCheckBox.ControlPermissions.SecurityGroup = "Stock Control"
            Me.PopulateWithSuggestionCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Admin
            Me.PopulateWithSuggestionCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Auto populate with Suggestions?:"}
            Me.PopulateWithSuggestionCheckBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
        End Sub

        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

        ''' <summary>
        ''' Required by IFields but not created by the constructor, so it stays Nothing unless it is
        ''' assigned later.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

        Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button

        Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' Nothing for a new pick list. DataBinder.Main_Save sets it from the save result, and
        ''' RefreshControls uses it to choose between cached values and defaults.
        ''' </summary>
        Public Property PickListID As Integer? = Nothing

        ''' <summary>
        ''' Has no control of its own. It is taken from the cached record for an existing pick list,
        ''' or set to 1 for a new, uninitialised one.
        ''' </summary>
        Public Property StockTypeID As Integer? = Nothing

        Public Property FromLocationIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

        Public Property FromLocationIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox

        Public Property NotesTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label

        Public Property NotesTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property ToLocationIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

        Public Property ToLocationIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox

        Public Property PopulateWithSuggestionCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label

        Public Property PopulateWithSuggestionCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox

    End Class
End Namespace
