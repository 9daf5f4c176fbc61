Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Helpers

Namespace Login_TwoFactor.Editor
''' <summary>
''' Holds the second-factor choice; MainForm reads TwoFactorTypeIDComboBox.SelectedValue.
''' </summary>
Public Class Fields
    Implements IFields

#Region "Constructor"

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Builds every control at construction for View, DataBinder and BusinessLogic to reach through
    ''' Configuration.Fields. HeaderPanelUserInfoLabel is not created and stays Nothing.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Two Factor Authentication"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow, .Caption = "How would you like to verify your login?"}

        ' Both buttons are 29 high, which together with the 10 top padding of their cells in View
        ' fits the 40-high button row.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close"}
        MainCancelButton.Height = 29
        MainCancelButton.DefaultTabStop = False

        MainSaveButton = New Button With {.Caption = "OK"}
        MainSaveButton.Height = 29
        MainSaveButton.DefaultTabStop = False

        ' The list and its preselected value come from DataBinder.RefreshControls. Autocomplete is
        ' off, and IsRequired matches the asterisk in the label.
        TwoFactorTypeIDComboBox = New ComboBox With {.IsRequired = True, .Name = "TwoFactorTypeIDComboBox", .IsAutoComplete = False}
        TwoFactorTypeIDComboBox_Label = New Label With {.Caption = "Verify by: *"}

    End Sub

#End Region

#Region "Properties"

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    Public Property MainSaveButton As Button

    Public Property MainCancelButton As Button

    Public Property TwoFactorTypeIDComboBox_Label As Label

    ''' <summary>
    ''' SelectedValue is taken from the Int32 TWOFACTORTYPEID column that DataBinder builds.
    ''' </summary>
    Public Property TwoFactorTypeIDComboBox As ComboBox

#End Region

End Class
End Namespace
