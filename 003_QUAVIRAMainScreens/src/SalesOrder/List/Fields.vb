' Creates every control and grid column for the sales order list screen and exposes them as
' properties for other code to lay out and wire up. The class has no event handling or data access
' of its own. Everything is created in the constructor, in this order: header labels, the filter
' panel's title labels and buttons, one input plus caption label per filter criterion, the action
' buttons, the grid columns, the grid and finally the tab strip. Column definitions live in shared
' properties of the nested Grid_Columns structure. They are all assigned before the Grid is
' constructed from that type. The Configuration passed in is kept only to hand to the tab strip's
' key handling.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports Telerik.WinControls.UI
Imports QUAVIRA.Common.DAL.Silos

Namespace SalesOrder.List


''' <summary>
''' Has no behaviour beyond construction. Every property is a public auto-property, so callers can
''' read or replace any control after the constructor has run.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Kept from the constructor argument and read once, when the tab strip's custom key handlers
    ''' are installed at the end of the constructor. No other member of the class uses it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Builds all controls in one pass. Any property not assigned here stays Nothing: ClientID, for
    ''' instance, starts with no value. AppScreenID is the exception, because its initializer runs
    ''' before this body.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration

        ' Header
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Sales Orders"}
        ' The subtitle label is created with no caption, so it shows nothing until some other code
        ' gives it text.
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        ' The caption is built once from the current user as display name, a spaced hyphen, then
        ' role. It is not refreshed afterwards. AutoSize is off, so the TopRight alignment works
        ' inside a fixed box whose width must come from the layout code.
        HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        ' Filter
        FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White}
        ' The expanded and collapsed titles carry the same "Filters" text and font. The collapsed
        ' one differs only in its vertical text orientation, and it pairs with the "<<" and ">>"
        ' buttons below.
        FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
        ' In the WinForms ampersand convention the letter after & becomes the access key, so
        ' Filter and Clear answer to Alt+F and Alt+L. The grid buttons further down claim D, A and
        ' X, so a new caption should pick a letter not already taken.
        FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
        ' Starts with an empty caption, so it shows no text until a message is assigned. The
        ' three-argument FromArgb overload reads its bytes as red, green and blue and makes the
        ' colour fully opaque.
        Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(&HFF, &HF7, &H5B)}
        ' These three labels get a Visible design permission but, unlike the tab and action
        ' buttons below, no security group.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Visible
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Visible
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Visible

        ' Grid
        GridTab = New Tab With {.Name = "Grid", .Caption = "Sales Orders"}
        ' The tab, the three action buttons, most grid columns and the grid itself all name the
        ' same "Sales" security group string. A rename has to be made in every one of these places
        ' to keep them consistent.
        GridTab.ControlPermissions.SecurityGroup = "Sales"
        ' IsDataAction is True for both add buttons and False for the export button. The Name
        ' values drop the "Button" suffix of the property names.
        AddSalesOrderButton = New Button With {.Caption = "A&dd Sales Order (F2)", .Name = "AddSalesOrder", .Height = 29, .IsDataAction = True}
        AddSalesOrderButton.ControlPermissions.SecurityGroup = "Sales"
        AddSalesOrder_GenerateButton = New Button With {.Caption = "Gener&ate Sales Order (F4)", .Name = "AddSalesOrder_Generate", .Height = 29, .IsDataAction = True}
        AddSalesOrder_GenerateButton.ControlPermissions.SecurityGroup = "Sales"
        ExportReportButton = New Button With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
        ExportReportButton.ControlPermissions.SecurityGroup = "Sales"

        ' MinValue and MaxValue are decimals (D suffix) of plus or minus two thousand million.
        ' Both lie inside Integer's range of about plus or minus 2,147,483,647, so any value the
        ' box accepts fits the Of Integer type without overflow. The "d0" format shows plain
        ' digits with no group separators, so 12345 stays "12345".
        SalesOrderNoFilterTextBox = New MaskedNumericTextBox(Of Integer) With
                                                        {.Name = "SalesOrderNoFilterTextBox",
                                                         .FormatString = "d0",
                                                         .MinValue = -2000000000D,
                                                         .MaxValue = 2000000000D,
                                                         .PlaceholderText = "Super Filter",
                                                         .IsFilter = True,
                                                         .Height = 23
                                                        }
        ' Each filter input and its caption label get their own Visible design permission. Every
        ' filter below repeats this input-plus-label pattern, so adding a filter means creating
        ' both controls and setting both permissions.
        SalesOrderNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
        SalesOrderNoFilterTextBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Sale No:"}
        SalesOrderNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

        ' Uses the same bounds and format as the sale number box but sets no placeholder text.
        ' Only the sale number and client PO reference boxes show "Super Filter".
        WooCommerceNoFilterTextBox = New MaskedNumericTextBox(Of Integer) With
                                                        {.Name = "WooCommerceNoFilterTextBox",
                                                         .FormatString = "d0",
                                                         .MinValue = -2000000000D,
                                                         .MaxValue = 2000000000D,
                                                         .IsFilter = True,
                                                         .Height = 23
                                                        }
        WooCommerceNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
        WooCommerceNoFilterTextBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Web Order No:"}
        WooCommerceNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

        ' A free-text filter. Unlike the numeric boxes it has no mask, range or format, so any
        ' text the user types is accepted as it stands.
        ClientPORefFilterTextBox = New NonMaskedTextBox With
                                    {.Name = "ClientPORefFilterTextBox",
                                     .PlaceholderText = "Super Filter",
                                     .IsFilter = True,
                                     .Height = 23
                                    }
        ClientPORefFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
        ClientPORefFilterTextBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Client PO Ref:"}
        ClientPORefFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible


        ' Combo boxes are created with no items, and nothing in this class fills them, so their
        ' lists must be supplied from outside before they can narrow a search.
        FilterSaleLocationIDFilterComboBox = New ComboBox With
                                             {.Name = "FilterSaleLocationIDFilterComboBox",
                                              .IsFilter = True,
                                              .Height = 23
                                             }
        FilterSaleLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
        FilterSaleLocationIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Sale Depot:"}
        FilterSaleLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible


        ' Unlike every other filter input, this box and its label use DisabledEntry rather than
        ' Visible. It also comes with a ">>" button and a separate nullable ClientID property,
        ' which starts as Nothing.
        ClientIDFilterSelector = New NonMaskedTextBox With
                                 {.Name = "ClientIDFilterSelector",
                                  .IsFilter = True,
                                  .Height = 23
                                 }
        ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.DisabledEntry
        ClientIDFilterSelector_Label = New Label With {.ForeColor = Color.White, .Caption = "Client:"}
        ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.DisabledEntry
        ClientIDFilterSelector_Button = New Button With {.Caption = ">>"}

        ' CDate parses with the current culture. Because both bounds use 01 for day and month,
        ' they read the same in day-first and month-first cultures and do not shift between
        ' locales. The "dd/MM/yyyy" display format is fixed and always shows the day first.
        OrderFromDateFilterDatePicker = New DatePicker With
                                        {.Name = "OrderFromDateFilterDatePicker",
                                         .FormatString = "dd/MM/yyyy",
                                         .MinValue = CDate("01/01/1900"),
                                         .MaxValue = CDate("01/01/2050"),
                                         .IsFilter = True,
                                         .Height = 23
                                        }
        OrderFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Visible
        OrderFromDateFilterDatePicker_Label = New Label With {.ForeColor = Color.White, .Caption = "Order Date From:"}
        OrderFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible
        ' The from and to pickers are independent controls. Nothing in this class prevents the
        ' "to" date being earlier than the "from" date, so any such check lives outside it.
        OrderToDateFilterDatePicker = New DatePicker With
                                        {.Name = "OrderToDateFilterDatePicker",
                                         .FormatString = "dd/MM/yyyy",
                                         .MinValue = CDate("01/01/1900"),
                                         .MaxValue = CDate("01/01/2050"),
                                         .IsFilter = True,
                                         .Height = 23
                                        }
        OrderToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Visible
        OrderToDateFilterDatePicker_Label = New Label With {.ForeColor = Color.White, .Caption = "Order Date To:"}
        OrderToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

        ' The client type combo corresponds to the hidden ClientTypeID grid column defined further
        ' down.
        ClientTypeIDFilterComboBox = New ComboBox With {.Name = "ClientTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        ClientTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
        ClientTypeIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Client Type:"}
        ClientTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

        ' The account manager and sale-by combos have names ending in UID. They correspond to the
        ' hidden AccountManagerUID and SaleByUID grid columns, which are separate from the visible
        ' SaleByUserInitials column.
        AccountManagerUIDFilterComboBox = New ComboBox With {.Name = "AccountManagerUIDFilterComboBox", .IsFilter = True, .Height = 23}
        AccountManagerUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
        AccountManagerUIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Account Manager:"}
        AccountManagerUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible
        SaleByUIDFilterComboBox = New ComboBox With {.Name = "SaleByUIDFilterComboBox", .IsFilter = True, .Height = 23}
        SaleByUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
        SaleByUIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Sale By:"}
        SaleByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

        ' The status, stock type and payment type combos correspond to hidden ID columns. Each
        ' also has a visible name column in the grid (OrderStatusName, StockTypeName,
        ' PaymentMethodName).
        FilterOrderStatusIDFilterComboBox = New ComboBox With {.Name = "FilterOrderStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
        FilterOrderStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
        FilterOrderStatusIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Status:"}
        FilterOrderStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible
        StockTypeIDFilterComboBox = New ComboBox With {.Name = "StockTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        StockTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
        StockTypeIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Stock Type:"}
        StockTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible
        PaymentMethodIDFilterComboBox = New ComboBox With {.Name = "PaymentMethodIDFilterComboBox", .IsFilter = True, .Height = 23}
        PaymentMethodIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
        PaymentMethodIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Payment Type:"}
        PaymentMethodIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

        ' Uses the same bounds and format as the order date range. Its label says actual dispatch
        ' date, which is a different value from the grid's Scheduled Dispatch column.
        DispatchFromDateFilterDatePicker = New DatePicker With
                                        {.Name = "DispatchFromDateFilterDatePicker",
                                         .FormatString = "dd/MM/yyyy",
                                         .MinValue = CDate("01/01/1900"),
                                         .MaxValue = CDate("01/01/2050"),
                                         .IsFilter = True,
                                         .Height = 23
                                        }
        DispatchFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Visible
        DispatchFromDateFilterDatePicker_Label = New Label With {.ForeColor = Color.White, .Caption = "Actual Dispatch Date From:"}
        DispatchFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible
        DispatchToDateFilterDatePicker = New DatePicker With
                                        {.Name = "DispatchToDateFilterDatePicker",
                                         .FormatString = "dd/MM/yyyy",
                                         .MinValue = CDate("01/01/1900"),
                                         .MaxValue = CDate("01/01/2050"),
                                         .IsFilter = True,
                                         .Height = 23
                                        }
        DispatchToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Visible
        DispatchToDateFilterDatePicker_Label = New Label With {.ForeColor = Color.White, .Caption = "Actual Dispatch Date To:"}
        DispatchToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

        ' Each of the three check boxes has a same-named grid column. Only IsTilburyDispatch is
        ' shown in the grid; IsUnPaid and IsNotFullyDispatched are defined as Hidden.
        IsTilburyDispatchFilterCheckBox = New CheckBox With {.Name = "IsTilburyDispatchFilterCheckBox", .IsFilter = True, .Height = 23}
        IsTilburyDispatchFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
        IsTilburyDispatchFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Tilbury Dispatch Only?:"}
        IsTilburyDispatchFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

        ' Same pattern as the Tilbury check box: filter flag set, Visible permission, white
        ' caption label.
        IsUnpaidFilterCheckBox = New CheckBox With {.Name = "IsUnpaidFilterCheckBox", .IsFilter = True, .Height = 23}
        IsUnpaidFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
        IsUnpaidFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Unpaid Only?:"}
        IsUnpaidFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

        ' The label reads "Undelivered Only?" although the control and its hidden column are named
        ' for not fully dispatched orders.
        IsNotFullyDispatchedFilterCheckBox = New CheckBox With {.Name = "IsNotFullyDispatchedFilterCheckBox", .IsFilter = True, .Height = 23}
        IsNotFullyDispatchedFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
        IsNotFullyDispatchedFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Undelivered Only?:"}
        IsNotFullyDispatchedFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

        ' Grid_Columns members are Shared, so every Fields instance writes into the same slots and
        ' the most recent construction wins. These six bookkeeping columns are named with literal
        ' strings rather than SalesOrder_List.Fields constants, and all are Hidden. The error
        ' button column alone has a size of 21 and a Left pin, even though it is hidden.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)

        ' The hidden columns from here to TrafficLightID carry each row's keys and flags without
        ' displaying them, and their names line up with the filter controls above. SalesOrderID
        ' matters most, because the Grid is built with the same field constant as its key
        ' argument.
        Grid_Columns.AccountManagerUID = New GridColumn(SalesOrder_List.Fields.ACCOUNTMANAGERUID, ColumnType.Currency, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
        Grid_Columns.ClientID = New GridColumn(SalesOrder_List.Fields.CLIENTID, ColumnType.Currency, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
        Grid_Columns.ClientTypeID = New GridColumn(SalesOrder_List.Fields.CLIENTTYPEID, ColumnType.Currency, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
        Grid_Columns.FilterOrderStatusID = New GridColumn(SalesOrder_List.Fields.FILTERORDERSTATUSID, ColumnType.Currency, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
        Grid_Columns.FilterSaleLocationID = New GridColumn(SalesOrder_List.Fields.FILTERSALELOCATIONID, ColumnType.Currency, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
        Grid_Columns.IsNotFullyDispatched = New GridColumn(SalesOrder_List.Fields.ISNOTFULLYDISPATCHED, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
        Grid_Columns.IsUnPaid = New GridColumn(SalesOrder_List.Fields.ISUNPAID, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
        Grid_Columns.PaymentMethodID = New GridColumn(SalesOrder_List.Fields.PAYMENTMETHODID, ColumnType.Currency, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
        Grid_Columns.SaleByUID = New GridColumn(SalesOrder_List.Fields.SALEBYUID, ColumnType.Currency, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
        Grid_Columns.SalesOrderID = New GridColumn(SalesOrder_List.Fields.SALESORDERID, ColumnType.Currency, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
        Grid_Columns.SalesOrderNo = New GridColumn(SalesOrder_List.Fields.SALESORDERNO, ColumnType.Currency, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
        Grid_Columns.StockTypeID = New GridColumn(SalesOrder_List.Fields.STOCKTYPEID, ColumnType.Currency, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
        Grid_Columns.TrafficLightID = New GridColumn(SalesOrder_List.Fields.TRAFFICLIGHTID, ColumnType.Currency, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
        ' GridColumn arguments are positional: name, type, header caption, a numeric size (Nothing
        ' leaves it unset), pin position and permission. Later settings are reached by empty
        ' commas. Here the 6 lands in the eleventh slot, which holds 50, 100, 25 and similar
        ' values in the text columns below. "Sales" lands in the fourteenth slot and the alignment
        ' in the nineteenth. Adding or dropping one comma moves every later value into a different
        ' parameter.
        Grid_Columns.SalesOrderNoText = New GridColumn(SalesOrder_List.Fields.SALESORDERNOTEXT, ColumnType.Text, "Sale No", Nothing, PinnedColumnPosition.None, PermissionType.DisabledEntry, , , , , 6, , , "Sales", ColumnSummaryType.None, , , , ContentAlignment.MiddleCenter)
        Grid_Columns.WooCommerceNo = New GridColumn(SalesOrder_List.Fields.WOOCOMMERCENO, ColumnType.Currency, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
        ' The custom .NET pattern "dd MMM yyyy HH:mm" appears twice, in slots twenty-three and
        ' twenty-four. It gives a two-digit day, the current culture's abbreviated month name, a
        ' four-digit year and 24-hour time. Scheduled Dispatch below uses the same pattern without
        ' the time.
        Grid_Columns.OrderDateTime = New GridColumn(SalesOrder_List.Fields.ORDERDATETIME, ColumnType.Text, "Order Date", 140, PinnedColumnPosition.None, PermissionType.DisabledEntry, , , , , , , , "Sales", ColumnSummaryType.None, , , , ContentAlignment.MiddleCenter, , , , "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm")
        Grid_Columns.SaleLocationName = New GridColumn(SalesOrder_List.Fields.SALELOCATIONNAME, ColumnType.Text, "Sale Depot", Nothing, PinnedColumnPosition.None, PermissionType.DisabledEntry, , , , , 50, , , "Sales")
        Grid_Columns.ClientName = New GridColumn(SalesOrder_List.Fields.CLIENTNAME, ColumnType.Text, "Buying Client", Nothing, PinnedColumnPosition.None, PermissionType.DisabledEntry, , , , , 100, , , "Sales")
        ' The vbCrLf splits the header into two lines, "Client" over "PO Ref". The money, delivery
        ' and margin headers below use the same device.
        Grid_Columns.ClientPORef = New GridColumn(SalesOrder_List.Fields.CLIENTPOREF, ColumnType.Text, "Client" & vbCrLf & "PO Ref", Nothing, PinnedColumnPosition.None, PermissionType.DisabledEntry, , , , , 25, , , "Sales")
        ' Both the caption and size slots are left empty, so this column gets neither while
        ' staying Hidden.
        Grid_Columns.SellingClientName = New GridColumn(SalesOrder_List.Fields.SELLINGCLIENTNAME, ColumnType.Text, , , PinnedColumnPosition.None, PermissionType.Hidden)
        Grid_Columns.StockTypeName = New GridColumn(SalesOrder_List.Fields.STOCKTYPENAME, ColumnType.Text, "Stock Type", Nothing, PinnedColumnPosition.None, PermissionType.DisabledEntry, , , , , 20, , , "Sales")
        Grid_Columns.OrderStatusName = New GridColumn(SalesOrder_List.Fields.ORDERSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.None, PermissionType.DisabledEntry, , , , , 25, , , "Sales")
        ' "c2" uses the current culture's currency symbol with two decimals, so 1234.5 shows as
        ' 1,234.50 with that symbol. ColumnSummaryType.Total asks for a summary total, formatted
        ' by the same "c2" in slot sixteen.
        Grid_Columns.NetTotalExcVAT = New GridColumn(SalesOrder_List.Fields.NETTOTALEXCVAT, ColumnType.Currency, "Total" & vbCrLf & "Exc VAT", 90, PinnedColumnPosition.None, PermissionType.DisabledEntry, , , , , , , , "Sales", ColumnSummaryType.Total, "c2", , , ContentAlignment.MiddleRight, , , , "c2", "c2")
        Grid_Columns.NetTotalIncVAT = New GridColumn(SalesOrder_List.Fields.NETTOTALINCVAT, ColumnType.Currency, "Total" & vbCrLf & "Inc VAT", 90, PinnedColumnPosition.None, PermissionType.DisabledEntry, , , , , , , , "Sales", ColumnSummaryType.Total, "c2", , , ContentAlignment.MiddleRight, , , , "c2", "c2")
        Grid_Columns.TotalReceiptAmt = New GridColumn(SalesOrder_List.Fields.TOTALRECEIPTAMT, ColumnType.Currency, "Receipt", 90, PinnedColumnPosition.None, PermissionType.DisabledEntry, , , , , , , , "Sales", ColumnSummaryType.Total, "c2", , , ContentAlignment.MiddleRight, , , , "c2", "c2")
        Grid_Columns.PaymentMethodName = New GridColumn(SalesOrder_List.Fields.PAYMENTMETHODNAME, ColumnType.Text, "Payment" & vbCrLf & "Type", Nothing, PinnedColumnPosition.None, PermissionType.DisabledEntry, , , , , 25, , , "Sales")
        Grid_Columns.MagicNo = New GridColumn(SalesOrder_List.Fields.MAGICNO, ColumnType.Text, "Ref", Nothing, PinnedColumnPosition.None, PermissionType.DisabledEntry, , , , , 10, , , "Sales")
        ' Boolean columns such as this one pass no summary type; the empty fifteenth slot is
        ' followed directly by centre alignment.
        Grid_Columns.IsTilburyDispatch = New GridColumn(SalesOrder_List.Fields.ISTILBURYDISPATCH, ColumnType.Boolean, "Tilbury" & vbCrLf & "Dispatch?", 60, PinnedColumnPosition.None, PermissionType.DisabledEntry, , , , , , , , "Sales", , , , , ContentAlignment.MiddleCenter)
        Grid_Columns.DeliveryMethodName = New GridColumn(SalesOrder_List.Fields.DELIVERYMETHODNAME, ColumnType.Text, "Delivery Method", Nothing, PinnedColumnPosition.None, PermissionType.DisabledEntry, , , , , 50, , , "Sales")
        Grid_Columns.ScheduledDispatchDate = New GridColumn(SalesOrder_List.Fields.SCHEDULEDDISPATCHDATE, ColumnType.Text, "Scheduled Dispatch", 90, PinnedColumnPosition.None, PermissionType.DisabledEntry, , , , , , , , "Sales", , , , , ContentAlignment.MiddleCenter, , , , "dd MMM yyyy", "dd MMM yyyy")
        Grid_Columns.DeliveryIncVAT = New GridColumn(SalesOrder_List.Fields.DELIVERYINCVAT, ColumnType.Currency, "Delivery" & vbCrLf & "Inc VAT", 90, PinnedColumnPosition.None, PermissionType.DisabledEntry, , , , , , , , "Sales", ColumnSummaryType.Total, "c2", , , ContentAlignment.MiddleRight, , , , "c2", "c2")
        Grid_Columns.SaleByUserInitials = New GridColumn(SalesOrder_List.Fields.SALEBYUSERINITIALS, ColumnType.Text, "Sale By", Nothing, PinnedColumnPosition.None, PermissionType.DisabledEntry, , , , , 4, , , "Sales")

        ' A Separator-type column of size 5, named by a literal rather than a field constant,
        ' placed between the sale details and the margin block that follows.
        Grid_Columns.PreSeparator110818 = New GridColumn("PreSeparator110818", ColumnType.Separator, , 5, PinnedColumnPosition.None, PermissionType.DisabledEntry)
        Grid_Columns.MarginExclDelivery = New GridColumn(SalesOrder_List.Fields.MARGINEXCLDELIVERY, ColumnType.Currency, "Margin Excl" & vbCrLf & "Delivery", 90, PinnedColumnPosition.None, PermissionType.DisabledEntry, , , , , , , , "Sales", ColumnSummaryType.Total, "c2", , , ContentAlignment.MiddleRight, , , , "c2", "c2")
        ' "p1" multiplies by 100 and shows one decimal with the culture's percent sign. A stored
        ' 0.253 appears as 25.3 %, but a stored 25.3 would appear as 2,530.0 %, so these values
        ' must arrive as fractions. Percent columns use ColumnSummaryType.None because adding
        ' per-row percentages gives no meaningful total, while the amounts beside them are
        ' totalled.
        Grid_Columns.MarginExclDeliveryPercent = New GridColumn(SalesOrder_List.Fields.MARGINEXCLDELIVERYPERCENT, ColumnType.Currency, "Margin Excl" & vbCrLf & "Delivery (%)", 90, PinnedColumnPosition.None, PermissionType.DisabledEntry, , , , , , , , "Sales", ColumnSummaryType.None, , , , ContentAlignment.MiddleRight, , , , "p1", "p1")
        Grid_Columns.DeliveryMargin = New GridColumn(SalesOrder_List.Fields.DELIVERYMARGIN, ColumnType.Currency, "Delivery" & vbCrLf & "Margin", 90, PinnedColumnPosition.None, PermissionType.DisabledEntry, , , , , , , , "Sales", ColumnSummaryType.Total, "c2", , , ContentAlignment.MiddleRight, , , , "c2", "c2")
        Grid_Columns.DeliveryMarginPercent = New GridColumn(SalesOrder_List.Fields.DELIVERYMARGINPERCENT, ColumnType.Currency, "Delivery" & vbCrLf & "Margin (%)", 90, PinnedColumnPosition.None, PermissionType.DisabledEntry, , , , , , , , "Sales", ColumnSummaryType.None, , , , ContentAlignment.MiddleRight, , , , "p1", "p1")
        Grid_Columns.MarginInclDelivery = New GridColumn(SalesOrder_List.Fields.MARGININCLDELIVERY, ColumnType.Currency, "Margin Incl" & vbCrLf & "Delivery", 90, PinnedColumnPosition.None, PermissionType.DisabledEntry, , , , , , , , "Sales", ColumnSummaryType.Total, "c2", , , ContentAlignment.MiddleRight, , , , "c2", "c2")
        Grid_Columns.MarginInclDeliveryPercent = New GridColumn(SalesOrder_List.Fields.MARGININCLDELIVERYPERCENT, ColumnType.Currency, "Margin Incl" & vbCrLf & "Delivery (%)", 90, PinnedColumnPosition.None, PermissionType.DisabledEntry, , , , , , , , "Sales", ColumnSummaryType.None, , , , ContentAlignment.MiddleRight, , , , "p1", "p1")
        ' Button columns use GRID_ literal names, are pinned Right so they stay in view while the
        ' grid scrolls sideways, and use Visible rather than DisabledEntry permission.
        Grid_Columns.ViewClientReceiptButton = New GridColumn("GRID_VIEWCLIENTRECEIPTBUTTON", ColumnType.Button, "Client Receipts >>", 134, PinnedColumnPosition.Right, PermissionType.Visible, , , , , , , , "Sales")

        ' This is the only column that fills the seventh slot, with True. "Sales" still lands in
        ' the fourteenth slot because one fewer empty comma follows.
        Grid_Columns.EditSalesOrderButton = New GridColumn("GRID_EDITSALESORDERBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Visible, True, , , , , , , "Sales")

        ' The Grid receives the Grid_Columns type itself, not column instances, so whatever it
        ' reads comes from the shared properties assigned above. If it were built before those
        ' assignments, it would see Nothing. The field constant passed third matches the hidden
        ' SalesOrderID column, and the remaining booleans and Nothing values are positional, so
        ' any change must count slots carefully.
        Grid = New Grid("Grid",
                        GetType(Grid_Columns),
                        SalesOrder_List.Fields.SALESORDERID,
                        PermissionType.Visible,
                        False,
                        False,
                        True,
                        False,
                        False,
                        False,
                        "Sales",
                        False,
                        Nothing,
                        Nothing,
                        Nothing,
                        False,
                        False)

        ' The strip holds the single grid tab. Its second argument repeats GridTab's Name, "Grid",
        ' so renaming one means renaming the other. Key handlers are installed only after the
        ' strip exists, using the stored configuration.
        Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' Only these three properties carry Implements clauses, so code holding the object as IFields
    ''' reaches nothing but the header labels. Every other control needs the concrete Fields type.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel


    ''' <summary>
    ''' The filter panel's buttons and title labels are plain public properties outside IFields.
    ''' </summary>
    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    Public Property Filter_ValidationLabel As Label


    ''' <summary>
    ''' The initializer runs before the constructor body, so AppScreenID already holds its value
    ''' when construction starts. Being nullable, it can also be set to Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 134

    ''' <summary>
    ''' Assigned last in the constructor, after the grid tab it contains.
    ''' </summary>
    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
    Public Property AddSalesOrderButton As Button
    Public Property AddSalesOrder_GenerateButton As Button
    Public Property ExportReportButton As Button

    ''' <summary>
    ''' Both number filters are typed Of Integer, matching the Integer-safe bounds set in the
    ''' constructor.
    ''' </summary>
    Public Property SalesOrderNoFilterTextBox As MaskedNumericTextBox(Of Integer)
    Public Property SalesOrderNoFilterTextBox_Label As Label
    Public Property WooCommerceNoFilterTextBox As MaskedNumericTextBox(Of Integer)
    Public Property WooCommerceNoFilterTextBox_Label As Label
    Public Property ClientPORefFilterTextBox As NonMaskedTextBox
    Public Property ClientPORefFilterTextBox_Label As Label
    Public Property FilterSaleLocationIDFilterComboBox As ComboBox
    Public Property FilterSaleLocationIDFilterComboBox_Label As Label
    Public Property ClientIDFilterSelector As NonMaskedTextBox
    ''' <summary>
    ''' The only filter property that is not a control. It is a nullable key beside the client
    ''' selector and stays Nothing until set from outside.
    ''' </summary>
    Public Property ClientID As Integer?
    Public Property ClientIDFilterSelector_Button As Button
    Public Property ClientIDFilterSelector_Label As Label
    Public Property OrderFromDateFilterDatePicker As DatePicker
    Public Property OrderFromDateFilterDatePicker_Label As Label
    Public Property OrderToDateFilterDatePicker As DatePicker
    Public Property OrderToDateFilterDatePicker_Label As Label
    Public Property ClientTypeIDFilterComboBox As ComboBox
    Public Property ClientTypeIDFilterComboBox_Label As Label
    Public Property AccountManagerUIDFilterComboBox As ComboBox
    Public Property AccountManagerUIDFilterComboBox_Label As Label
    Public Property SaleByUIDFilterComboBox As ComboBox
    Public Property SaleByUIDFilterComboBox_Label As Label
    Public Property FilterOrderStatusIDFilterComboBox As ComboBox
    Public Property FilterOrderStatusIDFilterComboBox_Label As Label
    Public Property StockTypeIDFilterComboBox As ComboBox
    Public Property StockTypeIDFilterComboBox_Label As Label
    Public Property PaymentMethodIDFilterComboBox As ComboBox
    Public Property PaymentMethodIDFilterComboBox_Label As Label
    Public Property DispatchFromDateFilterDatePicker As DatePicker
    Public Property DispatchFromDateFilterDatePicker_Label As Label
    Public Property DispatchToDateFilterDatePicker As DatePicker
    Public Property DispatchToDateFilterDatePicker_Label As Label
    Public Property IsTilburyDispatchFilterCheckBox As CheckBox
    Public Property IsTilburyDispatchFilterCheckBox_Label As Label
    Public Property IsUnpaidFilterCheckBox As CheckBox
    Public Property IsUnpaidFilterCheckBox_Label As Label
    Public Property IsNotFullyDispatchedFilterCheckBox As CheckBox
    Public Property IsNotFullyDispatchedFilterCheckBox_Label As Label

    ''' <summary>
    ''' Built from the Grid_Columns type, so it depends on every shared column property being
    ''' assigned first.
    ''' </summary>
    Public Property Grid As Grid

    ''' <summary>
    ''' A Friend structure holding only Shared properties, used as a named set of column definitions
    ''' rather than as instance data. Because the values are shared, all Fields instances see the
    ''' columns from the most recent construction.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        ''' <summary>
        ''' Hidden columns carrying IDs and flags, matched by name to the filter controls.
        ''' </summary>
        Public Shared Property AccountManagerUID As GridColumn
        Public Shared Property ClientID As GridColumn
        Public Shared Property ClientTypeID As GridColumn
        Public Shared Property FilterOrderStatusID As GridColumn
        Public Shared Property FilterSaleLocationID As GridColumn
        Public Shared Property IsNotFullyDispatched As GridColumn
        Public Shared Property IsUnPaid As GridColumn
        Public Shared Property PaymentMethodID As GridColumn
        Public Shared Property SaleByUID As GridColumn
        Public Shared Property SalesOrderID As GridColumn
        Public Shared Property SalesOrderNo As GridColumn
        Public Shared Property StockTypeID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        ''' <summary>
        ''' The visible sale number text column; the numeric SalesOrderNo above stays hidden.
        ''' </summary>
        Public Shared Property SalesOrderNoText As GridColumn
        Public Shared Property WooCommerceNo As GridColumn
        Public Shared Property OrderDateTime As GridColumn
        Public Shared Property SaleLocationName As GridColumn
        Public Shared Property ClientName As GridColumn
        Public Shared Property ClientPORef As GridColumn
        Public Shared Property SellingClientName As GridColumn
        Public Shared Property StockTypeName As GridColumn
        Public Shared Property OrderStatusName As GridColumn
        Public Shared Property NetTotalExcVAT As GridColumn
        Public Shared Property NetTotalIncVAT As GridColumn
        Public Shared Property TotalReceiptAmt As GridColumn
        Public Shared Property PaymentMethodName As GridColumn
        Public Shared Property MagicNo As GridColumn
        Public Shared Property IsTilburyDispatch As GridColumn
        Public Shared Property DeliveryMethodName As GridColumn
        Public Shared Property ScheduledDispatchDate As GridColumn
        Public Shared Property DeliveryIncVAT As GridColumn
        Public Shared Property SaleByUserInitials As GridColumn
        ''' <summary>
        ''' A layout separator, not bound to a data field.
        ''' </summary>
        Public Shared Property PreSeparator110818 As GridColumn
        Public Shared Property MarginExclDelivery As GridColumn
        Public Shared Property MarginExclDeliveryPercent As GridColumn
        Public Shared Property DeliveryMargin As GridColumn
        Public Shared Property DeliveryMarginPercent As GridColumn
        Public Shared Property MarginInclDelivery As GridColumn
        Public Shared Property MarginInclDeliveryPercent As GridColumn
        ''' <summary>
        ''' Right-pinned button columns, kept last in the declarations.
        ''' </summary>
        Public Shared Property ViewClientReceiptButton As GridColumn
        Public Shared Property EditSalesOrderButton As GridColumn
    End Structure

End Class


End Namespace
