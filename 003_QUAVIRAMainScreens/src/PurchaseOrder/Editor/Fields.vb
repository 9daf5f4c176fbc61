' Creates and holds the controls of a purchase order editor screen, so a form can lay them out and
' bind them without building them itself. All the work happens in the constructor, which sets up
' the header labels, the Save and Close buttons, and then one input control with its caption label
' for each field. Each input control gets a name, a height, a required flag where needed and
' permissions, and its label gets a caption and the same security group. Nullable properties such
' as PurchaseOrderID and SupplierID hold record keys next to the controls and start out empty.
Namespace PurchaseOrder.Editor
''' <summary>
''' Only the three header labels are declared against IFields; every other member is a plain public
''' property that the interface does not cover.
''' </summary>
Public Class Fields
  Implements CloudStreet.WinForms.Interfaces.IFields

  ' Global Configuration
  Private ReadOnly _cfg As Configuration

  '######### USER INTERFACE CONTROLS ########
  Public Property HeaderPanelTitleLabel() As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel() As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
  ''' <summary>
  ''' The constructor never creates this label, so it stays Nothing until code outside this class
  ''' assigns it.
  ''' </summary>
  Public Property HeaderPanelUserInfoLabel() As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel
  Public Property AppScreenID As Integer? = 718
  Public Property MainSaveButton() As CloudStreet.WinForms.Controls.Buttons.Button
  Public Property MainCancelButton() As CloudStreet.WinForms.Controls.Buttons.Button
  '##########################################################################################################################################################

  Public Property PurchaseOrderID As Integer? = Nothing
  ''' <summary>
  ''' Like PurchaseOrderID, these start as Nothing, so any code that reads them must check HasValue
  ''' first.
  ''' </summary>
  Public Property CurrencyID As Integer? = Nothing
  Public Property ExchangeRate As Decimal? = Nothing

  ''' <summary>
  ''' The caption has no trailing asterisk because this check box is not marked required.
  ''' </summary>
  Public Property InBondDeliveryCheckBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
  
  Public Property InBondDeliveryCheckBox() As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
  
  
  Public Property PurchaseByUIDComboBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
  Public Property PurchaseByUIDComboBox() As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
  Public Property ScheduledDeliveryDateDatePicker_Label() As CloudStreet.WinForms.Controls.Labels.Label
  Public Property ScheduledDeliveryDateDatePicker() As CloudStreet.WinForms.Controls.DateTimePickers.DatePicker
  Public Property StockTypeIDComboBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
  Public Property StockTypeIDComboBox() As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
  Public Property SupplierIDSelector_Label() As CloudStreet.WinForms.Controls.Labels.Label
  Public Property SupplierIDSelector() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property SupplierIDSelector_Button() As CloudStreet.WinForms.Controls.Buttons.Button
  ''' <summary>
  ''' Holds the supplier key apart from SupplierIDSelector, whose text is ReadOnly by design
  ''' permission; it has no initializer, so it starts as Nothing.
  ''' </summary>
  Public Property SupplierID As Integer?
  Public Property GenerateItemsCheckBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
  Public Property GenerateItemsCheckBox() As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
  Public Property CurrencyCodeTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
  Public Property CurrencyCodeTextBox() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property DeliveryLocationIDComboBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
  Public Property DeliveryLocationIDComboBox() As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
  Public Property SupplierQuoteIDComboBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
  Public Property SupplierQuoteIDComboBox() As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox

  ''' <summary>
  ''' Each call builds a fresh set of controls, so two editor instances never share a control;
  ''' nothing here reads another control, so the order of the blocks does not matter.
  ''' </summary>
  Public Sub New(configuration As Configuration)
    _cfg = configuration

    '#### HEADER PANEL CONTROLS ####
    HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() _
      With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), _
            .ForeColor = Drawing.Color.White, _
            .Caption = "Add New Purchase Order"
      }

    ' No caption is set here, so the subtitle is blank until a caption is assigned elsewhere.
    HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() _
      With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False), _
            .ForeColor = Drawing.Color.Yellow
      }

    ' Close is kept out of the default tab order and, unlike Save, gets no security group in this
    ' constructor.
    MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button() _
        With {.Name = "CancelButton", _
              .Caption = "&Close", _
              .Height = 29, _
              .DefaultTabStop = False}
    ' Save is flagged as a data action and tied to the Purchases security group just below, unlike
    ' the Close button.
    MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button() _
       With {.IsDataAction = True, _
             .Caption = "&Save", _
             .Height = 29, _
             .DefaultTabStop = False}
    MainSaveButton.ControlPermissions.SecurityGroup = "Purchases"
    
    ' Check boxes are never marked required, since an unticked box is still a valid answer.
    InBondDeliveryCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() _
      With {.Name = "InBondDeliveryCheckBox", _
            .Height = 23}
    
    InBondDeliveryCheckBox.ControlPermissions.SecurityGroup = "Purchases"
    ' Editable design permission lets the user change this control, in contrast to the ReadOnly
    ' supplier and currency boxes.
    InBondDeliveryCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
    
    InBondDeliveryCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() _
      With {.Caption = "In Bond Delivery?:"}
    
    InBondDeliveryCheckBox_Label.ControlPermissions.SecurityGroup = "Purchases"
    
    
    ' Required inputs pair IsRequired = True with a label caption ending in " *"; keep the two in
    ' step when making a field mandatory or optional.
    PurchaseByUIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() _
      With {.Name = "PurchaseByUIDComboBox", _
            .IsRequired = True, _
            .Height = 23}
    
    PurchaseByUIDComboBox.ControlPermissions.SecurityGroup = "Purchases"
    PurchaseByUIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
    
    PurchaseByUIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() _
      With {.Caption = "Purchase By: *"}
    
    PurchaseByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Purchases"
    
    ' Both bounds are parsed from strings whose day and month parts are equal, so the result is
    ' the same whichever day-month order the current culture uses; display is day-first through
    ' FormatString.
    ScheduledDeliveryDateDatePicker = New CloudStreet.WinForms.Controls.DateTimePickers.DatePicker() _
      With {.Name = "ScheduledDeliveryDateDatePicker", _
            .IsRequired = True, _
            .MinValue = CType("01/01/1900", DateTime), _
            .MaxValue = CType("01/01/2050", DateTime), _
            .FormatString = "dd/MM/yyyy", _
            .Height = 23}
    
    ScheduledDeliveryDateDatePicker.ControlPermissions.SecurityGroup = "Purchases"
    ScheduledDeliveryDateDatePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
    
    ' The asterisk in the caption matches IsRequired on the picker above.
    ScheduledDeliveryDateDatePicker_Label = New CloudStreet.WinForms.Controls.Labels.Label() _
      With {.Caption = "Scheduled Delivery: *"}
    
    ScheduledDeliveryDateDatePicker_Label.ControlPermissions.SecurityGroup = "Purchases"
    
    StockTypeIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() _
      With {.Name = "StockTypeIDComboBox", _
            .IsRequired = True, _
            .Height = 23}
    
    StockTypeIDComboBox.ControlPermissions.SecurityGroup = "Purchases"
    StockTypeIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
    
    StockTypeIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() _
      With {.Caption = "Stock Type: *"}
    
    StockTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Purchases"
    
    ' The ">>" button gets a security group but no design permission type, like the labels.
    SupplierIDSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button() _
      With {.Caption = ">>", _
            .IsDataAction = True}
    
    SupplierIDSelector_Button.ControlPermissions.SecurityGroup = "Purchases"
    
    ' The only control that is both required and ReadOnly: the user cannot type a supplier, so its
    ' value has to be filled in by code.
    SupplierIDSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() _
      With {.IsRequired = True, _
            .Name = "SupplierIDSelector"}
    
    SupplierIDSelector.ControlPermissions.SecurityGroup = "Purchases"
    ' ReadOnly keeps typed text out of the selector even though the field is required.
    SupplierIDSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
    
    SupplierIDSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label() _
      With {.Caption = "Supplier: *"}
    
    SupplierIDSelector_Label.ControlPermissions.SecurityGroup = "Purchases"
    
    GenerateItemsCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() _
      With {.Name = "GenerateItemsCheckBox", _
            .Height = 23}
    
    GenerateItemsCheckBox.ControlPermissions.SecurityGroup = "Purchases"
    GenerateItemsCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
    
    GenerateItemsCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() _
      With {.Caption = "Generate Items?:"}
    
    GenerateItemsCheckBox_Label.ControlPermissions.SecurityGroup = "Purchases"
    
    ' Not required and ReadOnly, so the currency code is shown to the user but never typed or
    ' checked for emptiness.
    CurrencyCodeTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() _
      With {.Name = "CurrencyCodeTextBox", _
            .Height = 23}
    
    CurrencyCodeTextBox.ControlPermissions.SecurityGroup = "Purchases"
    CurrencyCodeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
    
    CurrencyCodeTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() _
      With {.Caption = "Currency Code:"}
    
    CurrencyCodeTextBox_Label.ControlPermissions.SecurityGroup = "Purchases"
    
    ' Its label reads "Delivery Depot", though the control name refers to a location.
    DeliveryLocationIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() _
      With {.Name = "DeliveryLocationIDComboBox", _
            .IsRequired = True, _
            .Height = 23}
    
    DeliveryLocationIDComboBox.ControlPermissions.SecurityGroup = "Purchases"
    DeliveryLocationIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
    
    DeliveryLocationIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() _
      With {.Caption = "Delivery Depot: *"}
    
    DeliveryLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Purchases"
    
    ' The only combo box not marked required, so its label carries no asterisk and an empty choice
    ' is allowed.
    SupplierQuoteIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() _
      With {.Name = "SupplierQuoteIDComboBox", _
            .Height = 23}
    
    SupplierQuoteIDComboBox.ControlPermissions.SecurityGroup = "Purchases"
    SupplierQuoteIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
    
    SupplierQuoteIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() _
      With {.Caption = "Supplier Quote:"}
    
    ' Labels only get a SecurityGroup and never a DesignPermissionType, because they take no
    ' input.
    SupplierQuoteIDComboBox_Label.ControlPermissions.SecurityGroup = "Purchases"
  End Sub

End Class
End Namespace
