Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security

Namespace StockTakeItem.Editor

    ''' <summary>
    ''' Builds the screen's controls. Every data control and label is placed in the "Stock Control"
    ''' security group.
    ''' </summary>
    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

#Region "Properties"

        ''' <summary>
        ''' Only the title and subtitle labels are created in the constructor.
        ''' HeaderPanelUserInfoLabel therefore stays Nothing until some other code assigns it.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Each new instance starts with 256. The property is nullable, so a caller can replace it
        ''' or set it to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 256

        ''' <summary>
        ''' The Save and Cancel buttons are plain properties and are not part of IFields. Only code
        ''' that knows this concrete class can reach them.
        ''' </summary>
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

        ''' <summary>
        ''' These three IDs start as Nothing, and the constructor never sets them.
        ''' </summary>
        Public Property LocationID As Integer?
        Public Property StocktakeID As Integer?
        Public Property StocktakeItemID As Integer?

        ''' <summary>
        ''' Each data control has a matching _Label property that holds its caption. That caption
        ''' carries the required marker described below.
        ''' </summary>
        Public Property ActualItemQtyTextBox_Label As Label
        Public Property ActualItemQtyTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property ProductIDComboBox_Label As Label
        Public Property ProductIDComboBox As ComboBox
        Public Property StockLocationIDComboBox_Label As Label
        Public Property StockLocationIDComboBox As ComboBox

#End Region

        ''' <summary>
        ''' Each control is built in a With block first, and only then are its ControlPermissions
        ''' set. Those settings can only be made on an instance that already exists.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            ' The configuration is kept before any control is built. The field setup below reads
            ' nothing from it.
            _cfg = configuration

            'FIELD SETUP

            ' Header Fields
            HeaderPanelTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(14),
                .ForeColor = Color.White,
                .Caption = "Add Unlisted Stocktake Item"
            }

            ' The subtitle has no caption here, so its text must be set later. Its yellow colour
            ' and 12-point font set it apart from the white 14-point title.
            HeaderPanelSubTitleLabel = New Label() With {
                .Font = StyleHelper.GetFont(12),
                .ForeColor = Color.Yellow
            }

            ' Main Fields
            MainCancelButton = New Button() With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' Only the Save button has IsDataAction True. The Cancel button has a Name, while this
            ' one keeps its default.
            MainSaveButton = New Button() With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            ' Save joins the Stock Control group, but Cancel is given no group. The Close button
            ' therefore falls outside that group's permission rules.
            MainSaveButton.ControlPermissions.SecurityGroup = "Stock Control"

            ' Quantity must lie between 0 and 100,000,000,000. "n0" shows no decimals and uses
            ' group separators, so 1234567 shows as 1,234,567. The largest value, formatted, is 15
            ' characters, well inside MaxLength 28.
            ActualItemQtyTextBox = New MaskedNumericTextBox(Of Decimal)() With {
                .Name = "ActualItemQtyTextBox",
                .IsRequired = True,
                .MinValue = 0,
                .MaxValue = 100000000000D,
                .MaxLength = 28,
                .FormatString = "n0",
                .Height = 23
            }
            ActualItemQtyTextBox.ControlPermissions.SecurityGroup = "Stock Control"
            ' DesignPermissionType No is set on the text box and both combos, but never on the
            ' labels or the Save button.
            ActualItemQtyTextBox.ControlPermissions.DesignPermissionType = PermissionType.No
            ' A trailing "*" in a caption marks a control set with IsRequired True.
            ActualItemQtyTextBox_Label = New Label() With {
                .Caption = "Actual Item Qty: *"
            }
            ' Each label joins the same group as its control, so a permission setting for Stock
            ' Control covers the caption and the input together.
            ActualItemQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
            ProductIDComboBox = New ComboBox() With {
                .Name = "ProductIDComboBox",
                .IsRequired = True,
                .Height = 23
            }
            ProductIDComboBox.ControlPermissions.SecurityGroup = "Stock Control"
            ProductIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.No
            ' Product and stock location combos follow the same pattern: required, in the Stock
            ' Control group, and with DesignPermissionType No.
            ProductIDComboBox_Label = New Label() With {
                .Caption = "Product: *"
            }
            ProductIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
            StockLocationIDComboBox = New ComboBox() With {
                .Name = "StockLocationIDComboBox",
                .IsRequired = True,
                .Height = 23
            }
            StockLocationIDComboBox.ControlPermissions.SecurityGroup = "Stock Control"
            StockLocationIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.No
            StockLocationIDComboBox_Label = New Label() With {
                .Caption = "Stock Location: *"
            }
            ' After this line, all six data controls and labels, plus the Save button, belong to
            ' Stock Control. The header labels and Cancel belong to no group.
            StockLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

        End Sub

    End Class

End Namespace
