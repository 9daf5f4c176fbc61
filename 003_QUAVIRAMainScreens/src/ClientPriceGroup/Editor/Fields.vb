' Builds the controls of the client price group editor: header title and subtitle labels, Close
' and Save buttons, and a required group name text box with its caption label. The constructor
' creates each control and sets its font, caption, size and permission settings. View then reads
' these controls through the configuration's Fields and places them in its layout.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Interfaces

Namespace ClientPriceGroup.Editor
Public Class Fields
    Implements IFields

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    Public Property AppScreenID As Integer? = 282

    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Starts as Nothing and is not set by the constructor.
    ''' </summary>
    Public Property ClientPriceGroupID As Integer? = Nothing

    Public Property ClientPriceGroupNameTextBox_Label As Label
    Public Property ClientPriceGroupNameTextBox As Controls.TextBoxes.NonMaskedTextBox

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Exception Group"
        }


        HeaderPanelSubTitleLabel = New Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        MainCancelButton = New Button With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
        }

        MainSaveButton = New Button With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
        }

        ' The Save button, the name text box and its label all use the same "Product Prices"
        ' security group string.
        MainSaveButton.ControlPermissions.SecurityGroup = "Product Prices"


        ' NameOf keeps the control name in step with the property name if it is renamed. The text
        ' box accepts at most 100 characters.
        ClientPriceGroupNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {
            .Name = NameOf(ClientPriceGroupNameTextBox),
            .IsRequired = True,
            .MaxLength = 100,
            .Height = 23
        }

        ClientPriceGroupNameTextBox.ControlPermissions.SecurityGroup = "Product Prices"
        ' Only the text box also sets a design permission type, here Update.
        ClientPriceGroupNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Update

        ' The asterisk in the caption goes with IsRequired on the text box above.
        ClientPriceGroupNameTextBox_Label = New Label With {
            .Caption = "Group: *"
        }

        ClientPriceGroupNameTextBox_Label.ControlPermissions.SecurityGroup = "Product Prices"
    End Sub

End Class
End Namespace
