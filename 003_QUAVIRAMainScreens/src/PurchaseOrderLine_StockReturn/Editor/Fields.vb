' Builds and configures the controls for a stock item return confirmation editor, as an IFields
' implementation: header labels, Close and Save buttons, a ">>" button beside the rotation number,
' and labelled fields for order, product, supplier, quantities, notes and return location. The
' constructor creates each control and sets its security group and design permission type, so the
' control properties can be read once New has returned. HeaderPanelUserInfoLabel is not assigned
' in the constructor and stays Nothing until something sets it. The nullable ID properties start
' as Nothing and are not set by this class.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Helpers

Namespace PurchaseOrderLine_StockReturn.Editor
Public Class Fields 
    Implements IFields


    ''' <summary>
    ''' Holds the configuration passed to the constructor; being ReadOnly, it can only be set there.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

	''' <summary>
	''' Each control property is assigned here, together with its label, before its permissions are
	''' set, since the permission lines dereference the new instance.
	''' </summary>
	Public Sub New(configuration as Configuration)
        _cfg = configuration

		'Panel Header Fields
		HeaderPanelTitleLabel = New Labels.Label() With {
			.Font = StyleHelper.GetFont(14.0F, False, False),
			.ForeColor = System.Drawing.Color.White,
			.Caption = "Confirm Stock Item Return"
		}
		' The subtitle gets no caption here, so it shows nothing until its Caption is set.
		HeaderPanelSubTitleLabel = New Labels.Label() With {
			.Font = StyleHelper.GetFont(12.0F, False, False),
			.ForeColor = System.Drawing.Color.Yellow
		}
		' The Close button is the only control given no security group, so it is not tied to the
		' "Stock Control" group that every other permissioned control uses.
		MainCancelButton = New Buttons.Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = false}
		' Save is marked IsDataAction, like the rotation number button, while Close is not; both
		' main buttons are 29 high against 23 for the field controls.
		MainSaveButton = New Buttons.Button() With {.IsDataAction = true, .Caption = "&Save", .Height = 29, .DefaultTabStop = false}
		' The group must be set after the object initializer, because ControlPermissions is read
		' from the created instance rather than assigned in the With block.
		MainSaveButton.ControlPermissions.SecurityGroup = "Stock Control"

        ' Named after the rotation number edit, and sized 23 to line up with RotationNoTextBox
        ' rather than with the 29-high main buttons.
        Main_EditPurchaseOrderLine_RotationNoButton = New Buttons.Button() With { _
            .Caption = ">>", _
            .Name = "EditPurchaseOrderLine_RotationNo", _
            .Height = 23, _
            .IsDataAction = true _
        }
        Main_EditPurchaseOrderLine_RotationNoButton.ControlPermissions.SecurityGroup = "Stock Control"

		'Panel Detail Fields
		DeliveryQtyTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal) With {
			.Name = "DeliveryQtyTextBox",
            .FormatString = "n0",
            .Height = 23
		}
		' Controls from the same screen can be found by this shared group name, so changing it on
		' one control splits it from the rest.
		DeliveryQtyTextBox.ControlPermissions.SecurityGroup = "Stock Control"
		' DeliveryQty, ItemQty, ProductFullName, PurchaseOrderNoText, SupplierName and RotationNo
		' get PermissionType.None; only Notes, ReturnQty and ReturnStockLocationID get Optional.
		DeliveryQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.None
		' Each label joins its field's security group (next line), so permissions can treat field
		' and caption alike.
		DeliveryQtyTextBox_Label = New Labels.Label() With {.Caption = "Delivered Item Qty:"}
        DeliveryQtyTextBox_Label.ControlPermissions.SecurityGroup="Stock Control"

        ' As with DeliveryQtyTextBox, "n0" shows a whole number with group separators: 1234
        ' shows as 1,234.
        ItemQtyTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal) With {
            .Name = "ItemQtyTextBox",
            .FormatString = "n0",
            .Height = 23
        }
        ItemQtyTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        ItemQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.None
        ItemQtyTextBox_Label = New Labels.Label() With {.Caption = "Order Item Qty:"}
        ItemQtyTextBox_Label.ControlPermissions.SecurityGroup="Stock Control"

        ' MaxLength 500 caps the notes text; it is multi-line but starts at the same 23 height as
        ' the single-line boxes.
        NotesTextBox = New TextBoxes.NonMaskedTextBox() With {
            .Name = "NotesTextBox",
            .MaxLength = 500, 
            .IsMultiLine = true,
            .Height = 23
        }
        NotesTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Optional 
        NotesTextBox_Label = New Labels.Label() With {.Caption = "Notes:"}
        NotesTextBox_Label.ControlPermissions.SecurityGroup="Stock Control"

        ' ProductFullName, PurchaseOrderNoText, SupplierName and RotationNo share the same plain
        ' setup: a name, height 23 and no length limit or required flag.
        ProductFullNameTextBox = New TextBoxes.NonMaskedTextBox() With {
            .Name = "ProductFullNameTextBox",
            .Height = 23
        }
        ProductFullNameTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        ProductFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.None
        ProductFullNameTextBox_Label = New Labels.Label() With {.Caption = "Product:"}
        ProductFullNameTextBox_Label.ControlPermissions.SecurityGroup="Stock Control"

        PurchaseOrderNoTextTextBox = New TextBoxes.NonMaskedTextBox() With {
            .Name = "PurchaseOrderNoTextTextBox",
            .Height = 23
        }
        PurchaseOrderNoTextTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        PurchaseOrderNoTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.None
        PurchaseOrderNoTextTextBox_Label = New Labels.Label() With {.Caption = "Order No:"}
        PurchaseOrderNoTextTextBox_Label.ControlPermissions.SecurityGroup="Stock Control"

        ' The only field with a range: 0 to 100000000000, so a zero return passes the range and
        ' the largest value shows under "n0" as "100,000,000,000", 15 characters, well inside
        ' MaxLength 28.
        ReturnQtyTextBox = New TextBoxes.MaskedNumericTextBox(Of Decimal) With {
            .Name = "ReturnQtyTextBox",
            .IsRequired = true,
            .MinValue = 0D,
            .MaxValue = 100000000000D,
            .MaxLength = 28,
            .FormatString = "n0",
            .Height = 23
        }
        ReturnQtyTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        ReturnQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.Optional
        ' The trailing asterisk marks the two controls set IsRequired, this one and
        ' ReturnStockLocationIDComboBox; a new required field needs both the flag and the caption
        ' mark.
        ReturnQtyTextBox_Label = New Labels.Label() With {.Caption = "Return Item Qty: *"}
        ReturnQtyTextBox_Label.ControlPermissions.SecurityGroup="Stock Control"

        SupplierNameTextBox = New TextBoxes.NonMaskedTextBox() With {
            .Name = "SupplierNameTextBox",
            .Height = 23
        }
        SupplierNameTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        SupplierNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.None
        SupplierNameTextBox_Label = New Labels.Label() With {.Caption = "Supplier:"}
        SupplierNameTextBox_Label.ControlPermissions.SecurityGroup="Stock Control"


        ' Paired with Main_EditPurchaseOrderLine_RotationNoButton, which shares its height of 23.
        RotationNoTextBox = New TextBoxes.NonMaskedTextBox() With {
            .Name = "RotationNoTextBox",
            .Height = 23
        }
        RotationNoTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        RotationNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.None
        RotationNoTextBox_Label = New Labels.Label() With {.Caption = "Rotation No:"}
        RotationNoTextBox_Label.ControlPermissions.SecurityGroup="Stock Control"

        ' No items or data source are set here, so the combo starts empty.
        ReturnStockLocationIDComboBox = New ComboBoxes.ComboBox() With {
            .Name = "ReturnStockLocationIDComboBox",
            .IsRequired = true,
            .Height = 23
        }
        ReturnStockLocationIDComboBox.ControlPermissions.SecurityGroup = "Stock Control"
        ReturnStockLocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Optional
        ' This caption is the one shown beside the return location combo; edit it here to change
        ' the on-screen wording.
        ReturnStockLocationIDComboBox_Label = New Labels.Label() With {.Caption = "Delivery Stock Location: *"}
        ReturnStockLocationIDComboBox_Label.ControlPermissions.SecurityGroup="Stock Control"

    End Sub

    '''  <summary>
	'''  HeaderPanelTitleLabel
	'''  </summary>
	Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    '''  <summary>
	'''  HeaderPanelSubTitleLabel
	'''  </summary>
	Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    '''  <summary>
	'''  HeaderPanelUserInfoLabel
	'''  </summary>
	Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    '''  <summary>
	'''  Screen Configuration Information
	'''  </summary>
	Public Property AppScreenID As Integer? = 345

	'''  <summary>
	'''  Button Fields
	'''  </summary>
	Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' Main_EditPurchaseOrderLine_RotationNoButton is not an IFields member, unlike the header
    ''' labels, and is reached only through this class.
    ''' </summary>
    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property Main_EditPurchaseOrderLine_RotationNoButton As CloudStreet.WinForms.Controls.Buttons.Button

    '''  <summary>
	'''  Panel Fields
	'''  </summary>
     Public Property DeliveryLocationID As Integer? = Nothing
     ''' <summary>
     ''' These IDs start as Nothing and are not assigned in this class, so Nothing means not yet
     ''' set.
     ''' </summary>
     Public Property ProductID As Integer? = Nothing
     Public Property PurchaseOrderID As Integer? = Nothing
     Public Property PurchaseOrderLineID As Integer? = Nothing
     Public Property StockTypeID As Integer? = Nothing

     ''' <summary>
     ''' Setters are public, so a caller can replace a control after construction; the replacement
     ''' carries none of the permission settings or formats made in the constructor.
     ''' </summary>
     Public Property DeliveryQtyTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
     Public Property DeliveryQtyTextBox() As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
     Public Property ItemQtyTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ItemQtyTextBox() As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
     Public Property NotesTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
    Public Property NotesTextBox() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
     Public Property ProductFullNameTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
     Public Property ProductFullNameTextBox() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
     Public Property PurchaseOrderNoTextTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
     Public Property PurchaseOrderNoTextTextBox() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
     Public Property ReturnQtyTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
     Public Property ReturnQtyTextBox() As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
     Public Property SupplierNameTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
     Public Property SupplierNameTextBox() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
     Public Property RotationNoTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
     ''' <summary>
     ''' RotationNoTextBox is the field beside the "&gt;&gt;" button; its own DesignPermissionType
     ''' is None, like the other display fields.
     ''' </summary>
     Public Property RotationNoTextBox() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
     Public Property ReturnStockLocationIDComboBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
     ''' <summary>
     ''' Typed as the library ComboBox, so the location value is read from this control, not from an
     ''' ID property on this class.
     ''' </summary>
     Public Property ReturnStockLocationIDComboBox() As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox

End Class
End Namespace
