' Builds and holds the controls and key values for the product price editor screen. The
' constructor creates the header labels, the Close, Save and Delete buttons, and three text boxes
' with their captions. The item price box and the Save and Delete buttons are tied to the "Product
' Prices" security group. The four nullable IDs and ProductFullName are filled by
' DataBinder.RefreshControls, and Main_Save writes the returned record ID back into
' ProductPriceID.
Namespace ProductPrice.Editor
Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    Private _cfg As Configuration

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        Me.HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Product Price"}
        Me.HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' The Close button gets no security group, unlike Save and Delete.
        Me.MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        Me.MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False} : Me.MainSaveButton.ControlPermissions.SecurityGroup = "Product Prices"
        Me.MainDeleteButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False} : Me.MainDeleteButton.ControlPermissions.SecurityGroup = "Product Prices"
        ' The price is a required decimal limited to 0 through 1,000,000,000,000, which is 13
        ' digits and so matches MaxLength 13. It is shown in "c4" currency format with four
        ' decimals. Main_PreSave rejects a value below MinValue, so -1 fails its check against 0
        ' and the save stops.
        Me.ItemPriceTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "ItemPriceTextBox", .IsRequired = True, .MinValue = 0D, .MaxValue = 1000000000000D, .MaxLength = 13, .FormatString = "c4", .Height = 23} : Me.ItemPriceTextBox.ControlPermissions.SecurityGroup = "Product Prices" : Me.ItemPriceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable : Me.ItemPriceTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Item Price: *"} : Me.ItemPriceTextBox_Label.ControlPermissions.SecurityGroup = "Product Prices"
        ' The client type and stock type names are read-only display text. RefreshControls fills
        ' them from the price row, or from a lookup by ID when there is no ProductPriceID.
        Me.ClientTypeNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ClientTypeNameTextBox", .Height = 23} : Me.ClientTypeNameTextBox.ControlPermissions.SecurityGroup = "Product Prices" : Me.ClientTypeNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly : Me.ClientTypeNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Client Type:"} : Me.ClientTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Product Prices"
        Me.StockTypeNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "StockTypeNameTextBox", .Height = 23} : Me.StockTypeNameTextBox.ControlPermissions.SecurityGroup = "Product Prices" : Me.StockTypeNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly : Me.StockTypeNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Stock Type:"} : Me.StockTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Product Prices"

    End Sub
    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The constructor does not create this label, so it starts as Nothing.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer? = 4767 'QUAVIRA PRODUCTPRICE EDITOR
    Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainDeleteButton As CloudStreet.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' When ProductPriceID is Nothing the record is new, and RefreshControls takes the other IDs
    ''' from the spawn parameters on its first pass. After a successful save the new ID is stored
    ''' here, so the next refresh loads it as an existing record.
    ''' </summary>
    Public Property ClientTypeID As Integer?
    Public Property ProductID As Integer?
    Public Property ProductPriceID As Integer?
    Public Property StockTypeID As Integer?
    ''' <summary>
    ''' GetScreenSubTitle returns this value as the screen subtitle. It comes from the price row, or
    ''' from a product lookup when adding a record.
    ''' </summary>
    Public Property ProductFullName As String = Nothing

    Public Property ItemPriceTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ItemPriceTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property ClientTypeNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ClientTypeNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property StockTypeNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property StockTypeNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
End Class
End Namespace
