Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Helpers

Namespace Login_Full.Editor
''' <summary>
''' Holds the full login's controls: server, database, user name and password.
''' </summary>
Public Class Fields
    Implements IFields

#Region "Constructor"

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Every control is built here, up front. Configuration creates Fields before DataBinder,
    ''' BusinessLogic, Controller and View, all of which reach these controls.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' HeaderPanelUserInfoLabel is not assigned here and stays Nothing. This screen's View
        ' places only the title and subtitle labels.
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Full Login"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow, .Caption = QUAVIRA.Common.Helpers.RENNONOR.AppDisplayName}

        ' Alt+C is also caught in BusinessLogic.KeyDown, which calls CancelButton_Click directly.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close"}
        MainCancelButton.Height = 29
        MainCancelButton.DefaultTabStop = False

        MainSaveButton = New Button With {.Caption = "OK"}
        MainSaveButton.Height = 29
        MainSaveButton.DefaultTabStop = False

        ' All four boxes are marked required and their labels end in "*". Main_IsValid separately
        ' enforces this by testing each Value for Nothing.
        ServerNameTextBox = New NonMaskedTextBox With {.IsRequired = True, .Name = "ServerNameTextBox"}
        ServerNameTextBox_Label = New Label With {.Caption = "Server: *"}

        DatabaseNameTextBox = New NonMaskedTextBox With {.IsRequired = True, .Name = "DatabaseNameTextBox"}
        DatabaseNameTextBox_Label = New Label With {.Caption = "Database: *"}

        UserNameTextBox = New NonMaskedTextBox With {.IsRequired = True, .Name = "UserNameTextBox"}
        UserNameTextBox_Label = New Label With {.Caption = "Username: *"}

        ' IsPassword is set only on this box. DataBinder always starts it empty, so the password
        ' has to be typed on each visit.
        PasswordNameTextBox = New NonMaskedTextBox With {.IsRequired = True, .Name = "PasswordNameTextBox", .IsPassword = True}
        PasswordNameTextBox_Label = New Label With {.Caption = "Password: *"}

    End Sub

#End Region

#Region "Properties"

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    Public Property MainSaveButton As Button

    Public Property MainCancelButton As Button

    Public Property ServerNameTextBox_Label As Label

    Public Property ServerNameTextBox As NonMaskedTextBox

    Public Property DatabaseNameTextBox_Label As Label

    Public Property DatabaseNameTextBox As NonMaskedTextBox

    Public Property UserNameTextBox_Label As Label

    Public Property UserNameTextBox As NonMaskedTextBox

    Public Property PasswordNameTextBox_Label As Label

    Public Property PasswordNameTextBox As NonMaskedTextBox

#End Region

End Class
End Namespace
