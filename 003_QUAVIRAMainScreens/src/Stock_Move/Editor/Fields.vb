' Holds the stock-move editor's state: plain values for the IDs and notes of the stock row being
' moved, plus the header labels, buttons, field labels and input controls, which the constructor
' creates. The save button and every field control and label go into the "Stock Control" security
' group. The three name boxes are read-only by design permission, while the quantity box and the
' destination combo are editable and required. DataBinder reads and writes these members through
' Configuration.Fields.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Extensions.Public
Imports CloudStreet.WinForms.Helpers
Imports QUAVIRA.Common.DAL.Framework
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Helpers
Imports QUAVIRA.Common.Helpers.RENNONOR
Imports QUAVIRA.Common.Structures

Namespace Stock_Move.Editor
Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration

#Region "Standard Fields"
    Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

	Property AppScreenID As Integer? = 292
    Property MainSaveButton As Button
    Property MainCancelButton As Button
#End Region

    ''' <summary>
    ''' These values have no control. DataBinder.RefreshControls fills them from the current-stock
    ''' row, and Main_Save passes them to the stock-move procedure; CurrentStockID also receives the
    ''' procedure's return value after a save.
    ''' </summary>
    Property ClientID As Integer? = Nothing
    Property CurrentStockID As Integer? = Nothing
    Property FromStockLocationID As Integer? = Nothing
    Property LocationID As Integer? = Nothing
    Property Notes As String = Nothing
    Property ProductID As Integer? = Nothing
    Property StockTypeID As Integer? = Nothing
    Property LocationNameTextBox_Label As Label
    Property LocationNameTextBox As NonMaskedTextBox
    Property ProductFullNameTextBox_Label As Label
    Property ProductFullNameTextBox As NonMaskedTextBox
    Property StockLocationNameTextBox_Label As Label
    Property StockLocationNameTextBox As NonMaskedTextBox
    Property StockQtyTextBox_Label As Label
    Property StockQtyTextBox As MaskedNumericTextBox(Of Decimal)
    Property ToStockLocationIDComboBox_Label As Label
    Property ToStockLocationIDComboBox As ComboBox

    Public Sub New(configuration As Configuration)

        _cfg = configuration

#Region "Standard Fields"
        HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14),
                .ForeColor = Drawing.Color.White,
                .Caption = "Move Stock"
            }
        ' The subtitle is given a font and colour but no caption here.
        HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12),
                .ForeColor = Drawing.Color.Yellow
            }

        MainCancelButton = New Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

        ' Save is placed in the Stock Control security group below; Close is not.
        MainSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
        MainSaveButton.ControlPermissions.SecurityGroup = "Stock Control"

#End Region

        'Depot (LocationID)
        LocationNameTextBox = New NonMaskedTextBox With {.Name = "LocationNameTextBox", .Height = 23}
        LocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        ' A Disabled design permission makes this box and the product and from-location name boxes
        ' read-only; RefreshControls fills their text from the current-stock row.
        LocationNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
        LocationNameTextBox_Label = New Label With {.Caption = "Depot:"}
        LocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

        'ProductID
        ProductFullNameTextBox = New NonMaskedTextBox With {.Name = "ProductFullNameTextBox", .Height = 23}
        ProductFullNameTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        ProductFullNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
        ProductFullNameTextBox_Label = New Label With {.Caption = "Product:"}
        ProductFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

        'StockLocation From
        StockLocationNameTextBox = New NonMaskedTextBox With {.Name = "StockLocationNameTextBox", .Height = 23}
        StockLocationNameTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        StockLocationNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
        StockLocationNameTextBox_Label = New Label With {.Caption = "Stock Location From:"}
        StockLocationNameTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

        'Qty
        StockQtyTextBox = New MaskedNumericTextBox(Of Decimal)() With {
                .Name = "StockQtyTextBox",
                .IsRequired = True,
                .MinValue = 0,
                .MaxValue = 100000000000D,
                .MaxLength = 28,
                .FormatString = "n0",
                .Height = 23
            }
        ' Main_PreSave checks the value against MinValue 0. "n0" is the standard .NET format for a
        ' number with group separators and no decimals, so 1234567 displays as 1,234,567. MaxValue
        ' caps entry at 100000000000.
        StockQtyTextBox.ControlPermissions.SecurityGroup = "Stock Control"
        ' An Enabled design permission leaves the quantity editable, unlike the three name boxes.
        StockQtyTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        StockQtyTextBox_Label = New Label With {.Caption = "Qty: *"}
        StockQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

        'StockLocation To
        ToStockLocationIDComboBox = New ComboBox With {
                .Name = "ToStockLocationIDComboBox",
                .IsRequired = True,
                .Height = 23
            }
        ToStockLocationIDComboBox.ControlPermissions.SecurityGroup = "Stock Control"
        ' The design permission is Enabled, but RefreshControls sets the dependency permission to
        ' Disabled when there is no LocationID. The combo's SelectedValue is the destination that
        ' Main_Save sends.
        ToStockLocationIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        ToStockLocationIDComboBox_Label = New Label With {.Caption = "Stock Location To: *"}
        ToStockLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

    End Sub

End Class
End Namespace
