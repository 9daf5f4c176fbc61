' Builds and holds the controls of the supplier quote editor screen and exposes them as public
' properties through the IFields interface. The constructor stores the passed configuration and
' creates the controls up front, setting captions, fonts, fixed heights and required flags. It
' puts the data controls and buttons other than Close in the "Supplier Prices" security group.
' Each input control has a matching property ending in _Label, and required inputs show a trailing
' asterisk in that label's caption. SupplierQuoteID and SupplierID hold record keys alongside the
' controls rather than being controls themselves.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Helpers

Namespace SupplierQuote.Editor
Public Class Fields
    Implements IFields

#Region "INIT"
    ''' <summary>
    ''' The configuration is only stored in _cfg here; none of the control setup below reads it.
    ''' </summary>
    Sub New(ByVal configuration As Configuration)

        _cfg = configuration

        ' The title caption is fixed at "Supplier Quote" in a 14-point white font.
        HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
           .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14.0!),
           .ForeColor = System.Drawing.Color.White,
           .Caption = "Supplier Quote"
           }

        ' The subtitle gets only a 12-point yellow font; no caption is set in this constructor.
        HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
           .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12.0!),
           .ForeColor = System.Drawing.Color.Yellow
           }

        ' Close is the only main button with a Name set, and it is neither a data action nor
        ' placed in a security group, unlike Save and Delete.
        MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
           .Name = "CancelButton",
           .Height = 29,
           .DefaultTabStop = False,
           .Caption = "&Close"
           }

        ' Save and Delete are both flagged IsDataAction and are put in the "Supplier Prices"
        ' security group right after creation.
        MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
           .Height = 29,
           .DefaultTabStop = False,
           .IsDataAction = True,
           .Caption = "&Save"
           }
        MainSaveButton.ControlPermissions.SecurityGroup = "Supplier Prices"

        MainDeleteButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
           .Height = 29,
           .DefaultTabStop = False,
           .IsDataAction = True,
           .Caption = "&Delete"
           }
        MainDeleteButton.ControlPermissions.SecurityGroup = "Supplier Prices"

        ' The active flag is not required, so its label caption has no asterisk.
        IsActiveCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox With {
           .Name = "IsActiveCheckBox",
           .Height = 23
           }
        IsActiveCheckBox.ControlPermissions.SecurityGroup = "Supplier Prices"
        ' Edit is the design permission type for the editable inputs: this check box, the stock
        ' type combo and the quote name box.
        IsActiveCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
        IsActiveCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
           .Caption = "Active?:"
           }
        IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Supplier Prices"

        ' The stock type is required, and its label caption ends in " *" to match.
        StockTypeIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {
           .Name = "StockTypeIDComboBox",
           .IsRequired = True,
           .Height = 23
           }
        StockTypeIDComboBox.ControlPermissions.SecurityGroup = "Supplier Prices"
        StockTypeIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
        StockTypeIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
           .Caption = "Stock Type: *"
           }
        StockTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Supplier Prices"

        ' The ">>" button beside the supplier box is a data action in the same security group as
        ' the save and delete buttons.
        SupplierIDSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button With {
           .Caption = ">>",
           .IsDataAction = True
           }
        SupplierIDSelector_Button.ControlPermissions.SecurityGroup = "Supplier Prices"
        SupplierIDSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
           .Name = "SupplierIDSelector",
           .IsRequired = True
           }
        SupplierIDSelector.ControlPermissions.SecurityGroup = "Supplier Prices"
        ' The supplier box gets View rather than Edit as its design permission type; the numeric
        ' supplier key itself is held in the SupplierID property.
        SupplierIDSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.View
        SupplierIDSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
           .Caption = "Supplier Name: *"
           }
        SupplierIDSelector_Label.ControlPermissions.SecurityGroup = "Supplier Prices"

        ' The quote name is required and limited to 25 characters.
        SupplierQuoteNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
           .Name = "SupplierQuoteNameTextBox",
           .IsRequired = True,
           .MaxLength = 25,
           .Height = 23
           }
        SupplierQuoteNameTextBox.ControlPermissions.SecurityGroup = "Supplier Prices"
        SupplierQuoteNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Edit
        SupplierQuoteNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
           .Caption = "Supplier Quote Name: *"
             }
        SupplierQuoteNameTextBox_Label.ControlPermissions.SecurityGroup = "Supplier Prices"

        ' The currency box is neither required nor editable by design permission (View), and has
        ' no MaxLength set.
        CurrencyCodeTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
          .Name = "CurrencyCodeTextBox",
          .Height = 23
           }
        CurrencyCodeTextBox.ControlPermissions.SecurityGroup = "Supplier Prices"
        CurrencyCodeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.View
        CurrencyCodeTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
          .Caption = "Currency Name:"
            }
        CurrencyCodeTextBox_Label.ControlPermissions.SecurityGroup = "Supplier Prices"

    End Sub

#End Region

#Region "GENERIC PRESENTATION LOGIC"

    ''' <summary>
    ''' Set once in the constructor and read-only afterwards.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region "Required Interface Fields, do not delete."

    'removal of this property procedure will cause the package to fail
    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    'removal of this property procedure will cause the package to fail
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    'removal of this property procedure will cause the package to fail
    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    'removal of this property procedure will cause the package to fail
    Public Property AppScreenID As System.Nullable(Of Integer) = 261

#End Region

#Region "Field Declaration"

    'OTHER GENERIC ITEMS
    Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button

    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

    Public Property MainDeleteButton As CloudStreet.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Starts as Nothing, so a new instance carries no quote key until one is assigned.
    ''' </summary>
    Public Property SupplierQuoteID As System.Nullable(Of Integer) = Nothing

    Public Property IsActiveCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property IsActiveCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox

    Public Property StockTypeIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property StockTypeIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox

    Public Property SupplierIDSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property SupplierIDSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property SupplierIDSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' Holds the supplier key separately from SupplierIDSelector, which only displays text.
    ''' </summary>
    Public Property SupplierID As System.Nullable(Of Integer)

    ''' <summary>
    ''' SupplierQuoteName
    ''' </summary>
    Public Property SupplierQuoteNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Required field; see the constructor for its 25-character limit.
    ''' </summary>
    Public Property SupplierQuoteNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property CurrencyCodeTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property CurrencyCodeTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

#End Region

#End Region

End Class
End Namespace
