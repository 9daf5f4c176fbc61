' Builds the controls of the multi-delivery check-in editor and holds the IDs that DataBinder
' fills. The constructor creates the controls at once: header labels, a Close and a Save button,
' and five textboxes with caption labels for PO number, delivery date range, order count, depot
' and supplier. The Save button, the textboxes and their labels are placed in the Deliveries
' security group, and each textbox is marked read-only by design. DataBinder later writes the
' textbox Value properties and the three ID properties.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Providers.Filters
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Helpers
Namespace PurchaseOrder_DeliveryCheckInMulti.Editor
Public Class Fields
  Implements IFields
  Private ReadOnly _cfg As Configuration

  Public Property HeaderPanelTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
  Public Overloads Property AppScreenID As Integer? = 304
  Public Property MainSaveButton As Buttons.Button
  Public Property MainCancelButton As Buttons.Button

  ''' <summary>
  ''' These IDs are not displayed. DataBinder sets them, and whether PurchaseOrderID has a value
  ''' decides if fields come from the cached purchase order or from spawn parameters.
  ''' </summary>
  Public Property DeliveryLocationID As Integer? = Nothing
  Public Property PurchaseOrderID As Integer? = Nothing
  Public Property SupplierID As Integer? = Nothing

  Public Sub New (configuration As Configuration)
    _cfg = configuration

    ' Define labels -----------------------------------------------------------------------
    HeaderPanelTitleLabel = New Controls.Labels.Label _
      With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Confirm Multiple Deliveries"}
    HeaderPanelSubTitleLabel = New Controls.Labels.Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

    ' Define Buttons ----------------------------------------------------------------------
    MainCancelButton = New Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close",.Height = 29,.DefaultTabStop = False}
    MainSaveButton = New Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save",.Height=29,.DefaultTabStop = False}

    ' Only Save gets a security group; Close is left without one.
    MainSaveButton.ControlPermissions.SecurityGroup = "Deliveries"

    'TextBox
    PurchaseOrderNoTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "PurchaseOrderNoTextBox",
      .FormatString = "d0",.Height=23}
    PurchaseOrderNoTextBox.ControlPermissions.SecurityGroup = "Deliveries"
    ' Textboxes get ReadOnly as their design permission while their labels only get the security
    ' group, so these values are shown, not typed in.
    PurchaseOrderNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
    PurchaseOrderNoTextBox_Label = New Controls.Labels.Label With {.Caption = "PO No:"}
    PurchaseOrderNoTextBox_Label.ControlPermissions.SecurityGroup = "Deliveries"


    ' Both date boxes use a nullable DateTime and the dd MMM yyyy format: two-digit day,
    ' abbreviated month name, four-digit year.
    DeliveryFromDateTextBox = New Controls.TextBoxes.MaskedDateTimeTextBox(Of DateTime?) With {.Name = "DeliveryFromDateTextBox",
        .FormatString = "dd MMM yyyy", .Height=23}
    DeliveryFromDateTextBox.ControlPermissions.SecurityGroup = "Deliveries"
    DeliveryFromDateTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
    DeliveryFromDateTextBox_Label = New Controls.Labels.Label With {.Caption = "Delivery Date From:"}
    DeliveryFromDateTextBox_Label.ControlPermissions.SecurityGroup = "Deliveries"

    DeliveryToDateTextBox = New Controls.TextBoxes.MaskedDateTimeTextBox(Of DateTime?) With {.Name = "DeliveryToDateTextBox",
        .FormatString = "dd MMM yyyy", .Height=23}
    DeliveryToDateTextBox.ControlPermissions.SecurityGroup = "Deliveries"
    DeliveryToDateTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
    DeliveryToDateTextBox_Label = New Controls.Labels.Label With {.Caption = "Delivery Date To:"}
    DeliveryToDateTextBox_Label.ControlPermissions.SecurityGroup = "Deliveries"

    ' The three remaining boxes are non-masked plain text boxes; DataBinder fills the depot and
    ' supplier names and only clears the order count.
    OrderCountTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "OrderCountTextBox",
        .Height=23}
    OrderCountTextBox.ControlPermissions.SecurityGroup = "Deliveries"
    OrderCountTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
    OrderCountTextBox_Label = New Controls.Labels.Label With {.Caption = "Orders to be Delivered:"}
    OrderCountTextBox_Label.ControlPermissions.SecurityGroup = "Deliveries"

    LocationNameTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "LocationNameTextBox",
        .Height=23}
    LocationNameTextBox.ControlPermissions.SecurityGroup = "Deliveries"
    LocationNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
    LocationNameTextBox_Label = New Controls.Labels.Label With {.Caption = "Delivery Depot:"}
    LocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Deliveries"

    SupplierTextBox = New Controls.TextBoxes.NonMaskedTextBox With {.Name = "SupplierTextBox",
        .Height=23}
    SupplierTextBox.ControlPermissions.SecurityGroup = "Deliveries"
    SupplierTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
    SupplierTextBox_Label = New Controls.Labels.Label With {.Caption = "Supplier:"}
    SupplierTextBox_Label.ControlPermissions.SecurityGroup = "Deliveries"

  End Sub
  ''' <summary>
  ''' The control properties are declared after the constructor, which assigns each of them, so they
  ''' hold controls once a Fields is built.
  ''' </summary>
  Public Property PurchaseOrderNoTextBox_Label As Controls.Labels.Label

  Public Property PurchaseOrderNoTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Integer)

  Public Property DeliveryFromDateTextBox_Label As Controls.Labels.Label

  Public Property DeliveryFromDateTextBox As Controls.TextBoxes.MaskedDateTimeTextBox(Of DateTime?)

  Public Property DeliveryToDateTextBox_Label As Controls.Labels.Label

  Public Property DeliveryToDateTextBox As Controls.TextBoxes.MaskedDateTimeTextBox(Of DateTime?)

  Public Property OrderCountTextBox_Label As Controls.Labels.Label

  Public Property OrderCountTextBox As Controls.TextBoxes.NonMaskedTextBox

  Public Property LocationNameTextBox_Label As Controls.Labels.Label

  Public Property LocationNameTextBox As Controls.TextBoxes.NonMaskedTextBox

  Public Property SupplierTextBox_Label As Controls.Labels.Label

  Public Property SupplierTextBox As Controls.TextBoxes.NonMaskedTextBox

End Class
End Namespace
