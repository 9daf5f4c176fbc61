Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security

Namespace StockTake.Editor
''' <summary>
''' Holds the editor's controls and the StocktakeID being edited; View, DataBinder and BusinessLogic
''' share these through Configuration.Fields.
''' </summary>
Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration

    Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    Property AppScreenID As Integer? = Nothing
    Property MainSaveButton As Button
    Property MainCancelButton As Button

    ''' <summary>
    ''' Nothing for a new stocktake. Main_Save sets it on success and RefreshControls clears it on a
    ''' first load.
    ''' </summary>
    Property StocktakeID As Integer? = Nothing

    Property LocationIDComboBox_Label As Label
    Property LocationIDComboBox As ComboBox
    Property StockTakeTypeIDComboBox_Label As Label
    Property StockTakeTypeIDComboBox As ComboBox

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Drawing.Color.White, .Caption = "Add Stocktake"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Drawing.Color.Yellow}

        ' The name "CancelButton" is what Configuration.IsCancelButtonActive checks. The
        ' ampersands make C and S the mnemonic letters, matching the Alt+C and Alt+S shortcuts in
        ' BusinessLogic.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        ' The save button, both combo boxes and their labels all use the "Stock Control" security
        ' group.
        MainSaveButton.ControlPermissions.SecurityGroup = "Stock Control"

        ' IsRequired matches Main_IsValid, which keeps Save disabled until both combo boxes have a
        ' value; the "*" in each label caption marks the same requirement.
        LocationIDComboBox = New ComboBox With {.Name = "LocationIDComboBox", .IsRequired = True, .Height = 23}
        LocationIDComboBox.ControlPermissions.SecurityGroup = "Stock Control"
        ' Only the two combo boxes are given an Enabled design permission here.
        LocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        LocationIDComboBox_Label = New Label With {.Caption = "Depot: *"}
        LocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

        StockTakeTypeIDComboBox = New ComboBox With {.Name = "StockTakeTypeIDComboBox", .IsRequired = True, .Height = 23}
        StockTakeTypeIDComboBox.ControlPermissions.SecurityGroup = "Stock Control"
        StockTakeTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        StockTakeTypeIDComboBox_Label = New Label With {.Caption = "Stocktake Type: *"}
        StockTakeTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
    End Sub

End Class
End Namespace
