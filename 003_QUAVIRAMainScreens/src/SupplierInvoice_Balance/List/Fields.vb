' Builds every control of the supplier balances list screen in one constructor: header labels, the
' collapsible filter panel and its buttons, five filter inputs with their captions, the grid
' columns, and a grid inside a single tab. Each control is stored in a public property, but only
' the three header labels are declared as IFields members. The grid columns live in shared
' properties of the nested Grid_Columns structure, and all of them are assigned before the Grid is
' built from that structure's type. The tab strip is created last from the grid tab and is then
' given the configuration passed to the constructor.
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports BalanceFields = QUAVIRA.Common.DAL.Silos.SupplierInvoice_Balance.Fields
Imports PinnedPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace SupplierInvoice_Balance.List
''' <summary>
''' Has no methods besides the constructor. Everything it exposes is created there, except
''' AppScreenID, which its initializer sets, and IsNotReconcilledFilter, which stays at False.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Kept only to pass to the tab strip's custom key handlers at the end of the constructor;
    ''' nothing else in the class reads it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The order at the end matters: columns first, then the grid that receives the Grid_Columns
    ''' type, then the tab strip that wraps GridTab.
    ''' </summary>
    Sub New(configuration As Configuration)
        _cfg = configuration

        ' The caption is fixed text. The font helper gets 14 point and two False flags, the same
        ' arguments used for both filter panel captions.
        HeaderPanelTitleLabel = New Labels.Label() With {
            .Font = StyleHelper.GetFont(14.0F, False, False),
            .ForeColor = Color.White,
            .Caption = "Supplier Balances"
        }

        ' No caption is assigned, so the subtitle starts empty; only its size and yellow colour
        ' are set here.
        HeaderPanelSubTitleLabel = New Labels.Label() With {
            .Font = StyleHelper.GetFont(12.0F, False, False),
            .ForeColor = Color.Yellow
        }

        ' The caption is built once from the current user's display name and role joined by a
        ' spaced hyphen, giving "Name - Role". It does not update if the current user changes
        ' after construction. AutoSize is off, so the label keeps the bounds it is laid out with,
        ' and the text sits at their top right.
        HeaderPanelUserInfoLabel = New Labels.Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                                                                .AutoSize = False,
                                                                .Font = StyleHelper.GetFont(8.25F, False, False),
                                                                .ForeColor = Color.White,
                                                                .TextAlignment = ContentAlignment.TopRight}

        FilterPanelExpandedFilterLabel = New Labels.Label() With {.Caption = "Filters",
                                                                      .Font = StyleHelper.GetFont(14.0F, False, False),
                                                                      .ForeColor = Color.White}


        ' Same caption, size and colour as the expanded label. The only difference is vertical
        ' text orientation, for the collapsed state of the panel.
        FilterPanelCollapsedFilterLabel = New Labels.Label() With {.Caption = "Filters",
                                                                      .Font = StyleHelper.GetFont(14.0F, False, False),
                                                                      .ForeColor = Color.White,
                                                                      .TextOrientation = Orientation.Vertical}

        ' The collapse and expand buttons share the 29 pixel height of the filter and clear
        ' buttons.
        FilterPanelCollapseButton = New Buttons.Button() With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Buttons.Button() With {.Caption = ">>", .Height = 29}
        ' The ampersands follow the WinForms access key convention, marking F in Filter and L in
        ' Clear.
        FilterPanelFilterButton = New Buttons.Button() With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Buttons.Button() With {.Caption = "C&lear", .Height = 29}

        ' Starts with an empty caption. The first Boolean passed to StyleHelper.GetFont is True
        ' here, unlike every other label in this class. The three-argument FromArgb reads red,
        ' green and blue at full opacity.
        Filter_ValidationLabel = New Labels.Label() With {.Caption = "",
                               .Font = StyleHelper.GetFont(8.0F, True, False),
                               .ForeColor = Color.FromArgb(255, 247, 91)} ' Yellow/Gold


        ' Only the two filter captions and the validation label get an explicit permission type in
        ' this block. The header labels and the four panel buttons keep whatever their controls
        ' default to.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Editable 'Set the permission type of a control.  This sets the default value for the user.
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Editable 'Set the permission type of a control.  This sets the default value for the user.
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Editable 'Set the permission type of a control.  This sets the default value for the user.

        ' The tab name Grid is the same string later passed to TabStrip as its second argument.
        ' The caption repeats the header title.
        GridTab = New Tab() With {.Name = "Grid", .Caption = "Supplier Balances"}
        ' Supplier Invoices is the same security group string given to every visible grid column
        ' and to the grid itself, so the tab and its contents are tied to one group.
        GridTab.ControlPermissions.SecurityGroup = "Supplier Invoices"

        'Generated for Filters
        DBSearchTextFilterTextBox = New TextBoxes.NonMaskedTextBox() With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
        ' Every filter control follows the same pattern: a named control flagged IsFilter with
        ' height 23 and made editable, then a white caption label that is also editable.
        DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
        DBSearchTextFilterTextBox_Label = New Labels.Label() With {.ForeColor = Color.White, .Caption = "Search:"}
        DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

        ' No items are loaded here, so the combo box is created empty.
        SupplierTypeIDFilterComboBox = New ComboBoxes.ComboBox() With {.Name = "SupplierTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
        SupplierTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
        SupplierTypeIDFilterComboBox_Label = New Labels.Label() With {.ForeColor = Color.White, .Caption = "Supplier Type:"}
        SupplierTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

        ' The pickers take input in day/month/year order, whatever pattern the grid uses to
        ' display dates. CDate parses through the current culture, but because day and month are
        ' both 01, the bounds come out the same under day-first or month-first settings.
        LastUnallocatedPurchaseOrderDateFromFilterDatePicker = New DateTimePickers.DatePicker() With {.Name = "LastUnallocatedPurchaseOrderDateFromFilterDatePicker",
                                                                                                     .FormatString = "dd/MM/yyyy",
                                                                                                     .MinValue = CDate("01/01/1900"),
                                                                                                     .MaxValue = CDate("01/01/2050"),
                                                                                                     .IsFilter = True,
                                                                                                     .Height = 23}
        LastUnallocatedPurchaseOrderDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Editable
        LastUnallocatedPurchaseOrderDateFromFilterDatePicker_Label = New Labels.Label() With {.ForeColor = Color.White, .Caption = "Last Unallocated PO Date From:"}
        LastUnallocatedPurchaseOrderDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

        ' Identical to the From picker apart from its name and caption, so both ends of the range
        ' share the same bounds and input format.
        LastUnallocatedPurchaseOrderDateToFilterDatePicker = New DateTimePickers.DatePicker() With {.Name = "LastUnallocatedPurchaseOrderDateToFilterDatePicker",
                                                                                                   .FormatString = "dd/MM/yyyy",
                                                                                                   .MinValue = CDate("01/01/1900"),
                                                                                                   .MaxValue = CDate("01/01/2050"),
                                                                                                   .IsFilter = True,
                                                                                                   .Height = 23}
        LastUnallocatedPurchaseOrderDateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Editable
        LastUnallocatedPurchaseOrderDateToFilterDatePicker_Label = New Labels.Label() With {.ForeColor = Color.White, .Caption = "Last Unallocated PO Date To:"}
        LastUnallocatedPurchaseOrderDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

        ' No checked state is set here, so the checkbox starts in the control's default state.
        IsActiveFilterCheckBox = New CheckBoxes.CheckBox() With {.Name = "IsActiveFilterCheckBox", .IsFilter = True, .Height = 23}
        IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Editable
        IsActiveFilterCheckBox_Label = New Labels.Label() With {.ForeColor = Color.White, .Caption = "Active Supplier Only?:"}
        IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Editable

        ' The six COLUMN_ system columns are all Text, hidden, and carry Nothing in every optional
        ' slot. They differ only in name, except for the error button column.
        Grid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.Text, Nothing, Nothing, PinnedPosition.None, PermissionType.Hidden,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.Text, Nothing, Nothing, PinnedPosition.None, PermissionType.Hidden,
                                                              False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                              ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.Text, Nothing, Nothing, PinnedPosition.None, PermissionType.Hidden,
                                                             False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                             ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.Text, Nothing, Nothing, PinnedPosition.None, PermissionType.Hidden,
                                                             False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                             ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The only system column given a numeric argument (21) and pinned, on the left, while
        ' still hidden.
        Grid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.Text, Nothing, 21, PinnedPosition.Left, PermissionType.Hidden,
                                                               False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                               ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.Text, Nothing, Nothing, PinnedPosition.None, PermissionType.Hidden,
                                                             False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                             ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Data columns take their names from the BalanceFields constants, so the grid's column
        ' names follow those data layer constants. IsNotReconcilled, SupplierID and SupplierTypeID
        ' are hidden and carry no display text.
        Grid_Columns.IsNotReconcilled = New Grids.GridColumn(BalanceFields.ISNOTRECONCILLED, Grids.ColumnType.CheckBox, Nothing, Nothing, PinnedPosition.None, PermissionType.Hidden,
                                                             False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                             ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SupplierID = New Grids.GridColumn(BalanceFields.SUPPLIERID, Grids.ColumnType.Number, Nothing, Nothing, PinnedPosition.None, PermissionType.Hidden,
                                                       False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                       ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SupplierTypeID = New Grids.GridColumn(BalanceFields.SUPPLIERTYPEID, Grids.ColumnType.Number, Nothing, Nothing, PinnedPosition.None, PermissionType.Hidden,
                                                           False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                           ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Visible columns start here: ReadOnly, with a display string in the third slot and
        ' Supplier Invoices as the security group. The three text columns pass 25, 50 and 3 in a
        ' later slot that the numeric columns leave as Nothing.
        Grid_Columns.SupplierTypeName = New Grids.GridColumn(BalanceFields.SUPPLIERTYPENAME, Grids.ColumnType.Text, "Type", Nothing, PinnedPosition.None, PermissionType.[ReadOnly],
                                                             False, False, False, False, 25, Nothing, Nothing, "Supplier Invoices", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                             ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SupplierName = New Grids.GridColumn(BalanceFields.SUPPLIERNAME, Grids.ColumnType.Text, "Supplier", Nothing, PinnedPosition.None, PermissionType.[ReadOnly],
                                                         False, False, False, False, 50, Nothing, Nothing, "Supplier Invoices", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                         ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CurrencyCode = New Grids.GridColumn(BalanceFields.CURRENCYCODE, Grids.ColumnType.Text, "Currency", Nothing, PinnedPosition.None, PermissionType.[ReadOnly],
                                                         False, False, False, False, 3, Nothing, Nothing, "Supplier Invoices", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                         ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' vbCrLf splits the display string over two lines. Both format strings give thousands
        ' separators and two decimals; for example, 1234.5 shows as 1,234.50 under a culture with
        ' comma grouping and a point decimal. The extra # places in the custom pattern only allow
        ' more digit groups.
        Grid_Columns.UnallocatedInvoiceAmt = New Grids.GridColumn(BalanceFields.UNALLOCATEDINVOICEAMT, Grids.ColumnType.Number, "Unallocated" & vbCrLf & "Invoices", 90, PinnedPosition.None, PermissionType.[ReadOnly],
                                                                  False, False, False, False, Nothing, Nothing, Nothing, "Supplier Invoices", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                  ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
        Grid_Columns.UnallocatedOrderAmt = New Grids.GridColumn(BalanceFields.UNALLOCATEDORDERAMT, Grids.ColumnType.Number, "Unallocated" & vbCrLf & "POs", 90, PinnedPosition.None, PermissionType.[ReadOnly],
                                                                False, False, False, False, Nothing, Nothing, Nothing, "Supplier Invoices", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
        ' Declared as Text, yet given the dd MMM yyyy pattern in both format slots: a two-digit
        ' day, an abbreviated month name and a four-digit year, centred.
        Grid_Columns.LastUnallocatedPurchaseOrderDate = New Grids.GridColumn(BalanceFields.LASTUNALLOCATEDPURCHASEORDERDATE, Grids.ColumnType.Text, "Last Unallocated" & vbCrLf & "PO Date", 90, PinnedPosition.None, PermissionType.[ReadOnly],
                                                                             False, False, False, False, Nothing, Nothing, Nothing, "Supplier Invoices", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                             ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        Grid_Columns.LastPurchaseOrderDate = New Grids.GridColumn(BalanceFields.LASTPURCHASEORDERDATE, Grids.ColumnType.Text, "Last PO Date", 90, PinnedPosition.None, PermissionType.[ReadOnly],
                                                                  False, False, False, False, Nothing, Nothing, Nothing, "Supplier Invoices", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                  ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        ' Same column type, numeric argument, alignment and formats as the two unallocated amount
        ' columns.
        Grid_Columns.SupplierBalance = New Grids.GridColumn(BalanceFields.SUPPLIERBALANCE, Grids.ColumnType.Number, "Balance", 90, PinnedPosition.None, PermissionType.[ReadOnly],
                                                            False, False, False, False, Nothing, Nothing, Nothing, "Supplier Invoices", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                            ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
        ' The only visible CheckBox column; the hidden IsNotReconcilled column is the other one.
        Grid_Columns.IsActive = New Grids.GridColumn(BalanceFields.ISACTIVE, Grids.ColumnType.CheckBox, "Supplier" & vbCrLf & "Active?", 60, PinnedPosition.None, PermissionType.[ReadOnly],
                                                     False, False, False, False, Nothing, Nothing, Nothing, "Supplier Invoices", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                     ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Unlike every data column, this button column is Editable, pinned right, and passes True
        ' as its first Boolean. Its name is a literal string rather than a BalanceFields constant.
        Grid_Columns.EditSupplierInvoice_BalanceButton = New Grids.GridColumn("GRID_EDITSUPPLIERINVOICE_BALANCEBUTTON", Grids.ColumnType.Button, ">>", 29, PinnedPosition.Right, PermissionType.Editable,
                                                                              True, False, False, False, Nothing, Nothing, Nothing, "Supplier Invoices", Grids.ColumnSummaryType.None, Nothing, False, Nothing,
                                                                              ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Built after all Grid_Columns properties are set. It is handed the structure's type
        ' rather than column instances, together with the supplier ID field name and the shared
        ' security group.
        Grid = New Grids.Grid("Grid", GetType(Grid_Columns), BalanceFields.SUPPLIERID, PermissionType.Editable, False, False, False, False, True, False,
                              "Supplier Invoices", False, Nothing, Nothing, Nothing, False, False)

        ' Wraps the single GridTab in a list; the second argument matches GridTab.Name, so it
        ' names that tab.
        Tabs = New TabStrip(New List(Of Tab)(New Tab() {GridTab}), "Grid")
        ' The only place the stored configuration is used.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

    ''' <summary>
    ''' Only these three properties are declared as IFields members; the rest are plain public
    ''' properties.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' All six filter panel controls are created in the constructor and are never replaced by this
    ''' class.
    ''' </summary>
    Public Property FilterPanelClearButton As Buttons.Button
    Public Property FilterPanelFilterButton As Buttons.Button
    Public Property FilterPanelExpandedFilterLabel As Labels.Label
    Public Property FilterPanelCollapsedFilterLabel As Labels.Label
    Public Property FilterPanelCollapseButton As Buttons.Button
    Public Property FilterPanelExpandButton As Buttons.Button

    Public Property Filter_ValidationLabel As Labels.Label

    ''' <summary>
    ''' Nullable, set to 335 by its initializer before the constructor body runs, and never changed
    ''' in this class.
    ''' </summary>
    Public Property AppScreenID As Integer? = 335

    Public Property Tabs As TabStrip
    Public Property GridTab As Tab

    'Generated for Filters
    Public Property DBSearchTextFilterTextBox As TextBoxes.NonMaskedTextBox
    Public Property DBSearchTextFilterTextBox_Label As Labels.Label
    Public Property SupplierTypeIDFilterComboBox As ComboBoxes.ComboBox
    Public Property SupplierTypeIDFilterComboBox_Label As Labels.Label
    ''' <summary>
    ''' The From and To pickers bound the last unallocated PO date filter; each has its own caption
    ''' label below it.
    ''' </summary>
    Public Property LastUnallocatedPurchaseOrderDateFromFilterDatePicker As DateTimePickers.DatePicker
    Public Property LastUnallocatedPurchaseOrderDateFromFilterDatePicker_Label As Labels.Label
    Public Property LastUnallocatedPurchaseOrderDateToFilterDatePicker As DateTimePickers.DatePicker
    Public Property LastUnallocatedPurchaseOrderDateToFilterDatePicker_Label As Labels.Label
    Public Property IsActiveFilterCheckBox As CheckBoxes.CheckBox
    Public Property IsActiveFilterCheckBox_Label As Labels.Label
    ''' <summary>
    ''' The constructor does not touch it, so it stays False until other code sets it. Unlike the
    ''' other filters, it has no control of its own.
    ''' </summary>
    Public Property IsNotReconcilledFilter As Boolean

    ''' <summary>
    ''' Assigned only after every Grid_Columns property has been filled in.
    ''' </summary>
    Public Property Grid As Grids.Grid
    ''' <summary>
    ''' The properties are Shared, so every Fields instance writes to the same column set, and
    ''' constructing another Fields replaces the columns held here. Friend keeps the structure
    ''' inside its assembly.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As Grids.GridColumn
        Public Shared Property COLUMN_HASCHANGED As Grids.GridColumn
        Public Shared Property COLUMN_ISDELETED As Grids.GridColumn
        Public Shared Property COLUMN_ERRORFLAG As Grids.GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As Grids.GridColumn
        Public Shared Property COLUMN_ERRORTEXT As Grids.GridColumn

        ''' <summary>
        ''' Data columns in the order the constructor creates them; the first three stay hidden.
        ''' </summary>
        Public Shared Property IsNotReconcilled As Grids.GridColumn
        Public Shared Property SupplierID As Grids.GridColumn
        Public Shared Property SupplierTypeID As Grids.GridColumn
        Public Shared Property SupplierTypeName As Grids.GridColumn
        Public Shared Property SupplierName As Grids.GridColumn
        Public Shared Property CurrencyCode As Grids.GridColumn
        Public Shared Property UnallocatedInvoiceAmt As Grids.GridColumn
        Public Shared Property UnallocatedOrderAmt As Grids.GridColumn
        Public Shared Property LastUnallocatedPurchaseOrderDate As Grids.GridColumn
        Public Shared Property LastPurchaseOrderDate As Grids.GridColumn
        Public Shared Property SupplierBalance As Grids.GridColumn
        Public Shared Property IsActive As Grids.GridColumn

        Public Shared Property EditSupplierInvoice_BalanceButton As Grids.GridColumn
    End Structure
End Class
End Namespace
