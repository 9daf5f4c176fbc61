' Creates every control the dialog uses: header labels, save and cancel buttons, and the
' import-progress text box with its label. It puts the save button, the progress box and its label
' in the "Supplier Prices" security group, and gives the progress box a No_Access design
' permission. Configuration.ApplyInitialPermissions later applies these permissions, and the
' Controller attaches click handlers to the two buttons.
Imports QUAVIRA.Main.Screens.ExcelImport_SupplierPrice.Editor

Namespace ExcelImport_SupplierPrice.Editor
Public Class Fields
Implements CloudStreet.WinForms.Interfaces.IFields

    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer?

    Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

    Public Property ImportProgressTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ImportProgressTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox


    Public Sub New(configuration As Configuration)
        MyBase.New()

        AppScreenID = 3968
        _cfg = configuration


        ' Header labels implement IFields. The title is white at size 14, and the subtitle is
        ' yellow at size 12 with no caption set here.
        HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Import Supplier Prices"}

        HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
            .ForeColor = System.Drawing.Color.Yellow}


        ' The Name "CancelButton" is what Configuration.IsCancelButtonActive compares against, so
        ' renaming it breaks that check.
        MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False}

        ' The "&Save" caption lasts only until ShowScreen sets it to "Select File".
        MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False}

        ' The cancel button is given no security group, so only save is governed by the "Supplier
        ' Prices" permissions.
        MainSaveButton.ControlPermissions.SecurityGroup = "Supplier Prices"


        ImportProgressTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "ImportProgressTextBox",
            .Height = 23}

        ImportProgressTextBox.ControlPermissions.SecurityGroup = "Supplier Prices"
        ' Only the progress box gets an explicit design permission; its label keeps whatever
        ' default the framework uses.
        ImportProgressTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.No_Access

        ImportProgressTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Price Rows Imported:"}

        ImportProgressTextBox_Label.ControlPermissions.SecurityGroup = "Supplier Prices"
    End Sub
End Class
End Namespace
