' Builds, in one constructor, the set of controls an add-stock editor screen uses: header title
' and subtitle labels, Close and Save buttons, and required inputs for depot, product, actual
' quantity, notes and stock location, each with its caption label. Every input, every input label
' and the Save button are placed in the "Stock Control" security group, and every input is also
' given a ReadOnly design permission type. The controls are only created and configured here. ID
' properties such as ClientID, CurrentStockID and StockTypeID start empty and are left for other
' code to fill.
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Buttons
Imports QUAVIRA.Common.BO
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces

Namespace Stock_Add.Editor

    Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields

        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        Public Property AppScreenID As Integer? = 290

        Public Property MainSaveButton As Button

        Public Property MainCancelButton As Button

        ''' <summary>
        ''' Starts as Nothing and the constructor never sets it, as with CurrentStockID and
        ''' StockTypeID below, so code reading these must allow for an empty value.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing

        Public Property CurrentStockID As Integer? = Nothing

        Public Property StockTypeID As Integer? = Nothing

        Public Property LocationIDComboBox_Label As Label

        Public Property LocationIDComboBox As ComboBox

        Public Property ProductIDComboBox_Label As Label

        Public Property ProductIDComboBox As ComboBox


        Public Property StockQtyTextBox_Label As Label

        Public Property StockQtyTextBox As MaskedNumericTextBox(Of Decimal)

        Public Property NotesTextBox_Label As Label

        Public Property NotesTextBox As NonMaskedTextBox

        Public Property StockLocationIDComboBox_Label As Label

        Public Property StockLocationIDComboBox As ComboBox


        Public Sub New(configuration As Configuration)
            Me._cfg = configuration

            ' The title caption is fixed here. The yellow subtitle label is created without a
            ' caption and HeaderPanelUserInfoLabel is not created in this constructor, so both
            ' depend on later assignment.
            Me.HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14),
                                                       .ForeColor = Color.White,
                                                       .Caption = "Add Unlisted Stock"}

            Me.HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12),
                .ForeColor = Color.Yellow}


            ' Unlike Save, the Close button gets no security group, so the Stock Control settings
            ' below do not apply to it. Its control name is CancelButton while the property is
            ' MainCancelButton.
            Me.MainCancelButton = New Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' Save is flagged as a data action and, on the next line, bound to the same Stock
            ' Control group as the inputs it submits.
            Me.MainSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            Me.MainSaveButton.ControlPermissions.SecurityGroup = "Stock Control"


            ' Each input follows one pattern. IsRequired is set and its label caption ends in an
            ' asterisk to show that. Both input and label join Stock Control, and the input is
            ' also given a ReadOnly design permission type.
            Me.LocationIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With
            {
                .Name = "LocationIDComboBox",
                .IsRequired = True,
                .Height = 23
            }
            Me.LocationIDComboBox.ControlPermissions.SecurityGroup = "Stock Control"
            Me.LocationIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.LocationIDComboBox_Label = New Label With {.Caption = "Depot: *"}
            Me.LocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Control"


            Me.ProductIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With
            {
                .Name = "ProductIDComboBox",
                .IsRequired = True,
                .Height = 23
            }
            Me.ProductIDComboBox.ControlPermissions.SecurityGroup = "Stock Control"
            Me.ProductIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.ProductIDComboBox_Label = New Label With {.Caption = "Product: *"}
            Me.ProductIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Control"


            ' Accepts 0 up to 100000000000 (one hundred billion), and MaxLength 28 caps the typed
            ' text. The n0 format shows whole numbers with group separators and no decimals, so
            ' 1234567 displays as 1,234,567 under a culture that groups with commas.
            Me.StockQtyTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "StockQtyTextBox",
                                                                            .IsRequired = True,
                                                                            .MinValue = 0,
                                                                            .MaxValue = 100000000000D,
                                                                            .MaxLength = 28,
                                                                            .FormatString = "n0",
                                                                            .Height = 23}
            Me.StockQtyTextBox.ControlPermissions.SecurityGroup = "Stock Control"
            Me.StockQtyTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            Me.StockQtyTextBox_Label = New Label With {.Caption = "Actual Qty: *"}
            Me.StockQtyTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"

            ' Notes are required too, multi-line and capped at 500 characters, yet given the same
            ' height of 23 as the single-line inputs.
            Me.NotesTextBox = New NonMaskedTextBox With {.Name = "NotesTextBox",
                                                         .IsRequired = True,
                                                         .MaxLength = 500,
                                                         .IsMultiLine = True,
                                                         .Height = 23}
            Me.NotesTextBox.ControlPermissions.SecurityGroup = "Stock Control"
            Me.NotesTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            Me.NotesTextBox_Label = New Label With {.Caption = "Notes: *"}
            Me.NotesTextBox_Label.ControlPermissions.SecurityGroup = "Stock Control"


            ' This is a separate required list from LocationIDComboBox, and SCREENDATA keeps a
            ' distinct cache entry for each of the two lists.
            Me.StockLocationIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With
            {
                .Name = "StockLocationIDComboBox",
                .IsRequired = True,
                .Height = 23
            }
            Me.StockLocationIDComboBox.ControlPermissions.SecurityGroup = "Stock Control"
            Me.StockLocationIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

            Me.StockLocationIDComboBox_Label = New Label With {.Caption = "Stock Location: *"}
            Me.StockLocationIDComboBox_Label.ControlPermissions.SecurityGroup = "Stock Control"
        End Sub

    End Class

End Namespace
