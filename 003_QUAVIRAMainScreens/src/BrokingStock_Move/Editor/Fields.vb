Imports CloudStreet

Namespace BrokingStock_Move.Editor
''' <summary>
''' Holds the controls and values for the move-stock editor. Every control except the Close button
''' and the header labels is in the "Stock Control" security group, so that group's permissions
''' decide what a user can see or edit here.
''' </summary>
Public Class Fields
    Implements WinForms.Interfaces.IFields

    ''' <summary>
    ''' The _cfg
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Initializes a new instance of the <see cref="Fields" /> class.
    ''' </summary>
    ''' <param name="configuration">The configuration.</param>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' Only the title gets a fixed caption. The subtitle gets font and colour only.
        ' HeaderPanelUserInfoLabel is not created here, so it is Nothing after construction.
        HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label With {.Font = WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Move Broking Stock"}
        HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label With {.Font = WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

        ' Close has no SecurityGroup, so closing is not governed by the "Stock Control"
        ' permissions. DefaultTabStop is False on both buttons.
        MainCancelButton = New WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

        ' Save gets a security group but no DesignPermissionType, unlike the input fields below.
        MainSaveButton.ControlPermissions.SecurityGroup = "Stock Control"
        ' The four "From" text boxes describe the stock being moved. They are designed ReadOnly
        ' and are not required.
        ClientNameTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ClientNameTextBox", .Height = 23}
        ClientNameTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        ClientNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly
        ClientNameTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Client:"}
        ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
        LocationNameTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "LocationNameTextBox", .Height = 23}
        LocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        LocationNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly
        LocationNameTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Depot From:"}
        LocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
        ProductFullNameTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ProductFullNameTextBox", .Height = 23}
        ProductFullNameTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        ProductFullNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly
        ProductFullNameTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Product:"}
        ProductFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
        StockLocationNameTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "StockLocationNameTextBox", .Height = 23}
        StockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        StockLocationNameTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly
        StockLocationNameTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Stock Location From:"}
        StockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
        ' Quantity is bounded from 0 to 100,000,000,000, so zero passes the range check. "n0"
        ' shows whole numbers with group separators; in an en-US culture 1234567 shows as
        ' "1,234,567". The maximum formatted that way, "100,000,000,000", is 15 characters, inside
        ' MaxLength 28.
        StockQtyTextBox = New WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "StockQtyTextBox", .IsRequired = True, .MinValue = 0D, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n0", .Height = 23}
        StockQtyTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        ' The three editable controls use Visible rather than ReadOnly. Keep IsRequired and the "
        ' *" in each label's caption in step when changing either.
        StockQtyTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Visible
        StockQtyTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Qty: *"}
        StockQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
        ' Destination depot. Its cached lookup list is checked against Location_SimpleList in
        ' SCREENDATA.IsValid.
        LocationIDComboBox = New WinForms.Controls.ComboBoxes.ComboBox With {.Name = "LocationIDComboBox", .IsRequired = True, .Height = 23}
        LocationIDComboBox.ControlPermissions.SecurityGroup = "Stock Control"
        LocationIDComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Visible
        LocationIDComboBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Depot To: *"}
        LocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
        ' Destination stock location. Its cached lookup list is checked against StockLocation in
        ' SCREENDATA.IsValid.
        ToStockLocationIDComboBox = New WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ToStockLocationIDComboBox", .IsRequired = True, .Height = 23}
        ToStockLocationIDComboBox.ControlPermissions.SecurityGroup = "Stock Control"
        ToStockLocationIDComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Visible
        ToStockLocationIDComboBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Stock Location To: *"}
        ToStockLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
    End Sub


#Region "  Properties  "

#Region "  Header Panel  "

    ''' <summary>
    ''' Gets or sets the Top Title
    ''' </summary>
    ''' <value>The header panel title label.</value>
    Public Property HeaderPanelTitleLabel As WinForms.Controls.Labels.Label Implements WinForms.Interfaces.IFields.HeaderPanelTitleLabel

    ''' <summary>
    ''' Gets or sets the sub title label.
    ''' </summary>
    ''' <value>The header panel sub title label.</value>
    Public Property HeaderPanelSubTitleLabel As WinForms.Controls.Labels.Label Implements WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

    ''' <summary>
    ''' Gets or sets the panel user label.
    ''' </summary>
    ''' <value>The header panel user information label.</value>
    Public Property HeaderPanelUserInfoLabel As WinForms.Controls.Labels.Label Implements WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

#End Region

#Region "  AppScreenID  "

    ''' <summary>
    ''' Gets the App Screen ID
    ''' </summary>
    ''' <value>The screen identifier.</value>
    Public Property AppScreenID As Integer? = 319

#End Region

#Region "  ToolBar  "

#End Region

#Region "  Buttons  "

    ''' <summary>
    ''' Gets or sets the save button.
    ''' </summary>
    ''' <value>The main save button.</value>
    Public Property MainSaveButton As WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Gets or sets the cancel button.
    ''' </summary>
    ''' <value>The main cancel button.</value>
    Public Property MainCancelButton As WinForms.Controls.Buttons.Button

#End Region

#Region "  Fields  "

    ''' <summary>
    ''' Gets or sets the client identifier.
    ''' </summary>
    ''' <value>The client identifier.</value>
    Public Property ClientID As Integer? = Nothing

    ''' <summary>
    ''' Gets or sets the current stock identifier.
    ''' </summary>
    ''' <value>The current stock identifier.</value>
    Public Property CurrentStockID As Integer? = Nothing

    ''' <summary>
    ''' Gets or sets the stock location identifier the stock is moved from.
    ''' </summary>
    ''' <value>The from stock location identifier.</value>
    Public Property FromStockLocationID As Integer? = Nothing

    ''' <summary>
    ''' Gets or sets the product identifier.
    ''' </summary>
    ''' <value>The product identifier.</value>
    Public Property ProductID As Integer? = Nothing

    ''' <summary>
    ''' Gets or sets the stock type identifier.
    ''' </summary>
    ''' <value>The stock type identifier.</value>
    Public Property StockTypeID As Integer? = Nothing

    ''' <summary>
    ''' Gets or sets the notes.
    ''' </summary>
    ''' <value>The notes.</value>
    Public Property Notes As String = Nothing

    ''' <summary>
    ''' Gets or sets the client name text box label.
    ''' </summary>
    ''' <value>The client name text box label.</value>
    Public Property ClientNameTextBox_Label As WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Gets or sets the client name text box.
    ''' </summary>
    ''' <value>The client name text box.</value>
    Public Property ClientNameTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox

    ''' <summary>
    ''' Gets or sets the location name text box label.
    ''' </summary>
    ''' <value>The location name text box label.</value>
    Public Property LocationNameTextBox_Label As WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Gets or sets the location name text box.
    ''' </summary>
    ''' <value>The location name text box.</value>
    Public Property LocationNameTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox

    ''' <summary>
    ''' Gets or sets the product full name text box label.
    ''' </summary>
    ''' <value>The product full name text box label.</value>
    Public Property ProductFullNameTextBox_Label As WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Gets or sets the product full name text box.
    ''' </summary>
    ''' <value>The product full name text box.</value>
    Public Property ProductFullNameTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox

    ''' <summary>
    ''' Gets or sets the stock location name text box label.
    ''' </summary>
    ''' <value>The stock location name text box label.</value>
    Public Property StockLocationNameTextBox_Label As WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Gets or sets the stock location name text box.
    ''' </summary>
    ''' <value>The stock location name text box.</value>
    Public Property StockLocationNameTextBox As WinForms.Controls.TextBoxes.NonMaskedTextBox

    ''' <summary>
    ''' Gets or sets the stock qty text box label.
    ''' </summary>
    ''' <value>The stock qty text box label.</value>
    Public Property StockQtyTextBox_Label As WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Gets or sets the stock qty text box.
    ''' </summary>
    ''' <value>The stock qty text box.</value>
    Public Property StockQtyTextBox As WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)

    ''' <summary>
    ''' Gets or sets the location identifier combo box label.
    ''' </summary>
    ''' <value>The location identifier combo box label.</value>
    Public Property LocationIDComboBox_Label As WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Gets or sets the location identifier combo box.
    ''' </summary>
    ''' <value>The location identifier combo box.</value>
    Public Property LocationIDComboBox As WinForms.Controls.ComboBoxes.ComboBox

    ''' <summary>
    ''' Gets or sets the stock location identifier combo box label.
    ''' </summary>
    ''' <value>The stock location identifier combo box label.</value>
    Public Property ToStockLocationIDComboBox_Label As WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Gets or sets the stock location identifier combo box.
    ''' </summary>
    ''' <value>The stock location identifier combo box.</value>
    Public Property ToStockLocationIDComboBox As WinForms.Controls.ComboBoxes.ComboBox

#End Region

#End Region

End Class
End Namespace
