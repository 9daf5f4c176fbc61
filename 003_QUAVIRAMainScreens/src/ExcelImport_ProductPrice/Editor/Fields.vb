' Builds the dialog's controls with their captions, sizes and permission settings. Configuration
' creates one instance and hands it to the other classes. The cancel button's Name,
' "CancelButton", is what Configuration.IsCancelButtonActive tests. The save button, progress box
' and its label share the "Product Prices" security group, so one group setting governs them.
' Button captions set here are replaced in ShowScreen.
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Structures
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Lookups.LookupBrowser
Imports CloudStreet.WinForms.Forms
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security

Namespace ExcelImport_ProductPrice.Editor
Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer? = 3969


    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

    Public Property ImportProgressTextBox_Label As Label
    Public Property ImportProgressTextBox As NonMaskedTextBox

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Import Product Prices"} 'only dialogs have a separate screen title
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

        ' This Name must stay "CancelButton" for IsCancelButtonActive to recognise the control.
        MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close"}
        MainCancelButton.Height = 29
        MainCancelButton.DefaultTabStop = False

        ' ShowScreen relabels this button "Select File". Its click runs the import rather than a
        ' plain save.
        MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save"}
        MainSaveButton.Height = 29
        MainSaveButton.DefaultTabStop = False
        MainSaveButton.ControlPermissions.SecurityGroup = "Product Prices"

        ImportProgressTextBox = New NonMaskedTextBox() With {.Name = "ImportProgressTextBox"}
        ImportProgressTextBox.Height = 23
        ImportProgressTextBox.ControlPermissions.SecurityGroup = "Product Prices"
        ' The progress box gets a design permission of Visible, while the buttons are given Update
        ' at runtime by PostInitialise_Action.
        ImportProgressTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible

        ImportProgressTextBox_Label = New Label() With {.Caption = "Price Rows Imported:"}
        ImportProgressTextBox_Label.ControlPermissions.SecurityGroup = "Product Prices"
    End Sub
End Class
End Namespace
