' Holds the controls and values that the client statement notes editor binds to. The constructor
' builds the header labels, the Save and Close buttons, and the multi-line notes text box with its
' label. The plain nullable values stay Nothing until DataBinder.RefreshControls fills them,
' either from the cached statement or from the spawn parameters.
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers

Namespace ClientStatement_Process.Editor
Public Class Fields
	Implements CloudStreet.WinForms.Interfaces.IFields

#Region "Start..."
Private ReadOnly _cfg As Configuration

Public Sub New(configuration As Configuration)
	MyBase.New
	_cfg = configuration
	'...header
	_HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Client Statement Notes"}
	_HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = System.Drawing.Color.Yellow}
	'...defaults
	_MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
	_MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
	' The save button, notes text box and notes label share the Sales security group; only the
	' text box also gets a Hidden design permission type.
	_MainSaveButton.ControlPermissions.SecurityGroup = "Sales"
	_NotesTextBox = New NonMaskedTextBox With {.Name = "NotesTextBox", .Height = 23, .IsMultiLine = True}
	_NotesTextBox.ControlPermissions.SecurityGroup = "Sales"
	_NotesTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
	_NotesTextBox_Label = New Label() With {.Caption = "Notes:"}
	_NotesTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
End Sub
#End Region

#Region "Header..."
Public Property HeaderPanelTitleLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
Public Property HeaderPanelSubTitleLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
Public Property HeaderPanelUserInfoLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
#End Region

Public Property AppScreenID As Integer? = 2632

#Region "Main..."
Public Property MainSaveButton As Button
Public Property MainCancelButton As Button
#End Region

Public Property AccountManagerUID As Integer? = Nothing
Public Property ClientID As Integer? = Nothing
''' <summary>
''' When this has a value, DataBinder.RefreshControls reads the other statement values from the
''' cache instead of from the spawn parameters.
''' </summary>
Public Property ClientStatementID As Integer? = Nothing
Public Property ClientTypeID As Integer? = Nothing
Public Property DirectDebitScheduleTypeID As Integer? = Nothing
Public Property HasPositiveStatementBalance As Boolean? = Nothing
Public Property IsNotWWAgency As Boolean? = Nothing
Public Property IsWWAgency As Boolean? = Nothing
Public Property LastSaleLocationID As Integer? = Nothing
''' <summary>
''' Filled only from the spawn parameters, never from the cache.
''' </summary>
Public Property DBSearchText As String = Nothing
Public Property FromDate As Date? = Nothing
Public Property ToDate As Date? = Nothing

Public Property NotesTextBox_Label As Label
Public Property NotesTextBox As NonMaskedTextBox

End Class
End Namespace
