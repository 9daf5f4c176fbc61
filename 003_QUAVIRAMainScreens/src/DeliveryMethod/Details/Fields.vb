' Builds, once in the constructor, every control definition the delivery method details screen
' uses and exposes each one as a property. These are the header labels, three tabs with their own
' Save and Cancel buttons, one delete button, the main tab's inputs with their captions, and two
' editable grids for per-item costs and per-band costs. Almost every control is put in the
' "Delivery Methods" security group. Grid columns are stored in Shared properties of two nested
' structures, and each grid is then given its structure's type. The constructor ends by wrapping
' the three tabs in a TabStrip and attaching key handlers that use the supplied configuration.
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security

Namespace DeliveryMethod.Details
    ''' <summary>
    ''' Apart from AppScreenID and DeliveryMethodID, every property gets its value in New. Assigning
    ''' a property later replaces the whole control object, so settings made in New, such as the
    ''' security group, do not carry over to the replacement.
    ''' </summary>
    Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields

        ''' <summary>
        ''' These three labels satisfy IFields with plain auto-properties. New assigns all three, so
        ''' they are non-null after construction unless a caller later sets one to Nothing.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

        Public Property HeaderPanelUserInfoLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' This property is nullable, but it starts at the fixed screen number rather than Nothing.
        ''' Nothing in this class reads or changes it after that.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4556

#Region "Form-Level Properties, including any lookup list variables, error flag and messages, etc"
        ' Form-level variables
        Public Property Tabs As TabStrip
        ''' <summary>
        ''' The configuration is kept only so the last step of New can pass it to
        ''' Tabs.UseCustomKeyHandlers. Because the field is ReadOnly, New is the only place it can
        ''' be assigned.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ' Tab definitions
        Public Property MainTab As Tab

        ''' <summary>
        ''' Each tab gets its own Cancel and Save pair. All three pairs are built with identical
        ''' settings and differ only in which property holds them.
        ''' </summary>
        Public Property MainCancelButton As Button

        Public Property MainSaveButton As Button

        Public Property DeliveryItemCostTab As Tab

        Public Property DeliveryItemCostCancelButton As Button

        Public Property DeliveryItemCostSaveButton As Button

        Public Property DeliveryBandCostTab As Tab

        Public Property DeliveryBandCostCancelButton As Button

        Public Property DeliveryBandCostSaveButton As Button

        ''' <summary>
        ''' There is a single delete button for the whole record rather than one per tab. Unlike the
        ''' per-tab buttons, it has the Name "Delete" and a longer caption.
        ''' </summary>
        Public Property DeleteButton As Button

        ''' <summary>
        ''' This starts as Nothing and this class never assigns it, so anything reading it sees
        ''' Nothing until outside code sets a value.
        ''' </summary>
        Public Property DeliveryMethodID As Integer? = Nothing

        ''' <summary>
        ''' This label notes that the costs are VAT-exclusive. Unlike the captions beside the
        ''' inputs, it is not given a security group.
        ''' </summary>
        Public Property ExcVAT_Label As Label
#End Region

#Region "Main Details Tab"
        ''' <summary>
        ''' No item list is assigned to this combo box here, so its choices have to be supplied
        ''' wherever the box is populated.
        ''' </summary>
        Public Property DeliveryCostTypeIDComboBox As ComboBox

        Public Property DeliveryCostTypeIDComboBox_Label As Label

        Public Property DeliveryMethodNameTextBox As NonMaskedTextBox

        Public Property DeliveryMethodNameTextBox_Label As Label

        ''' <summary>
        ''' All six cost boxes hold Decimal values. Decimal keeps currency amounts such as 0.10
        ''' exact, whereas Double stores them only approximately in binary.
        ''' </summary>
        Public Property FlatCostTextBox As MaskedNumericTextBox(Of Decimal)

        Public Property FlatCostTextBox_Label As Label

        Public Property IsActiveCheckBox As CheckBox

        Public Property IsActiveCheckBox_Label As Label

        ''' <summary>
        ''' The packing cost boxes are declared in text order, not numeric order. "UpTo12Item" sorts
        ''' before "UpTo1Item" because the character '2' comes before 'I', and New follows the same
        ''' sequence.
        ''' </summary>
        Public Property PackingCostUpTo12ItemTextBox As MaskedNumericTextBox(Of Decimal)

        Public Property PackingCostUpTo12ItemTextBox_Label As Label

        Public Property PackingCostUpTo1ItemTextBox As MaskedNumericTextBox(Of Decimal)

        Public Property PackingCostUpTo1ItemTextBox_Label As Label

        Public Property PackingCostUpTo3ItemTextBox As MaskedNumericTextBox(Of Decimal)

        Public Property PackingCostUpTo3ItemTextBox_Label As Label

        Public Property PackingCostUpTo6ItemTextBox As MaskedNumericTextBox(Of Decimal)

        Public Property PackingCostUpTo6ItemTextBox_Label As Label

        ''' <summary>
        ''' The two shipping boxes are defined exactly like the packing boxes. Only their captions
        ''' in New, first case of 12 and each subsequent case, tell them apart.
        ''' </summary>
        Public Property ShippingCostFirstBatchTextBox As MaskedNumericTextBox(Of Decimal)

        Public Property ShippingCostFirstBatchTextBox_Label As Label

        Public Property ShippingCostSubsequentBatchTextBox As MaskedNumericTextBox(Of Decimal)

        Public Property ShippingCostSubsequentBatchTextBox_Label As Label
#End Region

#Region "Delivery Item Cost Tab"
        ''' <summary>
        ''' This grid edits DeliveryItemCost rows. Its column definitions come from the structure
        ''' just below.
        ''' </summary>
        Public Property DeliveryItemCostGrid As Grid
        ''' <summary>
        ''' The structure has only Shared members and is never instantiated here; it acts as a named
        ''' holder whose type is passed to the Grid constructor. Because the members are Shared,
        ''' every Fields instance shares one set of columns, and each new Fields replaces the
        ''' previous instance's columns.
        ''' </summary>
        Friend Structure DeliveryItemCostGrid_Columns

            ''' <summary>
            ''' These six bookkeeping columns use the same names and identical settings in both
            ''' grids. Only COLUMN_ERRORBUTTON is given a width-like number and a left pin.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' The data columns take their keys from DeliveryItemCost.Fields constants, so a column
            ''' follows the data-layer name if that constant changes.
            ''' </summary>
            Public Shared Property DeliveryItemCostID As GridColumn
            Public Shared Property DeliveryMethodID As GridColumn
            Public Shared Property ProductTypeID As GridColumn
            Public Shared Property ItemCost As GridColumn

            ''' <summary>
            ''' The row delete column is declared last in this structure, after the data columns.
            ''' </summary>
            Public Shared Property DeleteButton As GridColumn
        End Structure
#End Region

#Region "Delivery Band Cost Tab"
        ''' <summary>
        ''' The band-cost grid is built the same way as the item-cost grid, but it is keyed on
        ''' DeliveryBandCost fields.
        ''' </summary>
        Public Property DeliveryBandCostGrid As Grid
        ''' <summary>
        ''' As with the item-cost columns, these Shared properties are global to the class and are
        ''' overwritten on each construction of Fields.
        ''' </summary>
        Friend Structure DeliveryBandCostGrid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property DeliveryBandCostID As GridColumn
            Public Shared Property DeliveryMethodID As GridColumn
            ''' <summary>
            ''' The quantity column is the only numeric grid column here that uses a whole-number
            ''' format instead of currency.
            ''' </summary>
            Public Shared Property MaxItemQty As GridColumn
            Public Shared Property BandCost As GridColumn

            Public Shared Property DeleteButton As GridColumn
        End Structure
#End Region

        ''' <summary>
        ''' The order of the steps matters. The configuration is stored first, each grid's columns
        ''' are assigned before that grid is created, and all three tabs exist before the TabStrip
        ''' is built from them.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            ' Only the title gets a fixed caption. It is drawn at size 14, in white, to match the
            ' user info label.
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), _
                                                    .ForeColor = Drawing.Color.White, _
                                                    .Caption = "Delivery Method Details"}

            ' The subtitle gets a font and colour here but no caption, so it shows text only once
            ' something assigns one.
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), _
                                                       .ForeColor = Drawing.Color.Yellow}

            ' The caption is built once, at construction, in the form "<display name> - <role>".
            ' If the current user changes afterwards, this label keeps the old text.
            HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, _
                                                       .AutoSize = False, _
                                                       .Font = StyleHelper.GetFont(8.25, False, False), _
                                                       .ForeColor = Drawing.Color.White, _
                                                       .TextAlignment = Drawing.ContentAlignment.TopRight}

            ' The Name "Main" must stay the same as the string passed to the TabStrip at the end
            ' of New, or that string no longer matches this tab.
            MainTab = New Tab With {.Name = "Main",
                                    .Caption = "Main Details"}
            ' Each tab is placed in the same "Delivery Methods" security group as the controls on
            ' it.
            MainTab.ControlPermissions.SecurityGroup = "Delivery Methods"

            ' All three Cancel buttons share the Name "CancelButton", so the Name alone cannot
            ' tell them apart. They are also not given IsDataAction or a security group here,
            ' unlike the Save buttons.
            MainCancelButton = New Button With {.Name = "CancelButton",
                                                .Caption = "&Cancel",
                                                .Height = 29,
                                                .DefaultTabStop = False}

            ' Each Save button is flagged IsDataAction and has no Name. Like Cancel, it is
            ' excluded from the default tab order through DefaultTabStop = False.
            MainSaveButton = New Button With {.IsDataAction = True,
                                              .Caption = "&Save",
                                              .Height = 29,
                                              .DefaultTabStop = False}
            ' Only the Save button of each pair is given the security group; its Cancel partner is
            ' left without one.
            MainSaveButton.ControlPermissions.SecurityGroup = "Delivery Methods"

            DeliveryItemCostTab = New Tab With {.Name = "DeliveryItemCost",
                                                .Caption = "Cost per Item"}
            DeliveryItemCostTab.ControlPermissions.SecurityGroup = "Delivery Methods"

            ' This pair repeats the main tab's Cancel and Save settings exactly, including the
            ' shared Name "CancelButton".
            DeliveryItemCostCancelButton = New Button With {.Name = "CancelButton",
                                                            .Caption = "&Cancel",
                                                            .Height = 29,
                                                            .DefaultTabStop = False}

            DeliveryItemCostSaveButton = New Button With {.IsDataAction = True,
                                                          .Caption = "&Save",
                                                          .Height = 29,
                                                          .DefaultTabStop = False}
            DeliveryItemCostSaveButton.ControlPermissions.SecurityGroup = "Delivery Methods"

            ' The caption "Bottle Band Cost" is what users see; the Name "DeliveryBandCost" is the
            ' tab's identifier.
            DeliveryBandCostTab = New Tab With {.Name = "DeliveryBandCost",
                                                .Caption = "Bottle Band Cost"}
            DeliveryBandCostTab.ControlPermissions.SecurityGroup = "Delivery Methods"

            DeliveryBandCostCancelButton = New Button With {.Name = "CancelButton",
                                                            .Caption = "&Cancel",
                                                            .Height = 29,
                                                            .DefaultTabStop = False}

            DeliveryBandCostSaveButton = New Button With {.IsDataAction = True,
                                                          .Caption = "&Save",
                                                          .Height = 29,
                                                          .DefaultTabStop = False}
            DeliveryBandCostSaveButton.ControlPermissions.SecurityGroup = "Delivery Methods"

            ' Unlike the Save and Cancel buttons, this one does not set DefaultTabStop, so it
            ' keeps the button's default tab behaviour.
            DeleteButton = New Button With {.Caption = "Delete Delivery Method", .Name = "Delete", .Height = 29, .IsDataAction = True}
            DeleteButton.ControlPermissions.SecurityGroup = "Delivery Methods"

            ' This combo box and the name box are the only two inputs marked IsRequired. Their
            ' labels end in " *" to match, so the flag and the asterisk need to be changed
            ' together.
            DeliveryCostTypeIDComboBox = New ComboBox With {.Name = "DeliveryCostTypeIDComboBox",
                                                            .IsRequired = True,
                                                            .Height = 23}
            DeliveryCostTypeIDComboBox.ControlPermissions.SecurityGroup = "Delivery Methods"
            ' Every input control gets DesignPermissionType Hidden in addition to the security
            ' group. The caption labels get only the security group.
            DeliveryCostTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden

            DeliveryCostTypeIDComboBox_Label = New Label With {.Caption = "Delivery Cost Type: *"}
            DeliveryCostTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Delivery Methods"

            ' The name box is the one free-text input, and 50 characters is the most it accepts.
            DeliveryMethodNameTextBox = New NonMaskedTextBox With {.Name = "DeliveryMethodNameTextBox",
                                                                   .IsRequired = True,
                                                                   .MaxLength = 50,
                                                                   .Height = 23}
            DeliveryMethodNameTextBox.ControlPermissions.SecurityGroup = "Delivery Methods"
            DeliveryMethodNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden

            DeliveryMethodNameTextBox_Label = New Label With {.Caption = "Delivery Method Name: *"}
            DeliveryMethodNameTextBox_Label.ControlPermissions.SecurityGroup = "Delivery Methods"

            ' MinValue 0 rules out negative costs. The upper bound 1,000,000,000,000 has exactly
            ' 13 digits, which matches MaxLength 13. With "c2", a value of 12.5 is shown as
            ' currency with two decimals, for example 12.50 with the culture's currency symbol.
            FlatCostTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "FlatCostTextBox",
                                                                         .MinValue = 0,
                                                                         .MaxValue = 1000000000000,
                                                                         .MaxLength = 13,
                                                                         .FormatString = "c2",
                                                                         .Height = 23}
            FlatCostTextBox.ControlPermissions.SecurityGroup = "Delivery Methods"
            FlatCostTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden

            ' This caption repeats the VAT note on the flat cost itself, separately from
            ' ExcVAT_Label.
            FlatCostTextBox_Label = New Label With {.Caption = "Flat Cost Exc VAT:"}
            FlatCostTextBox_Label.ControlPermissions.SecurityGroup = "Delivery Methods"

            ' The check box sets no IsRequired, because a check box always holds either True or
            ' False.
            IsActiveCheckBox = New CheckBox With {.Name = "IsActiveCheckBox",
                                                  .Height = 23}
            IsActiveCheckBox.ControlPermissions.SecurityGroup = "Delivery Methods"
            IsActiveCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden

            IsActiveCheckBox_Label = New Label With {.Caption = "Active?:"}
            IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Delivery Methods"

            ' This box copies the flat cost settings exactly: the range 0 to 1,000,000,000,000, a
            ' length of 13 and the "c2" format. The other packing and shipping boxes below do the
            ' same, so changing a limit means editing all six.
            PackingCostUpTo12ItemTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "PackingCostUpTo12ItemTextBox",
                                                                                      .MinValue = 0,
                                                                                      .MaxValue = 1000000000000,
                                                                                      .MaxLength = 13,
                                                                                      .FormatString = "c2",
                                                                                      .Height = 23}
            PackingCostUpTo12ItemTextBox.ControlPermissions.SecurityGroup = "Delivery Methods"
            PackingCostUpTo12ItemTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden

            PackingCostUpTo12ItemTextBox_Label = New Label With {.Caption = "Packing Cost Up To 12 Items:"}
            PackingCostUpTo12ItemTextBox_Label.ControlPermissions.SecurityGroup = "Delivery Methods"

            ' The single-item packing box has the same settings as the other packing boxes; only
            ' its Name and caption differ.
            PackingCostUpTo1ItemTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "PackingCostUpTo1ItemTextBox",
                                                                                     .MinValue = 0,
                                                                                     .MaxValue = 1000000000000,
                                                                                     .MaxLength = 13,
                                                                                     .FormatString = "c2",
                                                                                     .Height = 23}
            PackingCostUpTo1ItemTextBox.ControlPermissions.SecurityGroup = "Delivery Methods"
            PackingCostUpTo1ItemTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden

            PackingCostUpTo1ItemTextBox_Label = New Label With {.Caption = "Packing Cost Up To 1 Item:"}
            PackingCostUpTo1ItemTextBox_Label.ControlPermissions.SecurityGroup = "Delivery Methods"

            PackingCostUpTo3ItemTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "PackingCostUpTo3ItemTextBox",
                                                                                     .MinValue = 0,
                                                                                     .MaxValue = 1000000000000,
                                                                                     .MaxLength = 13,
                                                                                     .FormatString = "c2",
                                                                                     .Height = 23}
            PackingCostUpTo3ItemTextBox.ControlPermissions.SecurityGroup = "Delivery Methods"
            PackingCostUpTo3ItemTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden

            PackingCostUpTo3ItemTextBox_Label = New Label With {.Caption = "Packing Cost Up To 3 Items:"}
            PackingCostUpTo3ItemTextBox_Label.ControlPermissions.SecurityGroup = "Delivery Methods"

            PackingCostUpTo6ItemTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "PackingCostUpTo6ItemTextBox",
                                                                                     .MinValue = 0,
                                                                                     .MaxValue = 1000000000000,
                                                                                     .MaxLength = 13,
                                                                                     .FormatString = "c2",
                                                                                     .Height = 23}
            PackingCostUpTo6ItemTextBox.ControlPermissions.SecurityGroup = "Delivery Methods"
            PackingCostUpTo6ItemTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden

            PackingCostUpTo6ItemTextBox_Label = New Label With {.Caption = "Packing Cost Up To 6 Items:"}
            PackingCostUpTo6ItemTextBox_Label.ControlPermissions.SecurityGroup = "Delivery Methods"

            ShippingCostFirstBatchTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "ShippingCostFirstBatchTextBox",
                                                                                       .MinValue = 0,
                                                                                       .MaxValue = 1000000000000,
                                                                                       .MaxLength = 13,
                                                                                       .FormatString = "c2",
                                                                                       .Height = 23}
            ShippingCostFirstBatchTextBox.ControlPermissions.SecurityGroup = "Delivery Methods"
            ShippingCostFirstBatchTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden

            ' The captions give the two shipping boxes a case-based meaning: the first case of 12,
            ' and then each further case.
            ShippingCostFirstBatchTextBox_Label = New Label With {.Caption = "Shipping Cost For First Case of 12:"}
            ShippingCostFirstBatchTextBox_Label.ControlPermissions.SecurityGroup = "Delivery Methods"

            ShippingCostSubsequentBatchTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "ShippingCostSubsequentBatchTextBox",
                                                                                            .MinValue = 0,
                                                                                            .MaxValue = 1000000000000,
                                                                                            .MaxLength = 13,
                                                                                            .FormatString = "c2",
                                                                                            .Height = 23}
            ShippingCostSubsequentBatchTextBox.ControlPermissions.SecurityGroup = "Delivery Methods"
            ShippingCostSubsequentBatchTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden

            ShippingCostSubsequentBatchTextBox_Label = New Label With {.Caption = "Shipping Cost Per Subsequent Case:"}
            ShippingCostSubsequentBatchTextBox_Label.ControlPermissions.SecurityGroup = "Delivery Methods"

            ' This label gets no security group and no Name, so it is set up with fewer properties
            ' than any other control here.
            ExcVAT_Label = New Label With {.Caption = "All Costs Exc VAT"}

            ' The six bookkeeping columns are all ColumnType.Hidden with PermissionType.Editable
            ' and no security group. Their names are string literals, not data-layer constants,
            ' and the same literals are reused for the band-cost grid.
            DeliveryItemCostGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Editable,
                                                                         False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                                         Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DeliveryItemCostGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Editable,
                                                                            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                                            Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DeliveryItemCostGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Editable,
                                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                                           Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DeliveryItemCostGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Editable,
                                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                                           Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The error button column differs from its neighbours in only two ways: it passes 21
            ' where the others pass Nothing, and it is pinned to the left with Telerik's
            ' PinnedColumnPosition.Left.
            DeliveryItemCostGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Hidden, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Editable,
                                                                             False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                                             Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DeliveryItemCostGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Editable,
                                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                                           Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The two ID columns are Numeric and Editable, with no caption and no security group,
            ' which sets them apart from the captioned columns that use the "Delivery Methods"
            ' group.
            DeliveryItemCostGrid_Columns.DeliveryItemCostID = New GridColumn(DeliveryItemCost.Fields.DELIVERYITEMCOSTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Editable,
                                                                             False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                                             Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DeliveryItemCostGrid_Columns.DeliveryMethodID = New GridColumn(DeliveryItemCost.Fields.DELIVERYMETHODID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Editable,
                                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                                           Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The product type combo column ties each row to two ProductType_SimpleList fields,
            ' the ID and the name, which are passed near the end of the argument list. It carries
            ' the caption "Product Type", PermissionType.Hidden and the "Delivery Methods" group.
            DeliveryItemCostGrid_Columns.ProductTypeID = New GridColumn(DeliveryItemCost.Fields.PRODUCTTYPEID, ColumnType.Combo, "Product Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                                        False, False, True, True, Nothing, Nothing, Nothing, "Delivery Methods", ColumnSummaryType.None, Nothing, False, Nothing,
                                                                        Drawing.ContentAlignment.MiddleLeft, ProductType_SimpleList.Fields.PRODUCTTYPEID, ProductType_SimpleList.Fields.PRODUCTTYPENAME, Nothing, Nothing, Nothing, Nothing)
            ' The item cost uses the same 0 to 1,000,000,000,000 bounds as the cost text boxes. It
            ' passes "c2" in both format positions and is right-aligned so the amounts line up.
            DeliveryItemCostGrid_Columns.ItemCost = New GridColumn(DeliveryItemCost.Fields.ITEMCOST, ColumnType.Numeric, "Item Cost", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                                   False, False, False, True, Nothing, 0, 1000000000000, "Delivery Methods", ColumnSummaryType.None, Nothing, False, Nothing,
                                                                   Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

            ' The delete column is pinned to the right and shows "X". Its name is prefixed with
            ' the grid name, so unlike the bookkeeping columns it differs between the two grids.
            DeliveryItemCostGrid_Columns.DeleteButton = New GridColumn("DELIVERYITEMCOSTGRID_DELETEBUTTON", ColumnType.Button, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Hidden,
                                                                       False, True, False, False, Nothing, Nothing, Nothing, "Delivery Methods", ColumnSummaryType.None, Nothing, False, Nothing,
                                                                       Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The grid receives the structure's type rather than an instance, which is how the
            ' Shared column properties set above are handed over. Keep the column assignments
            ' ahead of this call. DELIVERYITEMCOSTID is passed again here, the same field the ID
            ' column uses.
            DeliveryItemCostGrid = New Grid("DeliveryItemCostGrid", GetType(DeliveryItemCostGrid_Columns), DeliveryItemCost.Fields.DELIVERYITEMCOSTID, PermissionType.Hidden,
                                            False, False, False, False, False, False, "Delivery Methods", True, Nothing, Nothing, Nothing, False, False)

            ' The band-cost bookkeeping columns repeat the item-cost ones argument for argument,
            ' names included.
            DeliveryBandCostGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Editable,
                                                                         False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                                         Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DeliveryBandCostGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Editable,
                                                                            False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                                            Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DeliveryBandCostGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Editable,
                                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                                           Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DeliveryBandCostGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Editable,
                                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                                           Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' As in the item-cost grid, the error button column is the only bookkeeping column
            ' pinned left and given the value 21.
            DeliveryBandCostGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Hidden, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Editable,
                                                                             False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                                             Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DeliveryBandCostGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Hidden, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Editable,
                                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                                           Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The band-cost ID and method ID columns follow the item-cost pattern, but their keys
            ' come from DeliveryBandCost.Fields.
            DeliveryBandCostGrid_Columns.DeliveryBandCostID = New GridColumn(DeliveryBandCost.Fields.DELIVERYBANDCOSTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Editable,
                                                                             False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                                             Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            DeliveryBandCostGrid_Columns.DeliveryMethodID = New GridColumn(DeliveryBandCost.Fields.DELIVERYMETHODID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Editable,
                                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing,
                                                                           Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Quantities are limited to 0 through 2,000,000,000 and formatted "n0", so 1500 is
            ' shown as a whole number with grouping, for example 1,500. The upper limit stays
            ' below Int32's maximum of 2,147,483,647.
            DeliveryBandCostGrid_Columns.MaxItemQty = New GridColumn(DeliveryBandCost.Fields.MAXITEMQTY, ColumnType.Numeric, "Max Item Qty", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                                     False, False, True, True, Nothing, 0, 2000000000, "Delivery Methods", ColumnSummaryType.None, Nothing, False, Nothing,
                                                                     Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' The band cost uses the same currency bounds and "c2" format as the item cost column.
            DeliveryBandCostGrid_Columns.BandCost = New GridColumn(DeliveryBandCost.Fields.BANDCOST, ColumnType.Numeric, "Band Cost", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden,
                                                                   False, False, False, True, Nothing, 0, 1000000000000, "Delivery Methods", ColumnSummaryType.None, Nothing, False, Nothing,
                                                                   Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

            ' The band-cost delete column matches the item-cost one apart from its grid-prefixed
            ' name.
            DeliveryBandCostGrid_Columns.DeleteButton = New GridColumn("DELIVERYBANDCOSTGRID_DELETEBUTTON", ColumnType.Button, "X", 22, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Hidden,
                                                                       False, True, False, False, Nothing, Nothing, Nothing, "Delivery Methods", ColumnSummaryType.None, Nothing, False, Nothing,
                                                                       Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' As with the item-cost grid, the columns are assigned before this line, and
            ' DELIVERYBANDCOSTID is passed again as it is for the ID column.
            DeliveryBandCostGrid = New Grid("DeliveryBandCostGrid", GetType(DeliveryBandCostGrid_Columns), DeliveryBandCost.Fields.DELIVERYBANDCOSTID, PermissionType.Hidden,
                                            False, False, False, False, False, False, "Delivery Methods", True, Nothing, Nothing, Nothing, False, False)

            ' The tabs go into the strip in list order: Main, then cost per item, then bottle band
            ' cost. The second argument "Main" must equal MainTab.Name.
            Tabs = New TabStrip(New List(Of Tab)({MainTab, DeliveryItemCostTab, DeliveryBandCostTab}), _
                                "Main")
            ' This step runs last, once the strip exists, and it is the only use of the stored
            ' configuration.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub
    End Class
End Namespace
