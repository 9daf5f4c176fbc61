' Builds the controls and holds the data for a purchase order processing editor screen. Fields
' creates the header labels, the Save and Close buttons, and each input control with its caption
' label, and puts every control it creates that takes permissions into the "Purchases" security
' group. SCREENDATA keeps two cache items shared across the screen and reports whether they are
' still usable. SpawnParameters carries an optional purchase order ID from whoever opens the
' screen and raises a flag once a real ID is supplied.
Imports System.ComponentModel
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.DAL.Framework

Namespace PurchaseOrder_Process.Editor

	Public Class Fields
		Implements CloudStreet.WinForms.Interfaces.IFields

		Private ReadOnly _cfg As Configuration

		Public Property HeaderPanelTitleLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
		Public Property AppScreenID As Integer? = 1052
		Public Property MainSaveButton As Button
		Public Property MainCancelButton As Button

		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration

			' The title is white at size 14, and the subtitle below it is yellow at size 12 and
			' starts with no caption.
			HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Purchase Order Processing"}
			HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

			MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
			' Save is flagged as a data action and, unlike Close, is placed in the "Purchases"
			' security group.
			MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
			MainSaveButton.ControlPermissions.SecurityGroup = "Purchases"

			' The ">>" button is flagged as a data action, like Save, and sits beside the supplier
			' text box that is read-only by design.
			DutyOnlySupplierIDSelector_Button = New Button() With {.Caption = ">>", .IsDataAction = True}
			DutyOnlySupplierIDSelector_Button.ControlPermissions.SecurityGroup = "Purchases"
			DutyOnlySupplierIDSelector = New NonMaskedTextBox() With {.Name = "DutyOnlySupplierIDSelector"}
			DutyOnlySupplierIDSelector.ControlPermissions.SecurityGroup = "Purchases"
			' Display-only fields (duty supplier, email) get a ReadOnly design permission, while
			' the checkboxes and combo box below get ReadWrite, so only those can be edited.
			DutyOnlySupplierIDSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
			DutyOnlySupplierIDSelector_Label = New Label() With {.Caption = "Duty PO Supplier:"}
			DutyOnlySupplierIDSelector_Label.ControlPermissions.SecurityGroup = "Purchases"
			SupplierContactEmailTextBox = New NonMaskedTextBox() With {.Name = "SupplierContactEmailTextBox", .Height = 23}
			SupplierContactEmailTextBox.ControlPermissions.SecurityGroup = "Purchases"
			SupplierContactEmailTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
			SupplierContactEmailTextBox_Label = New Label() With {.Caption = "Email To:"}
			SupplierContactEmailTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
			IsConfirmCheckBox = New CheckBox() With {.Name = "IsConfirmCheckBox", .Height = 23}
			IsConfirmCheckBox.ControlPermissions.SecurityGroup = "Purchases"
			IsConfirmCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
			IsConfirmCheckBox_Label = New Label() With {.Caption = "Confirm Purchase Order:"}
			IsConfirmCheckBox_Label.ControlPermissions.SecurityGroup = "Purchases"
			SendPurchaseOrderCheckBox = New CheckBox() With {.Name = "SendPurchaseOrderCheckBox", .Height = 23}
			SendPurchaseOrderCheckBox.ControlPermissions.SecurityGroup = "Purchases"
			SendPurchaseOrderCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
			SendPurchaseOrderCheckBox_Label = New Label() With {.Caption = "Send Purchase Order (Print or Email):"}
			SendPurchaseOrderCheckBox_Label.ControlPermissions.SecurityGroup = "Purchases"
			CommTypeIDComboBox = New ComboBox() With {.Name = "CommTypeIDComboBox", .Height = 23}
			CommTypeIDComboBox.ControlPermissions.SecurityGroup = "Purchases"
			CommTypeIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
			CommTypeIDComboBox_Label = New Label() With {.Caption = "Print or Email:"}
			CommTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Purchases"

		End Sub

		''' <summary>
		''' These nullable values start as Nothing, so Nothing means no value has been set yet, as
		''' distinct from False or zero.
		''' </summary>
		Public Property DutyOnlyPurchaseOrderID As Integer? = Nothing
		Public Property InBondDelivery As Boolean? = Nothing
		Public Property IsCancelled As Boolean? = Nothing
		Public Property IsConfirmed As Boolean? = Nothing
		Public Property IsDraft As Boolean? = Nothing
		Public Property PurchaseOrderID As Integer? = Nothing
		Public Property PurchaseOrderNoText As String = Nothing
		Public Property SentDateTime As DateTime? = Nothing
		Public Property StockTypeID As Integer? = Nothing
		Public Property DutyOnlySupplierIDSelector_Label As Label
		Public Property DutyOnlySupplierIDSelector As NonMaskedTextBox
		Public Property DutyOnlySupplierIDSelector_Button As Button
		Public Property DutyOnlySupplierID As Integer?
		Public Property SupplierContactEmailTextBox_Label As Label
		Public Property SupplierContactEmailTextBox As NonMaskedTextBox
		Public Property IsConfirmCheckBox_Label As Label
		Public Property IsConfirmCheckBox As CheckBox
		Public Property SendPurchaseOrderCheckBox_Label As Label
		Public Property SendPurchaseOrderCheckBox As CheckBox
		Public Property CommTypeIDComboBox_Label As Label
		Public Property CommTypeIDComboBox As ComboBox
	End Class

	Module SCREENDATA

		Public Property CacheItem As CacheItem
		Public Property CommTypeIDComboBox_CACHEITEM As CacheItem

		''' <summary>
		''' Returns True only while the main cache item exists and is unexpired, and the combo box
		''' cache item, if one is held, passes the same test.
		''' </summary>
		Public Function IsValid() As Boolean

			' With no main cache item, the screen is invalid at once and the combo box cache is
			' not checked.
			If CacheItem Is Nothing Then
				Return False
			End If

			' VB's Or evaluates both sides, so CacheExists is called even when the item has
			' already expired. Expiry uses <=, so an item whose ExpiryDateTime equals the current
			' time already counts as expired. A stale item is cleared, so the next call returns
			' False at the Nothing check.
			If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.PurchaseOrder.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
				CacheItem = Nothing
				Return False
			End If

			' The combo box cache is optional: when it is Nothing this block is skipped and the
			' result depends only on the main cache.
			If CommTypeIDComboBox_CACHEITEM IsNot Nothing Then

				If Not QUAVIRA.Common.Helpers.RENNONOR.DataLayer.CommType_ByPurchaseOrder.CacheExists(CommTypeIDComboBox_CACHEITEM.CacheItemID) Or CommTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					' Only the combo box cache item is cleared here; the main cache item, already
					' checked, is kept.
					CommTypeIDComboBox_CACHEITEM = Nothing
					Return False
				End If

			End If

			Return True

		End Function

	End Module

	Public Class SpawnParameters
		Implements CloudStreet.WinForms.Interfaces.ISpawnParameters

		Private _PurchaseOrderID As Integer? = Nothing

		Public Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
		Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
		Public Property PurchaseOrderID As Integer?
			Get
				Return _PurchaseOrderID
			End Get
			Set(value As Integer?)
				_PurchaseOrderID = value
				' The flag is set only for a real value and never reset here. For example, setting
				' 42 and then Nothing leaves PurchaseOrderID as Nothing while HasSpawnCallValue
				' stays True.
				If value.HasValue Then HasSpawnCallValue = True
			End Set
		End Property

	End Class
End Namespace
