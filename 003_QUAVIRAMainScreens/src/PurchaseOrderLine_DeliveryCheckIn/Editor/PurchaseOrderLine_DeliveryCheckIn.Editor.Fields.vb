' Builds the controls and holds the values for a screen where a purchase order line's delivery is
' confirmed. The constructor creates every label, button, text box and combo box up front. It
' gives every input control and its label the "Deliveries" security group, and marks the entry
' controls Normal and the display-only ones ReadOnly. The nullable properties further down are not
' set here. They stay Nothing until other code fills them with the order line, product and stock
' target context.
Option Explicit On
Option Strict On
Option Infer Off

Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security

Namespace PurchaseOrderLine_DeliveryCheckIn.Editor

   ''' <summary>
   ''' Implements IFields, so shared editor code can reach the header labels through the interface.
   ''' The rest of the controls and context values are public properties reached through this
   ''' concrete type.
   ''' </summary>
   Public Class Fields : Implements IFields

      'Added this in case something might need access so we can avoid casting
      Private ReadOnly _cfg As Configuration

      ''' <summary>
      ''' Every control exists once the constructor returns, so callers can read these properties
      ''' without null checks, except HeaderPanelUserInfoLabel, which nothing here assigns.
      ''' </summary>
      Public Sub New(configuration As Configuration)
         _cfg = configuration

         ' The title gets a fixed caption and white 14pt text. The subtitle below is yellow 12pt
         ' with no caption, so its text has to be set later.
         Me.HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14.0, False, False), .ForeColor = Color.White, .Caption = "Confirm Order Item Delivery"}
         Me.HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12.0, False, False), .ForeColor = Color.Yellow}

         ' Only this button gets a Name. DefaultTabStop is False on both buttons, so they start
         ' outside the tab order.
         Me.MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
         ' The Save button is flagged IsDataAction and is the only button tied to the "Deliveries"
         ' security group.
         Me.MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

         'Screen Permissions
         Me.MainSaveButton.ControlPermissions.SecurityGroup = "Deliveries"

         ' Editable and required, limited to 0 through 100000000000 and 28 typed characters. The
         ' "n0" format shows a whole number with group separators, for example 1234567 displays as
         ' "1,234,567" under an English culture.
         Me.DeliveryQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "DeliveryQtyTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n0", .Height = 23}
         Me.DeliveryQtyTextBox.ControlPermissions.SecurityGroup = "Deliveries"
         ' Normal marks an entry the user edits. The order and product fields further down use
         ' ReadOnly instead, so they only display values.
         Me.DeliveryQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.Normal
         ' The trailing asterisk in a caption matches IsRequired = True on its control. The same
         ' pairing holds for the faulty, non-delivered, rejected and stock location fields.
         Me.DeliveryQtyTextBox_Label = New Label() With {.Caption = "Delivered Item Qty: *"}
         Me.DeliveryQtyTextBox_Label.ControlPermissions.SecurityGroup = "Deliveries"

         ' Free text up to 25 characters and not required, so its label carries no asterisk.
         Me.DeliveryRotationNoTextBox = New NonMaskedTextBox With {.Name = "DeliveryRotationNoTextBox", .MaxLength = 25, .Height = 23}
         Me.DeliveryRotationNoTextBox.ControlPermissions.SecurityGroup = "Deliveries"
         Me.DeliveryRotationNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Normal
         Me.DeliveryRotationNoTextBox_Label = New Label() With {.Caption = "Rotation No:"}
         Me.DeliveryRotationNoTextBox_Label.ControlPermissions.SecurityGroup = "Deliveries"

         ' Shows the ordered quantity. It has no min, max or required setting because the ReadOnly
         ' permission below stops editing anyway.
         Me.ItemQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "ItemQtyTextBox", .FormatString = "n0", .Height = 23}
         Me.ItemQtyTextBox.ControlPermissions.SecurityGroup = "Deliveries"
         Me.ItemQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
         Me.ItemQtyTextBox_Label = New Label() With {.Caption = "Order Item Qty:"}
         Me.ItemQtyTextBox_Label.ControlPermissions.SecurityGroup = "Deliveries"

         ' Multi-line with a 500 character limit, yet it starts at the same 23 pixel height as the
         ' single-line boxes.
         Me.NotesTextBox = New NonMaskedTextBox With {.Name = "NotesTextBox", .MaxLength = 500, .IsMultiLine = True, .Height = 23}
         Me.NotesTextBox.ControlPermissions.SecurityGroup = "Deliveries"
         Me.NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Normal
         Me.NotesTextBox_Label = New Label() With {.Caption = "Notes:"}
         Me.NotesTextBox_Label.ControlPermissions.SecurityGroup = "Deliveries"

         ' The outstanding quantity is display-only, formatted like the other quantities so the
         ' numbers line up.
         Me.OutstandingQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "OutstandingQtyTextBox", .FormatString = "n0", .Height = 23}
         Me.OutstandingQtyTextBox.ControlPermissions.SecurityGroup = "Deliveries"
         Me.OutstandingQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
         Me.OutstandingQtyTextBox_Label = New Label() With {.Caption = "Outstanding Item Qty:"}
         Me.OutstandingQtyTextBox_Label.ControlPermissions.SecurityGroup = "Deliveries"

         ' The product, PO number and supplier boxes follow one pattern: no length limit, ReadOnly
         ' permission, and a label in the same security group.
         Me.ProductFullNameTextBox = New NonMaskedTextBox With {.Name = "ProductFullNameTextBox", .Height = 23}
         Me.ProductFullNameTextBox.ControlPermissions.SecurityGroup = "Deliveries"
         Me.ProductFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
         Me.ProductFullNameTextBox_Label = New Label() With {.Caption = "Product:"}
         Me.ProductFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Deliveries"

         Me.PurchaseOrderLineNoTextTextBox = New NonMaskedTextBox With {.Name = "PurchaseOrderLineNoTextTextBox", .Height = 23}
         Me.PurchaseOrderLineNoTextTextBox.ControlPermissions.SecurityGroup = "Deliveries"
         Me.PurchaseOrderLineNoTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
         Me.PurchaseOrderLineNoTextTextBox_Label = New Label() With {.Caption = "PO No:"}
         Me.PurchaseOrderLineNoTextTextBox_Label.ControlPermissions.SecurityGroup = "Deliveries"

         Me.SupplierNameTextBox = New NonMaskedTextBox With {.Name = "SupplierNameTextBox", .Height = 23}
         Me.SupplierNameTextBox.ControlPermissions.SecurityGroup = "Deliveries"
         Me.SupplierNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
         Me.SupplierNameTextBox_Label = New Label() With {.Caption = "Supplier:"}
         Me.SupplierNameTextBox_Label.ControlPermissions.SecurityGroup = "Deliveries"

         ' Same as the delivered quantity box, but with no MaxValue, so only the 0 minimum and the
         ' 28 character limit restrict input.
         Me.FaultyQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "FaultyQtyTextBox", .IsRequired = True, .MinValue = 0, .MaxLength = 28, .FormatString = "n0", .Height = 23}
         Me.FaultyQtyTextBox.ControlPermissions.SecurityGroup = "Deliveries"
         Me.FaultyQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.Normal
         Me.FaultyQtyTextBox_Label = New Label() With {.Caption = "Faulty Item Qty: *"}
         Me.FaultyQtyTextBox_Label.ControlPermissions.SecurityGroup = "Deliveries"

         ' Required with a minimum of 0 and no maximum, the same as the faulty quantity.
         Me.NonDeliveryQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "NonDeliveryQtyTextBox", .IsRequired = True, .MinValue = 0, .MaxLength = 28, .FormatString = "n0", .Height = 23}
         Me.NonDeliveryQtyTextBox.ControlPermissions.SecurityGroup = "Deliveries"
         Me.NonDeliveryQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.Normal
         Me.NonDeliveryQtyTextBox_Label = New Label() With {.Caption = "Non-delivered Item Qty: *"}
         Me.NonDeliveryQtyTextBox_Label.ControlPermissions.SecurityGroup = "Deliveries"

         ' Required with a minimum of 0 and no maximum, the same as the faulty and non-delivered
         ' quantities.
         Me.RejectQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "RejectQtyTextBox", .IsRequired = True, .MinValue = 0, .MaxLength = 28, .FormatString = "n0", .Height = 23}
         Me.RejectQtyTextBox.ControlPermissions.SecurityGroup = "Deliveries"
         Me.RejectQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.Normal
         Me.RejectQtyTextBox_Label = New Label() With {.Caption = "Rejected Item Qty: *"}
         Me.RejectQtyTextBox_Label.ControlPermissions.SecurityGroup = "Deliveries"

         ' Required and editable. Its items are not added here, so the list is empty until it is
         ' populated elsewhere.
         Me.DeliveryStockLocationIDComboBox = New ComboBox With {.Name = "DeliveryStockLocationIDComboBox", .IsRequired = True, .Height = 23}
         Me.DeliveryStockLocationIDComboBox.ControlPermissions.SecurityGroup = "Deliveries"
         Me.DeliveryStockLocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Normal
         Me.DeliveryStockLocationIDComboBox_Label = New Label() With {.Caption = "Delivery Stock Location: *"}
         Me.DeliveryStockLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Deliveries"

      End Sub

      ''' <summary>
      ''' Only the three header labels are bound to IFields. HeaderPanelUserInfoLabel has no value
      ''' until something outside this constructor assigns one.
      ''' </summary>
      Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
      Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
      Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

      ''' <summary>
      ''' Defaults to 302 rather than Nothing, unlike the other nullable properties in this class.
      ''' </summary>
      Public Property AppScreenID As Integer? = 302
      Public Property MainSaveButton As Button
      Public Property MainCancelButton As Button

      ''' <summary>
      ''' The stock location defaults and the context values below start as Nothing. Code reading
      ''' them must handle the unset case.
      ''' </summary>
      Public Property DefaultDeliveryStockLocationID As Integer?
      Public Property DeliveryLocationID As Integer?

      Public Property InBondDelivery As Boolean?
      Public Property IsDutyPaid As Boolean?
      Public Property ProductID As Integer?
      Public Property PurchaseOrderID As Integer?
      Public Property PurchaseOrderLineID As Integer?
      Public Property PurchaseOrderNo As Integer?
      Public Property StockTargetID As Integer?
      Public Property StockTargetMaxQty As Decimal?
      Public Property StockTargetMinQty As Decimal?
      ''' <summary>
      ''' Kept beside the stock target ID and min/max quantities as a Long rather than an Integer.
      ''' </summary>
      Public Property StockTargetRowVersionID As Long?
      Public Property StockTypeID As Integer?
      Public Property SupplierID As Integer?

      ''' <summary>
      ''' Both dates are explicitly initialised to Nothing, which is also what they would hold
      ''' without the initialiser.
      ''' </summary>
      Public Property DeliveryFromDate As Date? = Nothing
      Public Property DeliveryToDate As Date? = Nothing

      ''' <summary>
      ''' Each input property has a matching _Label property, and every pair is built in the
      ''' constructor above.
      ''' </summary>
      Public Property DeliveryQtyTextBox_Label As Label
      Public Property DeliveryQtyTextBox As MaskedNumericTextBox(Of Decimal)
      Public Property DeliveryRotationNoTextBox_Label As Label
      Public Property DeliveryRotationNoTextBox As NonMaskedTextBox
      Public Property ItemQtyTextBox_Label As Label
      Public Property ItemQtyTextBox As MaskedNumericTextBox(Of Decimal)
      Public Property NotesTextBox_Label As Label
      Public Property NotesTextBox As NonMaskedTextBox
      Public Property OutstandingQtyTextBox_Label As Label
      Public Property OutstandingQtyTextBox As MaskedNumericTextBox(Of Decimal)
      Public Property ProductFullNameTextBox_Label As Label
      Public Property ProductFullNameTextBox As NonMaskedTextBox
      Public Property PurchaseOrderLineNoTextTextBox_Label As Label
      Public Property PurchaseOrderLineNoTextTextBox As NonMaskedTextBox
      Public Property SupplierNameTextBox_Label As Label
      Public Property SupplierNameTextBox As NonMaskedTextBox

      Public Property FaultyQtyTextBox_Label As Label
      Public Property FaultyQtyTextBox As MaskedNumericTextBox(Of Decimal)
      Public Property NonDeliveryQtyTextBox_Label As Label
      Public Property NonDeliveryQtyTextBox As MaskedNumericTextBox(Of Decimal)
      Public Property RejectQtyTextBox_Label As Label
      Public Property RejectQtyTextBox As MaskedNumericTextBox(Of Decimal)

      ''' <summary>
      ''' The combo box and its label are the last pair the constructor creates, with the same
      ''' security group as the other fields.
      ''' </summary>
      Public Property DeliveryStockLocationIDComboBox_Label As Label
      Public Property DeliveryStockLocationIDComboBox As ComboBox

   End Class

End Namespace
