' Builds the controls and plain values that a sales order editor screen binds to. The constructor
' creates every control once, and public properties then hand them out. Each input control is
' paired with a caption label, and the two client pickers also get a ">>" button. Every control
' except the close button and the header labels is tagged with the "Sales" security group, so
' permission checks treat the form's inputs as one area. The text-box client selectors get the
' Hide design permission type and the combo boxes get ReadOnly. Nullable value properties, all
' starting empty, carry order data alongside the controls.
Option Strict On
Option Explicit On
Option Infer Off

Imports QUAVIRA.Main.Screens.ExternalOrder
Imports QUAVIRA.Main.Screens.WooOrder

Namespace SalesOrder.Editor

    ''' <summary>
    ''' Only the three header label properties carry an Implements clause for IFields. AppScreenID
    ''' sits in the same region but is an ordinary public property.
    ''' </summary>
    Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Set once in the constructor and never reassigned, as ReadOnly requires.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Each control must be created before its ControlPermissions are set, because those
        ''' settings are reached through the new instance. Moving a permission line above its New
        ''' would throw a NullReferenceException.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration
            ' The title caption is fixed here, so every instance starts as "Add Sales Order" until
            ' other code changes the caption.
            HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With
                {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Add Sales Order"
            }

            ' The subtitle gets only a font and a colour and no caption, so it shows no text until
            ' one is assigned.
            HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With
                {
                    .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12),
                    .ForeColor = System.Drawing.Color.Yellow
                }

            ' Unlike the save button, the close button gets neither IsDataAction nor a security
            ' group.
            MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button() With
                {
                    .Name = "CancelButton",
                    .Caption = "&Close",
                    .Height = 29,
                    .DefaultTabStop = False
                }

            ' Both footer buttons use the same height of 29 and set DefaultTabStop to False.
            MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button() With
                {
                    .IsDataAction = True,
                    .Caption = "&Save",
                    .Height = 29,
                    .DefaultTabStop = False
                }

            ' The save button is placed in the same "Sales" group as the input fields it submits.
            MainSaveButton.ControlPermissions.SecurityGroup = "Sales"

            ' Both ">>" picker buttons are marked IsDataAction like the save button, unlike the
            ' close button.
            ClientIDSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button() With
                {
                    .Caption = ">>",
                    .IsDataAction = True
                }

            ClientIDSelector_Button.ControlPermissions.SecurityGroup = "Sales"

            ' IsRequired matches the trailing "*" in the paired label caption, and the same
            ' pairing holds for every control in this constructor. With IsRequired the buying
            ' client is mandatory, whereas the selling client below is not.
            ClientIDSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With
                {
                    .IsRequired = True,
                    .Name = "ClientIDSelector"
                }

            ClientIDSelector.ControlPermissions.SecurityGroup = "Sales"
            ' The two client text selectors use the Hide design permission type, while every combo
            ' box below uses ReadOnly instead.
            ClientIDSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hide

            ClientIDSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label() With
                {
                    .Caption = "Buying Client: *"
                }

            ClientIDSelector_Label.ControlPermissions.SecurityGroup = "Sales"

            ' All combo boxes are given a height of 23, so they line up with each other on the
            ' form.
            SaleByUIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With
                {
                    .IsRequired = True,
                    .Name = "SaleByUIDComboBox",
                    .Height = 23
                }

            SaleByUIDComboBox.ControlPermissions.SecurityGroup = "Sales"
            SaleByUIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            SaleByUIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With
                {
                    .Caption = "Sale By: *"
                }

            SaleByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"

            StockTypeIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With
                {
                    .IsRequired = True,
                    .Name = "StockTypeIDComboBox",
                    .Height = 23
                }

            StockTypeIDComboBox.ControlPermissions.SecurityGroup = "Sales"
            StockTypeIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            StockTypeIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With
                {
                    .Caption = "Stock Type: *"
                }

            StockTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"

            SellingClientIDSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button() With
                {
                    .Caption = ">>",
                    .IsDataAction = True
                }

            SellingClientIDSelector_Button.ControlPermissions.SecurityGroup = "Sales"

            ' Neither IsRequired nor a "*" appears here, so the selling client is optional, unlike
            ' the buying client.
            SellingClientIDSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With
                {
                  .Name = "SellingClientIDSelector"
                }

            SellingClientIDSelector.ControlPermissions.SecurityGroup = "Sales"
            SellingClientIDSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Hide

            SellingClientIDSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label() With
                {.Caption = "Selling Client:"}

            SellingClientIDSelector_Label.ControlPermissions.SecurityGroup = "Sales"

            ' The delivery depot is the only optional combo box; its caption has no "*" and
            ' IsRequired is left unset.
            DeliveryLocationIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With
                {
                  .Name = "DeliveryLocationIDComboBox",
                  .Height = 23
                }

            DeliveryLocationIDComboBox.ControlPermissions.SecurityGroup = "Sales"
            DeliveryLocationIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            DeliveryLocationIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With
                {.Caption = "Delivery Depot:"}

            DeliveryLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' The pickup depot is required while the delivery depot above is not.
            DispatchLocationIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With
                {
                  .Name = "DispatchLocationIDComboBox",
                  .IsRequired = True,
                  .Height = 23
                }

            DispatchLocationIDComboBox.ControlPermissions.SecurityGroup = "Sales"
            DispatchLocationIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            DispatchLocationIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With
                {.Caption = "Pickup Depot: *"}

            DispatchLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"

            OrderContactIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With
                {
                  .Name = "OrderContactIDComboBox",
                  .IsRequired = True,
                  .Height = 23
                }

            OrderContactIDComboBox.ControlPermissions.SecurityGroup = "Sales"
            OrderContactIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            OrderContactIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With
                {.Caption = "Order Contact: *"}

            OrderContactIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"

            ' Required sale depot; its label caption follows the same "*" convention as the other
            ' mandatory fields.
            SaleLocationIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With
                {
                  .Name = "SaleLocationIDComboBox",
                  .IsRequired = True,
                  .Height = 23
                }

            SaleLocationIDComboBox.ControlPermissions.SecurityGroup = "Sales"
            SaleLocationIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            SaleLocationIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With
                {.Caption = "Sale Depot: *"}

            SaleLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"

        End Sub

#Region " Interfaces: IFields"

        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

        ''' <summary>
        ''' The constructor never creates this label, so it stays Nothing unless something assigns
        ''' it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Each new instance starts at 350. The type is nullable, so the value can be cleared to
        ''' Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 350

#End Region


        Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' These values start as Nothing so that "not yet set" can be told apart from zero, False
        ''' or an empty string.
        ''' </summary>
        Public Property ClientPORef As String = Nothing
        Public Property DefaultDiscPercent As Decimal? = Nothing
        ''' <summary>
        ''' DeliveryExcVat and DeliveryIncVAT are independent properties, and nothing in this class
        ''' derives one from the other.
        ''' </summary>
        Public Property DeliveryExcVat As Decimal? = Nothing
        Public Property DeliveryIncVAT As Decimal? = Nothing
        Public Property InvoiceAddressID As Integer? = Nothing
        Public Property InvoiceDueDate As Date? = Nothing
        Public Property SalesOrderID As Integer? = Nothing
        ''' <summary>
        ''' WooCommerceID and WooCommerceNo are separate nullable integers, and neither is filled or
        ''' checked here.
        ''' </summary>
        Public Property WooCommerceID As Integer? = Nothing
        Public Property WooCommerceNo As Integer? = Nothing
        ''' <summary>
        ''' IsNotWWAgency and IsWWAgency are independent, and nothing here keeps them opposite. Both
        ''' can be Nothing, True or False at the same time.
        ''' </summary>
        Public Property IsNotWWAgency As Boolean? = Nothing
        Public Property IsWWAgency As Boolean? = Nothing

        Public Property ClientIDSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ClientIDSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ClientIDSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' ClientID holds the buying client's id apart from the ClientIDSelector text box, and this
        ''' class does nothing to keep the two in step.
        ''' </summary>
        Public Property ClientID As Integer?
        Public Property SaleByUIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property SaleByUIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property StockTypeIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property StockTypeIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property SellingClientIDSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property SellingClientIDSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property SellingClientIDSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
        ''' <summary>
        ''' SellingClientID holds the selling client's id apart from SellingClientIDSelector, and
        ''' nothing in this class keeps them in step.
        ''' </summary>
        Public Property SellingClientID As Integer?
        Public Property DeliveryLocationIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property DeliveryLocationIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property DispatchLocationIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property DispatchLocationIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property OrderContactIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property OrderContactIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property SaleLocationIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property SaleLocationIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox

    End Class

End Namespace
