' Builds the bonded stock pick list editor's controls and exposes them, with a few record ids, as
' public properties for other code to place and bind. The constructor creates each control and
' sets its caption, size and permission settings, so it must run before any control property is
' read. Nearly every control is put in the "Investment Stock" security group, which ties it to
' that group's permissions. The nullable ids BondedPickListID, RelatedBondedPickListID and
' ClientID sit beside the controls and stay Nothing until assigned.
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes

Namespace BondedPickList.Editor
	Public Class Fields
		Implements IFields

		''' <summary>
		''' Configuration given to the constructor; it is ReadOnly, so it is set only in New and
		''' kept for the life of the instance.
		''' </summary>
		Private ReadOnly _cfg As Configuration

#Region "Instantiate Controls"
		''' <summary>
		''' HeaderPanelUserInfoLabel is not created here, so it stays Nothing until code outside
		''' this constructor assigns it.
		''' </summary>
		Public Sub New(configuration As Configuration)
			_cfg = configuration

			'Header Panel Title Label
			HeaderPanelTitleLabel = New Label With {
				.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14.0!, False, False),
				.ForeColor = Drawing.Color.White,
				.Caption = "Add Bonded Stock Pick List"
			}

			'Header Panel Sub-Title Label
			HeaderPanelSubTitleLabel = New Label With {
				.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12.0!, False, False),
				.ForeColor = Drawing.Color.Yellow
			}

			MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

			' Save is flagged IsDataAction and given a security group, while Close gets neither,
			' so only Save falls under the "Investment Stock" permissions.
			MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
			MainSaveButton.ControlPermissions.SecurityGroup = "Investment Stock"

			' A required combo box is marked twice: IsRequired on the control and RequiredField as
			' its design permission, matching the asterisk in its label caption.
			BondedPickListTypeIDComboBox = New ComboBox With {.Name = "BondedPickListTypeIDComboBox", .IsRequired = True, .Height = 23}
			BondedPickListTypeIDComboBox.ControlPermissions.SecurityGroup = "Investment Stock"
			BondedPickListTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.RequiredField

			BondedPickListTypeIDComboBox_Label = New Label With {.Caption = "Pick List Type: *"}
			BondedPickListTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Investment Stock"

			' The ">>" button sits beside the client text box, which is read-only by design
			' permission, so the client is picked through this button rather than typed; the
			' chosen id is held apart in ClientID.
			ClientIDSelector_Button = New Button With {.Caption = ">>", .IsDataAction = True}
			ClientIDSelector_Button.ControlPermissions.SecurityGroup = "Investment Stock"

			ClientIDSelector = New NonMaskedTextBox With {.Name = "ClientIDSelector"}
			ClientIDSelector.ControlPermissions.SecurityGroup = "Investment Stock"
			ClientIDSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

			ClientIDSelector_Label = New Label With {.Caption = "Client:"}
			ClientIDSelector_Label.ControlPermissions.SecurityGroup = "Investment Stock"

			FromLocationIDComboBox = New ComboBox With {.Name = "FromLocationIDComboBox", .IsRequired = True, .Height = 23}
			FromLocationIDComboBox.ControlPermissions.SecurityGroup = "Investment Stock"
			FromLocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.RequiredField

			FromLocationIDComboBox_Label = New Label With {.Caption = "From Depot: *"}
			FromLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Investment Stock"

			' Multi-line notes accept up to 250000 characters but start at the same 23-pixel
			' height as the single-line inputs.
			NotesTextBox = New NonMaskedTextBox With {.Name = "NotesTextBox", .MaxLength = 250000, .IsMultiLine = True, .Height = 23}
			NotesTextBox.ControlPermissions.SecurityGroup = "Investment Stock"
			NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.RequiredField

			NotesTextBox_Label = New Label With {.Caption = "Notes:"}
			NotesTextBox_Label.ControlPermissions.SecurityGroup = "Investment Stock"

			' Unlike the From Depot box, To Depot is not IsRequired and its label has no asterisk,
			' though it shares the RequiredField design permission.
			ToLocationIDComboBox = New ComboBox With {.Name = "ToLocationIDComboBox", .Height = 23}
			ToLocationIDComboBox.ControlPermissions.SecurityGroup = "Investment Stock"
			ToLocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.RequiredField

			ToLocationIDComboBox_Label = New Label With {.Caption = "To Depot:"}
			ToLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Investment Stock"

			' Read-only box that shows the related pick list's subtitle text, while the related
			' list's id is kept in RelatedBondedPickListID.
			RelatedBondedPickListSubtitleTextTextBox = New NonMaskedTextBox With {.Name = "RelatedBondedPickListSubtitleTextTextBox", .Height = 23}
			RelatedBondedPickListSubtitleTextTextBox.ControlPermissions.SecurityGroup = "Investment Stock"
			RelatedBondedPickListSubtitleTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

			RelatedBondedPickListSubtitleTextTextBox_Label = New Label With {.Caption = "Related Pick List:"}
			RelatedBondedPickListSubtitleTextTextBox_Label.ControlPermissions.SecurityGroup = "Investment Stock"

		End Sub
#End Region

#Region "Fields List"

		Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
		Public Property AppScreenID As Integer? = 245
		Public Property MainSaveButton As Button
		Public Property MainCancelButton As Button

		''' <summary>
		''' Nullable id of the pick list being edited; it is Nothing until code outside this class
		''' sets it.
		''' </summary>
		Public Property BondedPickListID As Integer? = Nothing
		Public Property RelatedBondedPickListID As Integer? = Nothing


		Public Property BondedPickListTypeIDComboBox_Label As Label
		Public Property BondedPickListTypeIDComboBox As ComboBox

		Public Property ClientIDSelector_Label As Label
		Public Property ClientIDSelector As NonMaskedTextBox
		Public Property ClientIDSelector_Button As Button
		''' <summary>
		''' Client id picked through the selector button, held apart from the text shown in
		''' ClientIDSelector.
		''' </summary>
		Public Property ClientID As Integer?

		Public Property FromLocationIDComboBox_Label As Label
		Public Property FromLocationIDComboBox As ComboBox
		Public Property NotesTextBox_Label As Label
		Public Property NotesTextBox As NonMaskedTextBox
		Public Property ToLocationIDComboBox_Label As Label
		Public Property ToLocationIDComboBox As ComboBox
		Public Property RelatedBondedPickListSubtitleTextTextBox_Label As Label
		Public Property RelatedBondedPickListSubtitleTextTextBox As NonMaskedTextBox
#End Region

	End Class
End Namespace
