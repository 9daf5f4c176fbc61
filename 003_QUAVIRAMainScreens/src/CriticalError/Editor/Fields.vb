Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Helpers

Namespace CriticalError.Editor
''' <summary>
''' Holds the error report's notes; MainForm reads NotesTextBox.Value into the report it e-mails.
''' </summary>
Public Class Fields
    Implements IFields

#Region "Constructor"

    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title and subtitle go into the two 32-high rows of View's header, and the subtitle
        ' shows the application display name.
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Critical Error"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow, .Caption = QUAVIRA.Common.Helpers.RENNONOR.AppDisplayName}

        ' The 29-high button fits the 40-high button row in View, which gives it 10 top padding:
        ' 40 - 10 = 30.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close"}
        MainCancelButton.Height = 29
        ' DefaultTabStop is False on both buttons.
        MainCancelButton.DefaultTabStop = False

        ' Controller wires this button's Click to BusinessLogic.MainSaveButton_Click and the Close
        ' button's Click to CancelButton_Click.
        MainSaveButton = New Button With {.Caption = "&Send"}
        MainSaveButton.Height = 29
        MainSaveButton.DefaultTabStop = False

        ' AutoSize is off, so the label keeps the size of the 60-high row View gives it, with the
        ' text anchored top-left.
        MessageLabel = New Label With {.AutoSize = False, .TextAlignment = ContentAlignment.TopLeft,
            .Caption = $"{QUAVIRA.Common.Helpers.RENNONOR.AppDisplayName} has met an unexpected error and will restart. Click 'Send' to send an error report, with what you were doing, or 'Close' to restart without one."}

        ' The height of 94 fills View's 100-high row less its 6 bottom padding: 100 - 6 = 94.
        NotesTextBox = New NonMaskedTextBox With {.Name = "NotesTextBox", .IsMultiLine = True, .Height = 94}
        NotesTextBox_Label = New Label With {.Caption = "What were you doing when the error occurred?"}

    End Sub

#End Region

#Region "Properties"

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    ''' <summary>
    ''' The constructor never assigns this label, so it stays Nothing, and View does not place it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    Public Property MainSaveButton As Button

    Public Property MainCancelButton As Button

    Public Property MessageLabel As Label

    Public Property NotesTextBox_Label As Label

    Public Property NotesTextBox As NonMaskedTextBox

#End Region

End Class
End Namespace
