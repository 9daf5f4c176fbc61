Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Interfaces

Namespace SalesOrderLine_Dispatch.Editor

    ''' <summary>
    ''' Builds every control for the dispatch confirmation editor. Each input, label and the Save
    ''' button gets the "Stock Control" security group. A new control should get it too to stay
    ''' consistent.
    ''' </summary>
    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Controls.Labels.Label _
            Implements IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label _
            Implements IFields.HeaderPanelSubTitleLabel

        Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label _
            Implements IFields.HeaderPanelUserInfoLabel

        Public Property AppScreenID As Integer? = 313 _


        Public Property MainSaveButton As Controls.Buttons.Button _


        Public Property MainCancelButton As Controls.Buttons.Button _


        ' PARAMETER FIELDS
        Public Property ClientID As Integer? = Nothing _


        Public Property DispatchLocationID As Integer? = Nothing _


        Public Property SalesOrderID As Integer? = Nothing _


        Public Property SalesOrderLineID As Integer? = Nothing _


        Public Property IsSaleProcess As Boolean? = Nothing _



        ' INPUTS
        Public Property ClientNameTextBox_Label As Controls.Labels.Label _


        Public Property ClientNameTextBox As Controls.TextBoxes.NonMaskedTextBox _



        Public Property DispatchQtyTextBox_Label As Controls.Labels.Label _


        Public Property DispatchQtyTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) _



        Public Property ItemQtyTextBox_Label As Controls.Labels.Label _


        Public Property ItemQtyTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) _



        Public Property NotesTextBox_Label As Controls.Labels.Label _


        Public Property NotesTextBox As Controls.TextBoxes.NonMaskedTextBox _



        Public Property OutstandingQtyTextBox_Label As Controls.Labels.Label _


        Public Property OutstandingQtyTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) _



        Public Property ProductFullNameTextBox_Label As Controls.Labels.Label _


        Public Property ProductFullNameTextBox As Controls.TextBoxes.NonMaskedTextBox _



        Public Property SalesOrderNoTextBox_Label As Controls.Labels.Label _


        Public Property SalesOrderNoTextBox As Controls.TextBoxes.MaskedNumericTextBox(Of Integer) _


        Public Sub New(configuration As Configuration)
            _cfg = configuration

            HeaderPanelTitleLabel = New Controls.Labels.Label() _
            With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
                .ForeColor = Color.White,
                .Caption = "Confirm Order Item Dispatch"
            }

            HeaderPanelSubTitleLabel = New Controls.Labels.Label() _
            With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12),
                .ForeColor = Color.Yellow
            }

            ' Close is the one control here with no security group assigned.
            MainCancelButton = New Controls.Buttons.Button() _
            With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' Save is flagged as the data action. Its permission group is set on the next line.
            MainSaveButton = New Controls.Buttons.Button() _
            With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }

            MainSaveButton.ControlPermissions.SecurityGroup = "Stock Control"

            ClientNameTextBox = New Controls.TextBoxes.NonMaskedTextBox() _
            With {
                .Name = "ClientNameTextBox",
                .Height = 23
            }
            ClientNameTextBox.ControlPermissions.SecurityGroup = "Stock Control"
            ' The ReadOnly fields only show the order data: client, order item qty, outstanding
            ' qty, product and order number. The DataAction fields are the ones the user fills in:
            ' dispatched qty, notes and stock location.
            ClientNameTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            ClientNameTextBox_Label = New Controls.Labels.Label() _
            With {
                .Caption = "Client:"
            }
            ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
            ' Range is 0 to 100,000,000,000 inclusive, so a zero dispatch is within range. "n0"
            ' shows a whole number with thousands separators, so 1234 shows as "1,234". Item and
            ' outstanding quantities use the same format, so all three display alike.
            DispatchQtyTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)() _
            With {
                .Name = "DispatchQtyTextBox",
                .IsRequired = True,
                .MinValue = 0,
                .MaxValue = 100000000000D,
                .MaxLength = 28,
                .FormatString = "n0",
                .Height = 23
            }
            DispatchQtyTextBox.ControlPermissions.SecurityGroup = "Stock Control"
            DispatchQtyTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.DataAction
            ' The trailing "*" marks a required input and matches IsRequired on the text box.
            ' Change both together.
            DispatchQtyTextBox_Label = New Controls.Labels.Label() _
            With {
                .Caption = "Dispatched Item Qty: *"
            }
            DispatchQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
            ' Same "n0" display as the dispatched quantity.
            ItemQtyTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)() _
            With {
                .Name = "ItemQtyTextBox",
                .FormatString = "n0",
                .Height = 23
            }
            ItemQtyTextBox.ControlPermissions.SecurityGroup = "Stock Control"
            ItemQtyTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            ItemQtyTextBox_Label = New Controls.Labels.Label() _
            With {
                .Caption = "Order Item Qty:"
            }
            ItemQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
            ' Notes are capped at 500 characters, unlike the other text boxes, which set no
            ' MaxLength here.
            NotesTextBox = New Controls.TextBoxes.NonMaskedTextBox() _
            With {
                .Name = "NotesTextBox",
                .MaxLength = 500,
                .IsMultiLine = True,
                .Height = 23
            }
            NotesTextBox.ControlPermissions.SecurityGroup = "Stock Control"
            NotesTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.DataAction
            NotesTextBox_Label = New Controls.Labels.Label() _
            With {
                .Caption = "Notes:"
            }
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
            OutstandingQtyTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)() _
            With {
                .Name = "OutstandingQtyTextBox",
                .FormatString = "n0",
                .Height = 23
            }
            OutstandingQtyTextBox.ControlPermissions.SecurityGroup = "Stock Control"
            OutstandingQtyTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            OutstandingQtyTextBox_Label = New Controls.Labels.Label() _
            With {
                .Caption = "Outstanding Item Qty:"
            }
            OutstandingQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
            ProductFullNameTextBox = New Controls.TextBoxes.NonMaskedTextBox() _
            With {
                .Name = "ProductFullNameTextBox",
                .Height = 23
            }
            ProductFullNameTextBox.ControlPermissions.SecurityGroup = "Stock Control"
            ProductFullNameTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            ProductFullNameTextBox_Label = New Controls.Labels.Label() _
            With {
                .Caption = "Product:"
            }
            ProductFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
            ' Integer display with "d0" gives plain digits with no group separators, e.g. 1234
            ' shows as "1234".
            SalesOrderNoTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Integer)() _
            With {
                .Name = "SalesOrderNoTextBox",
                .FormatString = "d0",
                .Height = 23
            }
            SalesOrderNoTextBox.ControlPermissions.SecurityGroup = "Stock Control"
            SalesOrderNoTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
            SalesOrderNoTextBox_Label = New Controls.Labels.Label() _
            With {
                .Caption = "Order No:"
            }
            SalesOrderNoTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"


            ' The stock location is required like the dispatched quantity, and its caption carries
            ' the same "*". Keep IsRequired and the caption in step.
            DefaultDispatchStockLocationIDComboBox = New Controls.ComboBoxes.ComboBox() _
            With {
                .Name = "DefaultDispatchStockLocationIDComboBox",
                .IsRequired = True,
                .Height = 23
            }
            DefaultDispatchStockLocationIDComboBox.ControlPermissions.SecurityGroup = "Stock Control"
            DefaultDispatchStockLocationIDComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.DataAction
            DefaultDispatchStockLocationIDComboBox_Label = New Controls.Labels.Label() _
            With {
                .Caption = "Dispatch Stock Location: *"
            }
            DefaultDispatchStockLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

        End Sub

        ''' <summary>
        ''' These properties are declared after the constructor, but VB member order has no effect.
        ''' They are still assigned in New.
        ''' </summary>
        Public Property DefaultDispatchStockLocationIDComboBox_Label As Controls.Labels.Label

        Public Property DefaultDispatchStockLocationIDComboBox As Controls.ComboBoxes.ComboBox
    End Class

End Namespace
