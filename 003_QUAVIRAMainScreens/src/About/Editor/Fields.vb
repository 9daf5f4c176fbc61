Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Helpers

Namespace About.Editor
''' <summary>
''' Holds the About dialog's values, shown read-only.
''' </summary>
Public Class Fields
    Implements IFields

#Region "Constructor"

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Creates every control of the dialog once. View places these same instances and Controller
    ''' hooks the Close button's Click, so a control replaced after those run is neither laid out
    ''' nor handled.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "About"}
        ' The subtitle shows the application's display name in yellow under the 14-point white
        ' title.
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow, .Caption = QUAVIRA.Common.Helpers.RENNONOR.AppDisplayName}

        ' Named CancelButton and captioned Close. Its height of 29 fits the 40-high button row,
        ' whose cell has 10 of top padding.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close"}
        MainCancelButton.Height = 29

        ApplicationTextBox = NewReadOnlyTextBox("ApplicationTextBox")
        ApplicationTextBox_Label = New Label With {.Caption = "Application:"}

        VersionTextBox = NewReadOnlyTextBox("VersionTextBox")
        VersionTextBox_Label = New Label With {.Caption = "Version:"}

        ServerTextBox = NewReadOnlyTextBox("ServerTextBox")
        ServerTextBox_Label = New Label With {.Caption = "Server:"}

        DatabaseTextBox = NewReadOnlyTextBox("DatabaseTextBox")
        DatabaseTextBox_Label = New Label With {.Caption = "Database:"}

        UserTextBox = NewReadOnlyTextBox("UserTextBox")
        UserTextBox_Label = New Label With {.Caption = "User:"}

    End Sub

    ''' <summary>
    ''' Shared maker of the five value boxes. Each is named, has DefaultTabStop False and gets the
    ''' ReadOnly runtime permission that ApplyInitialPermissions applies.
    ''' </summary>
    Private Shared Function NewReadOnlyTextBox(name As String) As NonMaskedTextBox
        Dim textBox As New NonMaskedTextBox With {.Name = name, .DefaultTabStop = False}
        textBox.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        Return textBox
    End Function

#End Region

#Region "Properties"

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    ''' <summary>
    ''' Required by IFields but never created here, so it stays Nothing; View places no user-info
    ''' label.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' The Click handler, the form's AcceptButton and CancelButton, and InitialControl all point at
    ''' this one button.
    ''' </summary>
    Public Property MainCancelButton As Button

    Public Property ApplicationTextBox_Label As Label

    Public Property ApplicationTextBox As NonMaskedTextBox

    Public Property VersionTextBox_Label As Label

    Public Property VersionTextBox As NonMaskedTextBox

    Public Property ServerTextBox_Label As Label

    Public Property ServerTextBox As NonMaskedTextBox

    Public Property DatabaseTextBox_Label As Label

    Public Property DatabaseTextBox As NonMaskedTextBox

    Public Property UserTextBox_Label As Label

    Public Property UserTextBox As NonMaskedTextBox

#End Region

End Class
End Namespace
