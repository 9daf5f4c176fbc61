' Creates and holds the controls of the client statement editor: header title and subtitle labels,
' Close and Save buttons, and the client selector label, text box and ">>" button. The constructor
' builds each control and sets its caption, font, height and security group, and View places the
' same instances by reading them through the configuration's Fields. HeaderPanelUserInfoLabel is
' not created here, so it stays Nothing unless something else assigns it. ClientStatementID and
' ClientID are nullable values kept next to the controls.
Imports CloudStreet.WinForms.Layout.Views
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Separators
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.Base

Namespace ClientStatement.Editor
Public Class Fields
    Implements IFields

#Region "Constructor"

    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title caption is fixed here, while the subtitle label gets no caption and only a
        ' yellow colour, so its text must be set later.
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Generate Client Statement"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}

        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close"}
        ' View puts these buttons in a 40-pixel row with 10 pixels of top padding, which leaves 30
        ' pixels for this 29-pixel height.
        MainCancelButton.Height = 29
        MainCancelButton.DefaultTabStop = False

        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save"}
        MainSaveButton.Height = 29
        MainSaveButton.DefaultTabStop = False

        ' The Save button, the selector button, the text box and its label all get the "Sales"
        ' security group; the Close button gets none.
        MainSaveButton.ControlPermissions.SecurityGroup = "Sales"

        ClientIDSelector_Button = New Button With {.Caption = ">>"}
        ClientIDSelector_Button.IsDataAction = True

        ClientIDSelector_Button.ControlPermissions.SecurityGroup = "Sales"

        ' IsRequired pairs with the asterisk in the label caption "Client: *".
        ClientIDSelector = New NonMaskedTextBox With {.IsRequired = True, .Name = "ClientIDSelector"}
        ClientIDSelector.ControlPermissions.SecurityGroup = "Sales"
        ' Only the text box gets a design permission type, Hidden; the other selector controls
        ' keep only the security group.
        ClientIDSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden

        ClientIDSelector_Label = New Label With {.Caption = "Client: *"}
        ClientIDSelector_Label.ControlPermissions.SecurityGroup = "Sales"


    End Sub

#End Region


#Region "Properties"

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    Public Property AppScreenID As Integer? = 296

    Public Property MainSaveButton As Button

    Public Property MainCancelButton As Button

    Public Property ClientStatementID As Integer? = Nothing

    Public Property ClientIDSelector_Label As Label

    Public Property ClientIDSelector As NonMaskedTextBox

    Public Property ClientIDSelector_Button As Button

    Public Property ClientID As Integer?

#End Region

End Class
End Namespace
