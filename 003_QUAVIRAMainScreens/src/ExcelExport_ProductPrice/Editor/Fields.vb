' Builds the controls and the state for the product-price export screen. The constructor creates
' the header labels, the Close and Save buttons and the export progress box with their captions,
' fonts and heights. It puts the Save button and both progress controls in the "Product Prices"
' security group. The Main_ filter properties hold the main tab filter state: DataBinder clears
' them before initialisation and fills them from SpawnParameters. These Fields are shared through
' Configuration.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers.StyleHelper
Imports CloudStreet.WinForms.Security
Imports Label = CloudStreet.WinForms.Controls.Labels.Label
Imports Button = CloudStreet.WinForms.Controls.Buttons.Button

Namespace ExcelExport_ProductPrice.Editor
Public Class Fields
	Implements Interfaces.IFields

	Private ReadOnly _cfg As Configuration

	Public Sub New(configuration As Configuration)
		_cfg = configuration

		HeaderPanelTitleLabel = New Label With {
		  .Font = GetFont(14.0F, False, False),
		  .ForeColor = Color.White,
		  .Caption = "Export Product Prices"}

		HeaderPanelSubTitleLabel = New Label With {
		  .Font = GetFont(12.0F, False, False),
		  .ForeColor = Color.Yellow}

		MainCancelButton = New Button With {
		  .Name = "CancelButton",
		  .Caption = "&Close",
		  .Height = 29,
		  .DefaultTabStop = False}

		' Only Save is marked as a data action; Close is not, so the two buttons differ only in
		' this flag and in the security group.
		MainSaveButton = New Button With {
		  .IsDataAction = True,
		  .Caption = "&Save",
		  .Height = 29,
		  .DefaultTabStop = False}
		MainSaveButton.ControlPermissions.SecurityGroup =
			"Product Prices"

		ExportProgressTextBox = New NonMaskedTextBox With {
		  .Name = "ExportProgressTextBox",
		  .Height = 23}
		' The progress box and its label share the Save button's security group, so the same
		' permission setup governs the export controls and saving.
		ExportProgressTextBox.ControlPermissions.SecurityGroup =
			"Product Prices"
		' Design-time ReadOnly makes the box display-only; it shows the count of price rows
		' exported rather than taking input.
		ExportProgressTextBox.ControlPermissions.DesignPermissionType =
			PermissionType.ReadOnly
		ExportProgressTextBox_Label = New Label With {
		  .Caption = "Price Rows Exported:"
		}
		ExportProgressTextBox_Label.ControlPermissions.SecurityGroup =
			"Product Prices"
	End Sub

#Region " Header Panel "

	Public Property HeaderPanelTitleLabel As Label _
		Implements Interfaces.IFields.HeaderPanelTitleLabel

	Public Property HeaderPanelSubTitleLabel As Label _
		Implements Interfaces.IFields.HeaderPanelSubTitleLabel

	''' <summary>
	''' The constructor never creates this label, unlike the title and subtitle, so it stays Nothing
	''' until something assigns it.
	''' </summary>
	Public Property HeaderPanelUserInfoLabel As Label _
		Implements Interfaces.IFields.HeaderPanelUserInfoLabel

	Public Property AppScreenID As Integer? = 3967 _


#End Region

#Region " Footer Panels "

	Public Property MainSaveButton As Button
	Public Property MainCancelButton As Button

#End Region

#Region " Tab MAIN "

	''' <summary>
	''' Nullable ID filters are Nothing until DataBinder copies a spawn value in. The Boolean flags
	''' below cannot be Nothing, so DataBinder resets them to False instead.
	''' </summary>
	Public Property Main_ClientTypeIDFilter As Integer?
	Public Property Main_DBSearchTextFilter As String
	Public Property Main_IsBiodynamicFilter As Boolean
	Public Property Main_IsOrganicFilter As Boolean
	Public Property Main_IsSparklingFilter As Boolean
	Public Property Main_ProducerIDFilter As Integer?
	Public Property Main_ProductCategoryIDFilter As Integer?
	Public Property Main_ProductSubCategoryIDFilter As Integer?
	Public Property Main_ProductIDFilter As Integer?
	Public Property Main_ProductTypeIDFilter As Integer?
	Public Property Main_StockTypeIDFilter As Integer?
	Public Property Main_SupplierIDFilter As Integer?
	Public Property Main_IsFineWineFilter As Boolean

	Public Property ExportProgressTextBox_Label As Label
	Public Property ExportProgressTextBox As NonMaskedTextBox

#End Region

End Class
End Namespace
