' Builds every control the purchase-order list screen shows, all in one constructor: header
' labels, filter-panel buttons and inputs with their caption labels, two action buttons, one tab
' and a grid. Each control is exposed as a property so other code can place it and read its
' values; nothing here lays out controls, loads data or runs a filter. Grid column definitions are
' written to shared properties of the nested Grid_Columns structure, and the Grid is then built
' from that structure's type, so those assignments come first. The configuration passed in is
' stored and handed to the tab strip at the very end.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Security.Permissions
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Silos
Imports QUAVIRA.Common.Enums
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace PurchaseOrder.List

    ''' <summary>
    ''' The constructor fills every property, so an instance is complete once New returns. The
    ''' column definitions live in shared properties, so they are not per instance: constructing
    ''' another Fields reassigns them for every instance.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Used only at the end of the constructor, for the tab strip's key handling. It is
        ''' assigned before anything else, so it is set by the time that call runs.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region " Screen Properties "

        ''' <summary>
        ''' Only these three header labels are mapped onto IFields members. Every other control is
        ''' reached only through the concrete Fields type.
        ''' </summary>
        Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' The four filter-panel buttons are created with a height of 29, the same height as the
        ''' action buttons.
        ''' </summary>
        Property FilterPanelClearButton As Button
        Property FilterPanelFilterButton As Button
        Property FilterPanelExpandedFilterLabel As Label
        Property FilterPanelCollapsedFilterLabel As Label
        Property FilterPanelCollapseButton As Button
        Property FilterPanelExpandButton As Button
        ''' <summary>
        ''' Starts with an empty caption; nothing in this class ever gives it text.
        ''' </summary>
        Property Filter_ValidationLabel As Label
        ''' <summary>
        ''' Nullable, and set to 253 by its initializer before the constructor body runs. Nothing in
        ''' this class reads or changes it afterwards.
        ''' </summary>
        Public Property AppScreenID As Integer? = 253
#End Region

#Region " Screen Tabs "
        ''' <summary>
        ''' Built last in the constructor from a list whose only item is GridTab.
        ''' </summary>
        Public Property Tabs As TabStrip
        Property GridTab As Tab
#End Region

#Region " Action Buttons "
        ''' <summary>
        ''' Both action buttons are in the "Purchases" security group. Only the add button is
        ''' flagged as a data action.
        ''' </summary>
        Property AddPurchaseOrderButton As Button
        Property ExportReportButton As Button
#End Region

#Region " Filter Panel Properties "
        ''' <summary>
        ''' Accepts whole numbers from -2,000,000,000 to 2,000,000,000, a range that lies inside
        ''' Integer's limits. It is the only filter box given placeholder text.
        ''' </summary>
        Property PurchaseOrderNoFilterTextBox As MaskedNumericTextBox(Of Integer)
        Property PurchaseOrderNoFilterTextBox_Label As Label

        Property DeliveryLocationIDFilterComboBox As ComboBox
        Property DeliveryLocationIDFilterComboBox_Label As Label

        ''' <summary>
        ''' The text box and the nullable SupplierID are separate members, and nothing here links
        ''' them. SupplierID therefore starts as Nothing whatever the box shows.
        ''' </summary>
        Property SupplierIDFilterSelector As NonMaskedTextBox
        Property SupplierID As Integer?
        ''' <summary>
        ''' The button gets the caption "&gt;&gt;" and no height or permission setting.
        ''' </summary>
        Property SupplierIDFilterSelector_Button As Button
        Property SupplierIDFilterSelector_Label As Label

        Property CurrencyIDFilterComboBox As ComboBox
        Property CurrencyIDFilterComboBox_Label As Label

        Property PurchaseByUIDFilterComboBox As ComboBox
        Property PurchaseByUIDFilterComboBox_Label As Label

        Property FilterStockTypeIDFilterComboBox As ComboBox
        Property FilterStockTypeIDFilterComboBox_Label As Label

        Property FilterOrderStatusIDFilterComboBox As ComboBox
        Property FilterOrderStatusIDFilterComboBox_Label As Label

        Property IsDeliveryCheckInFilterCheckBox As CheckBox
        Property IsDeliveryCheckInFilterCheckBox_Label As Label

        ''' <summary>
        ''' The related purchase and sales order boxes share the same range, 0 to 2,000,000,000, so
        ''' unlike the purchase-number filter they reject negative numbers.
        ''' </summary>
        Property RelatedPurchaseOrderNoFilterTextBox As MaskedNumericTextBox(Of Integer)
        Property RelatedPurchaseOrderNoFilterTextBox_Label As Label

        ''' <summary>
        ''' As with the supplier filter, the nullable RelatedPurchaseOrderLineID is kept apart from
        ''' its text box and starts as Nothing.
        ''' </summary>
        Property RelatedPurchaseOrderLineIDFilterSelector As NonMaskedTextBox
        Property RelatedPurchaseOrderLineID As Integer?
        Property RelatedPurchaseOrderLineIDFilterSelector_Button As Button
        Property RelatedPurchaseOrderLineIDFilterSelector_Label As Label

        Property RelatedSalesOrderNoFilterTextBox As MaskedNumericTextBox(Of Integer)
        Property RelatedSalesOrderNoFilterTextBox_Label As Label

        ''' <summary>
        ''' All four date pickers share the format dd/MM/yyyy, which shows the day first, and the
        ''' same lower and upper bounds.
        ''' </summary>
        Property OrderFromDateFilterDatePicker As DatePicker
        Property OrderFromDateFilterDatePicker_Label As Label

        Property OrderToDateFilterDatePicker As DatePicker
        Property OrderToDateFilterDatePicker_Label As Label

        Property DeliveryFromDateFilterDatePicker As DatePicker
        Property DeliveryFromDateFilterDatePicker_Label As Label

        Property DeliveryToDateFilterDatePicker As DatePicker
        Property DeliveryToDateFilterDatePicker_Label As Label


#End Region

        ''' <summary>
        ''' Keyed on the PURCHASEORDERID field. It is built from the Grid_Columns type only after
        ''' every column in that structure has been assigned.
        ''' </summary>
        Public Property Grid As Grid


        ''' <summary>
        ''' Creates the controls in a fixed order: header, filter-panel chrome, tab and action
        ''' buttons, filter inputs, grid columns, the grid, and finally the tab strip. The grid
        ''' comes after the column assignments, and the tab strip comes after both GridTab and the
        ''' stored configuration that it uses.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration

            ' The title caption is fixed at "Purchase Orders", the same text used for the grid
            ' tab's caption.
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False),
                .ForeColor = Drawing.Color.White,
                .Caption = "Purchase Orders"
            }

            ' Only font and colour are set here, so the subtitle has no text until other code
            ' gives it some.
            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False),
                .ForeColor = Drawing.Color.Yellow}

            ' Reads the current user once, so the caption does not follow a later change of user.
            ' Construction throws a NullReferenceException if WFSV.CurrentUser is Nothing at this
            ' point. With AutoSize off, the label keeps the size it is given, and its text sits at
            ' the top right of that area.
            HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                                                       .AutoSize = False,
                                                       .Font = StyleHelper.GetFont(8.25, False),
                                                       .ForeColor = Drawing.Color.White,
                                                       .TextAlignment = ContentAlignment.TopRight}

            ' The same "Filters" caption is used twice: here horizontally for the expanded panel,
            ' and below, with vertical text orientation, for the collapsed panel.
            FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters",
                                                             .Font = StyleHelper.GetFont(14, False),
                                                             .ForeColor = Drawing.Color.White}

            FilterPanelCollapsedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False),
                .ForeColor = Drawing.Color.White,
                .TextOrientation = Orientation.Vertical}

            ' The collapse and expand buttons are a pair, captioned "<<" and ">>".
            FilterPanelCollapseButton = New Button With {.Caption = "<<",
                                                         .Height = 29}

            FilterPanelExpandButton = New Button With {.Caption = ">>",
                                                       .Height = 29}

            ' The ampersand before a letter follows the WinForms access-key convention, marking F
            ' in "Filter" and l in "Clear" as those buttons' access keys.
            FilterPanelFilterButton = New Button With {.Caption = "&Filter",
                                                       .Height = 29}

            FilterPanelClearButton = New Button With {.Caption = "C&lear",
                                                       .Height = 29}

            ' FromArgb with three arguments makes an opaque colour of red 255, green 247 and blue
            ' 91, a pale yellow. The empty caption leaves the label blank until its text is set.
            Filter_ValidationLabel = New Label With {.Caption = "",
                                                     .Font = StyleHelper.GetFont(8, True),
                                                     .ForeColor = Drawing.Color.FromArgb(255, 247, 91)}

            ' The two filter headings and the validation label get Deny as their design
            ' permission, as most filter inputs below do. What Deny does is decided by the
            ' permission classes, not here.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Deny
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Deny
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Deny


            ' The tab's Name "Grid" is the same name passed to the TabStrip at the end. Like the
            ' buttons and the captioned columns, it is placed in the "Purchases" security group.
            GridTab = New Tab With {.Name = "Grid", .Caption = "Purchase Orders"}
            GridTab.ControlPermissions.SecurityGroup = "Purchases"

            ' Apart from caption and name, the only setting that differs from the export button is
            ' IsDataAction, which is True here and False there.
            AddPurchaseOrderButton = New Button With {.Caption = "&Add Purchase (F2)", .Name = "AddPurchaseOrder", .Height = 29, .IsDataAction = True}
            AddPurchaseOrderButton.ControlPermissions.SecurityGroup = "Purchases"

            ExportReportButton = New Button With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
            ExportReportButton.ControlPermissions.SecurityGroup = "Purchases"

            ' The "d0" format shows the number as plain digits with no group separators, so 1234
            ' displays as "1234" and -5 as "-5".
            PurchaseOrderNoFilterTextBox = New MaskedNumericTextBox(Of Integer)() With {.Name = "PurchaseOrderNoFilterTextBox", .FormatString = "d0",
                                                                                        .MinValue = -2000000000,
                                                                                        .MaxValue = 2000000000,
                                                                                        .PlaceholderText = "Super Filter", .IsFilter = True, .Height = 23}
            PurchaseOrderNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            PurchaseOrderNoFilterTextBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Purchase No:"}
            PurchaseOrderNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Deny

            ' Every filter input follows the same pattern: a named control flagged IsFilter at
            ' height 23, then a white caption label, then a design permission for both.
            DeliveryLocationIDFilterComboBox = New ComboBox() With {.Name = "DeliveryLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
            DeliveryLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            DeliveryLocationIDFilterComboBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Delivery Depot:"}
            DeliveryLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Deny

            ' The supplier selector and its label get Write, where most other filter controls get
            ' Deny.
            SupplierIDFilterSelector = New NonMaskedTextBox() With {.Name = "SupplierIDFilterSelector", .IsFilter = True, .Height = 23}
            SupplierIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Write
            SupplierIDFilterSelector_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Supplier:"}
            SupplierIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
            SupplierIDFilterSelector_Button = New Button With {.Caption = ">>"}

            CurrencyIDFilterComboBox = New ComboBox() With {.Name = "CurrencyIDFilterComboBox", .IsFilter = True, .Height = 23}
            CurrencyIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            CurrencyIDFilterComboBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Currency:"}
            CurrencyIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Deny

            PurchaseByUIDFilterComboBox = New ComboBox() With {.Name = "PurchaseByUIDFilterComboBox", .IsFilter = True, .Height = 23}
            PurchaseByUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            PurchaseByUIDFilterComboBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Purchase By:"}
            PurchaseByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Deny

            FilterStockTypeIDFilterComboBox = New ComboBox() With {.Name = "FilterStockTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            FilterStockTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            FilterStockTypeIDFilterComboBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Stock Type:"}
            FilterStockTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Deny

            FilterOrderStatusIDFilterComboBox = New ComboBox() With {.Name = "FilterOrderStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
            FilterOrderStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            FilterOrderStatusIDFilterComboBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Status:"}
            FilterOrderStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Deny

            ' The filter checkbox matches the grid's IsDeliveryCheckIn checkbox column, which uses
            ' the header "Awaiting Delivery?".
            IsDeliveryCheckInFilterCheckBox = New CheckBox() With {.Name = "IsDeliveryCheckInFilterCheckBox", .IsFilter = True, .Height = 23}
            IsDeliveryCheckInFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            IsDeliveryCheckInFilterCheckBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Awaiting Delivery Only?:"}
            IsDeliveryCheckInFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Deny

            ' It has no placeholder text, and its minimum of 0 differs from the purchase-number
            ' filter's negative lower bound.
            RelatedPurchaseOrderNoFilterTextBox = New MaskedNumericTextBox(Of Integer)() With {.Name = "RelatedPurchaseOrderNoFilterTextBox", .FormatString = "d0", .MinValue = 0, .MaxValue = 2000000000, .IsFilter = True, .Height = 23}
            RelatedPurchaseOrderNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            RelatedPurchaseOrderNoFilterTextBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Delivery for PO No:"}
            RelatedPurchaseOrderNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Deny

            ' The related-line selector and its label get Write, the same as the supplier
            ' selector.
            RelatedPurchaseOrderLineIDFilterSelector = New NonMaskedTextBox() With {.Name = "RelatedPurchaseOrderLineIDFilterSelector", .IsFilter = True, .Height = 23}
            RelatedPurchaseOrderLineIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Write
            RelatedPurchaseOrderLineIDFilterSelector_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Duty Only PO for POL No:"}
            RelatedPurchaseOrderLineIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Write
            RelatedPurchaseOrderLineIDFilterSelector_Button = New Button With {.Caption = ">>"}
            ' It is the only filter control given ReadOnly.
            RelatedPurchaseOrderLineIDFilterSelector_Button.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' Same range and format as the related purchase order box: 0 to 2,000,000,000, shown
            ' as plain digits.
            RelatedSalesOrderNoFilterTextBox = New MaskedNumericTextBox(Of Integer)() With {.Name = "RelatedSalesOrderNoFilterTextBox", .FormatString = "d0", .MinValue = 0, .MaxValue = 2000000000, .IsFilter = True, .Height = 23}
            RelatedSalesOrderNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Deny
            RelatedSalesOrderNoFilterTextBox_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Related SO No:"}
            RelatedSalesOrderNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Deny

            ' MinValue and MaxValue are written as strings in the same day-first order as
            ' FormatString. How those strings become dates is decided by DatePicker.
            OrderFromDateFilterDatePicker = New DatePicker() With {.Name = "OrderFromDateFilterDatePicker", .FormatString = "dd/MM/yyyy",
                                                                   .MinValue = "01/01/1900",
                                                                   .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
            OrderFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Deny
            OrderFromDateFilterDatePicker_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Order Date From:"}
            OrderFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Deny

            OrderToDateFilterDatePicker = New DatePicker() With {.Name = "OrderToDateFilterDatePicker", .FormatString = "dd/MM/yyyy",
                                                                 .MinValue = "01/01/1900",
                                                                 .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
            OrderToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Deny
            OrderToDateFilterDatePicker_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Order Date To:"}
            OrderToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Deny

            DeliveryFromDateFilterDatePicker = New DatePicker() With {.Name = "DeliveryFromDateFilterDatePicker", .FormatString = "dd/MM/yyyy",
                                                                    .MinValue = "01/01/1900",
                                                                    .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
            DeliveryFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Deny
            DeliveryFromDateFilterDatePicker_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Delivery Date From:"}
            DeliveryFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Deny

            DeliveryToDateFilterDatePicker = New DatePicker() With {.Name = "DeliveryToDateFilterDatePicker", .FormatString = "dd/MM/yyyy",
                                                                    .MinValue = "01/01/1900",
                                                                    .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
            DeliveryToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Deny
            DeliveryToDateFilterDatePicker_Label = New Label With {.ForeColor = Drawing.Color.White, .Caption = "Delivery Date To:"}
            DeliveryToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Deny

            ' All six COLUMN_* entries are TextBox columns with no caption, ReadOnly permission
            ' and no security group. Only COLUMN_ERRORBUTTON differs: it is pinned to the left and
            ' passes 21 as its fourth argument, where the others pass Nothing.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.TextBox, Nothing, 21, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The ID columns are Numeric, ReadOnly, captionless and have no security group, unlike
            ' the captioned columns from PurchaseOrderNoText onward. Their names come from the
            ' PurchaseOrder_List.Fields constants, which also supply the grid's key,
            ' PURCHASEORDERID.
            Grid_Columns.CurrencyID = New GridColumn(PurchaseOrder_List.Fields.CURRENCYID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DeliveryLocationID = New GridColumn(PurchaseOrder_List.Fields.DELIVERYLOCATIONID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FilterOrderStatusID = New GridColumn(PurchaseOrder_List.Fields.FILTERORDERSTATUSID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FilterStockTypeID = New GridColumn(PurchaseOrder_List.Fields.FILTERSTOCKTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PurchaseByUID = New GridColumn(PurchaseOrder_List.Fields.PURCHASEBYUID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PurchaseOrderID = New GridColumn(PurchaseOrder_List.Fields.PURCHASEORDERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PurchaseOrderNo = New GridColumn(PurchaseOrder_List.Fields.PURCHASEORDERNO, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.RelatedPurchaseOrderLineID = New GridColumn(PurchaseOrder_List.Fields.RELATEDPURCHASEORDERLINEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.RelatedPurchaseOrderNo = New GridColumn(PurchaseOrder_List.Fields.RELATEDPURCHASEORDERNO, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StockTypeID = New GridColumn(PurchaseOrder_List.Fields.STOCKTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SupplierID = New GridColumn(PurchaseOrder_List.Fields.SUPPLIERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(PurchaseOrder_List.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' From here the captioned columns are Write, with the "Purchases" security group. The
            ' eleventh argument holds a number only for some TextBox columns: 21 here, then 4, 25,
            ' 50, 50, 25 and 3 below.
            Grid_Columns.PurchaseOrderNoText = New GridColumn(PurchaseOrder_List.Fields.PURCHASEORDERNOTEXT, ColumnType.TextBox, "Order No", Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 21, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf splits a header over two lines. "dd MMM yyyy" shows a two-digit day, the
            ' abbreviated month name and a four-digit year. OrderDateTime below adds a 24-hour
            ' "HH:mm" and is wider, 140 against 90.
            Grid_Columns.ScheduledDeliveryDate = New GridColumn(PurchaseOrder_List.Fields.SCHEDULEDDELIVERYDATE, ColumnType.TextBox, "Scheduled" & vbCrLf & "Delivery", 90, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            Grid_Columns.OrderDateTime = New GridColumn(PurchaseOrder_List.Fields.ORDERDATETIME, ColumnType.TextBox, "Order" & vbCrLf & "Date", 140, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
            ' Unlike the other date columns, it has no caption, format or security group and is
            ' ReadOnly, matching the ID columns above.
            Grid_Columns.ConfirmedDateTime = New GridColumn(PurchaseOrder_List.Fields.CONFIRMEDDATETIME, ColumnType.TextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The eleventh argument here is 4, the smallest among the text columns except
            ' CurrencyCode's 3.
            Grid_Columns.PurchaseByUserInitials = New GridColumn(PurchaseOrder_List.Fields.PURCHASEBYUSERINITIALS, ColumnType.TextBox, "Purchase By", Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 4, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StockTypeName = New GridColumn(PurchaseOrder_List.Fields.STOCKTYPENAME, ColumnType.TextBox, "Stock Type", Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 25, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DeliveryLocationName = New GridColumn(PurchaseOrder_List.Fields.DELIVERYLOCATIONNAME, ColumnType.TextBox, "Delivery Depot", Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SupplierName = New GridColumn(PurchaseOrder_List.Fields.SUPPLIERNAME, ColumnType.TextBox, "Supplier", Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 50, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.OrderStatusName = New GridColumn(PurchaseOrder_List.Fields.ORDERSTATUSNAME, ColumnType.TextBox, "Status", Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 25, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only CheckBox column. It is centred, like the two date columns.
            Grid_Columns.IsDeliveryCheckIn = New GridColumn(PurchaseOrder_List.Fields.ISDELIVERYCHECKIN, ColumnType.CheckBox, "Awaiting" & vbCrLf & "Delivery?", 60, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.CurrencyCode = New GridColumn(PurchaseOrder_List.Fields.CURRENCYCODE, ColumnType.TextBox, "Currency", Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, 3, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only column with a summary. ColumnSummaryType.Sum uses the same pattern as the
            ' display format, so 1234567.5 shows as "1,234,567.50" in a culture with comma
            ' grouping and a point decimal. "n2" also gives two decimals with group separators.
            Grid_Columns.TotalIncCreditExcVAT = New GridColumn(PurchaseOrder_List.Fields.TOTALINCCREDITEXCVAT, ColumnType.Numeric, "Total" & vbCrLf & "Inc Credit", 90, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "Purchases", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' Same width, alignment and formats as the total column, but with no summary.
            Grid_Columns.TotalUnallocatedAmt = New GridColumn(PurchaseOrder_List.Fields.TOTALUNALLOCATEDAMT, ColumnType.Numeric, "Unallocated" & vbCrLf & "Amt", 90, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' A custom format made only of # places writes no digits for zero, so 0 displays blank
            ' here, while "d0" turns it into "0".
            Grid_Columns.RelatedSalesOrderNo = New GridColumn(PurchaseOrder_List.Fields.RELATEDSALESORDERNO, ColumnType.Numeric, "Related Sales" & vbCrLf & "Order No", 60, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#################", "d0", Nothing)
            ' Both button columns are pinned to the right, get Deny and are in "Purchases". Their
            ' names are fixed strings rather than PurchaseOrder_List.Fields constants.
            Grid_Columns.ViewPurchaseOrderLine_AnalysisButton = New GridColumn("GRID_VIEWPURCHASEORDERLINE_ANALYSISBUTTON", ColumnType.Button, "Purchase Analysis >>", 148, PinnedColumnPosition.Right, PermissionType.Deny, False, False, False, False, Nothing, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' It differs from the analysis button in caption, width and the first Boolean
            ' argument. That argument is True here and False in every other column.
            Grid_Columns.EditPurchaseOrderButton = New GridColumn("GRID_EDITPURCHASEORDERBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Deny, True, False, False, False, Nothing, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' GetType(Grid_Columns) hands the grid the structure whose shared properties were just
            ' filled, so every column is already assigned when the grid receives the type.
            ' PURCHASEORDERID names the key field, and the permission, flags and "Purchases" group
            ' follow.
            Grid = New Grid("Grid", GetType(Grid_Columns), PurchaseOrder_List.Fields.PURCHASEORDERID, PermissionType.Deny, False, False, True, False, False, False, "Purchases", False, Nothing, Nothing, Nothing, False, False)

            ' The list holds only GridTab, and the second argument "Grid" matches the Name given
            ' to GridTab.
            Tabs = New TabStrip(New System.Collections.Generic.List(Of Tab)({GridTab}), "Grid")
            ' Passes the configuration stored at the top of the constructor, which is why _cfg
            ' must be assigned before this point.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

#Region " Grid Properties : To Enable Intellisense on Grid columns "

        ''' <summary>
        ''' Allows IntelliSense for Grid columns from 'Grid.Columns"
        ''' </summary>
        ''' <remarks></remarks>
        Friend Structure Grid_Columns

            ''' <summary>
            ''' Shared properties, so every Fields instance reads and writes the same column
            ''' objects, and each run of the constructor replaces all of them.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' A property added here but not assigned in the constructor stays Nothing until some
            ''' code assigns it.
            ''' </summary>
            Public Shared Property CurrencyID As GridColumn
            Public Shared Property DeliveryLocationID As GridColumn
            Public Shared Property FilterOrderStatusID As GridColumn
            Public Shared Property FilterStockTypeID As GridColumn
            Public Shared Property PurchaseByUID As GridColumn
            Public Shared Property PurchaseOrderID As GridColumn
            Public Shared Property PurchaseOrderNo As GridColumn
            Public Shared Property RelatedPurchaseOrderLineID As GridColumn
            Public Shared Property RelatedPurchaseOrderNo As GridColumn
            Public Shared Property StockTypeID As GridColumn
            Public Shared Property SupplierID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            ''' <summary>
            ''' The properties from here on match the captioned display columns and the two button
            ''' columns. The ones above hold the captionless, ReadOnly status and ID columns.
            ''' </summary>
            Public Shared Property PurchaseOrderNoText As GridColumn
            Public Shared Property ScheduledDeliveryDate As GridColumn
            Public Shared Property OrderDateTime As GridColumn
            Public Shared Property ConfirmedDateTime As GridColumn
            Public Shared Property PurchaseByUserInitials As GridColumn
            Public Shared Property StockTypeName As GridColumn
            Public Shared Property DeliveryLocationName As GridColumn
            Public Shared Property SupplierName As GridColumn
            Public Shared Property OrderStatusName As GridColumn
            Public Shared Property IsDeliveryCheckIn As GridColumn
            Public Shared Property CurrencyCode As GridColumn
            Public Shared Property TotalIncCreditExcVAT As GridColumn
            Public Shared Property TotalUnallocatedAmt As GridColumn
            Public Shared Property RelatedSalesOrderNo As GridColumn
            Public Shared Property ViewPurchaseOrderLine_AnalysisButton As GridColumn
            Public Shared Property EditPurchaseOrderButton As GridColumn

        End Structure


#End Region


    End Class

End Namespace
