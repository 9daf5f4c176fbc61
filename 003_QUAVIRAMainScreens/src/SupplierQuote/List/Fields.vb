' Builds the controls for a supplier-quote list screen: header labels, a collapsible filter panel,
' three filters, a single grid tab and the grid's column definitions. The constructor creates
' every control in turn. It gives most of them either a design-time permission or the "Supplier
' Prices" security group. It then fills the Shared column properties of Grid_Columns, creates the
' Grid from that type and wraps GridTab in a TabStrip. The stored configuration is used only at
' the very end, to set up the tab strip's key handling. Because the columns live in Shared
' properties, each new instance replaces the column objects that any earlier instance assigned.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Settings

Namespace SupplierQuote.List
''' <summary>
''' Exposes the screen's controls as public properties so other code can read and place them; this
''' class only creates and configures them and attaches no event handlers.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Assigned once in the constructor and read only when the tab strip's custom key handlers are
    ''' set up.
    ''' </summary>
    Private ReadOnly _cfg As CloudStreet.WinForms.Base.Configuration

#Region "BASE IFACE FIELDS"

    ''' <summary>
    ''' Only these three header labels are bound to IFields members; the filter-panel properties
    ''' that follow in the same region are ordinary public properties.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    Public Property Filter_ValidationLabel As Label

#End Region

    ''' <summary>
    ''' This is the ID value in the dbo.AppScreens table that identifies this screen uniquely.
    ''' NEVER CHANGE THIS VALUE!
    ''' </summary>
    Public Property AppScreenID As Integer? = 260

    Public Property Tabs As TabStrip
    Public Property GridTab As Tab
    Public Property AddSupplierQuoteButton As Button
    Public Property StockTypeIDFilterComboBox As ComboBox
    Public Property StockTypeIDFilterComboBox_Label As Label

    ''' <summary>
    ''' Unlike the other two filters, which are Enabled, the supplier filter text box and its label
    ''' get ReadOnly design permission, and the text box has a separate "&gt;&gt;" button beside it.
    ''' </summary>
    Public Property SupplierIDFilterSelector As NonMaskedTextBox

    ''' <summary>
    ''' Nothing in this class assigns SupplierID or links it to the supplier text box, so it stays
    ''' Nothing until other code sets it.
    ''' </summary>
    Public Property SupplierID As Integer?
    Public Property SupplierIDFilterSelector_Button As Button
    Public Property SupplierIDFilterSelector_Label As Label

    Public Property IsActiveFilterCheckBox As CheckBox
    Public Property IsActiveFilterCheckBox_Label As Label


    Public Property Grid As Grid


    Public Sub New(configuration As Configuration)

        _cfg = configuration

        HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .Caption = "Supplier Quotes"
        }

        ' No caption is given to the subtitle here, so its text must come from elsewhere.
        HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12.0F),
            .ForeColor = Color.Yellow
        }

        ' The user's display name and role are read once, when the object is built, and joined
        ' with " - ", e.g. name "N" and role "R" give "N - R"; a later change of current user does
        ' not refresh this label.
        HeaderPanelUserInfoLabel = New Label With {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25F),
            .ForeColor = Color.White,
            .TextAlignment = ContentAlignment.TopRight
        }

        FilterPanelExpandedFilterLabel = New Label With {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Color.White
        }

        ' Same caption and font as the expanded label; the collapsed variant differs only by its
        ' vertical text orientation.
        FilterPanelCollapsedFilterLabel = New Label With {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .TextOrientation = Orientation.Vertical
        }

        ' Collapse, expand, filter and clear buttons all share a height of 29, as does the Add
        ' button further down.
        FilterPanelCollapseButton = New Button With {
            .Caption = "<<",
            .Height = 29
        }

        FilterPanelExpandButton = New Button With {
            .Caption = ">>",
            .Height = 29
        }

        ' The ampersands mark access-key letters, F here and L for Clear, so the two captions use
        ' different letters.
        FilterPanelFilterButton = New Button With {
            .Caption = "&Filter",
            .Height = 29
        }

        FilterPanelClearButton = New Button With {
            .Caption = "C&lear",
            .Height = 29
        }

        Filter_ValidationLabel = New Label With {
            .Caption = "",
            .Font = StyleHelper.GetFont(8, True, False),
            .ForeColor = Color.FromArgb(255, 247, 91)
        }

        ' Of the header and filter-panel controls, only these three labels get an explicit design
        ' permission; the header labels and the panel buttons keep whatever the control defaults
        ' to.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled

        ' The tab's Name "Grid" is the same string later passed to the TabStrip as its second
        ' argument, and the tab sits in the same "Supplier Prices" security group as the grid and
        ' its visible columns.
        GridTab = New Tab With {.Name = "Grid", .Caption = "Supplier Quotes"}
        GridTab.ControlPermissions.SecurityGroup = "Supplier Prices"

        ' Of the controls created here, only this button sets IsDataAction.
        AddSupplierQuoteButton = New Button With {
            .Caption = "&Add Supplier Quote",
            .Name = "AddSupplierQuote",
            .Height = 29,
            .IsDataAction = True
        }

        AddSupplierQuoteButton.ControlPermissions.SecurityGroup = "Supplier Prices"

        ' Each filter input sets IsFilter and a Name, while the labels beside the filters set
        ' neither.
        StockTypeIDFilterComboBox = New ComboBox With {
            .Name = "StockTypeIDFilterComboBox",
            .IsFilter = True,
            .Height = 23
        }

        StockTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

        StockTypeIDFilterComboBox_Label = New Label() With {
            .ForeColor = Color.White,
            .Caption = "Stock Type:"
        }

        StockTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

        SupplierIDFilterSelector = New NonMaskedTextBox With {
            .Name = "SupplierIDFilterSelector",
            .IsFilter = True,
            .Height = 23
        }

        SupplierIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

        SupplierIDFilterSelector_Label = New Label() With {
            .ForeColor = Color.White,
            .Caption = "Supplier:"
        }

        SupplierIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

        SupplierIDFilterSelector_Button = New Button With {
            .Caption = ">>"
        }

        ' The active-only filter and its label are Enabled, like the stock type filter.
        IsActiveFilterCheckBox = New CheckBox() With {
            .Name = "IsActiveFilterCheckBox",
            .IsFilter = True,
            .Height = 23
        }

        IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

        IsActiveFilterCheckBox_Label = New Label() With {
            .ForeColor = Color.White,
            .Caption = "Active Only?:"
        }

        IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

        ' The six bookkeeping columns are all MaskEdit, Hidden and uncaptioned, and are named by
        ' literal strings rather than data-layer constants; only COLUMN_ERRORBUTTON gets a
        ' fourth-argument value (21) and is pinned Left.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.MaskEdit, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.MaskEdit, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.MaskEdit, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.MaskEdit, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.MaskEdit, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.MaskEdit, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' These hidden columns take their names from the SupplierQuote.Fields constants, so they
        ' line up with the data layer's field names; IsActive is the only Checkbox column, and the
        ' three IDs use TrueValue.
        Grid_Columns.IsActive = New GridColumn(QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.ISACTIVE, ColumnType.Checkbox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.StockTypeID = New GridColumn(QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.STOCKTYPEID, ColumnType.TrueValue, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SupplierID = New GridColumn(QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.SUPPLIERID, ColumnType.TrueValue, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SupplierQuoteID = New GridColumn(QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.SUPPLIERQUOTEID, ColumnType.TrueValue, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The visible text columns are ReadOnly, have a caption, carry a value in the eleventh
        ' argument (20 here, 50 for supplier, 3 for currency, 25 for quote name) and belong to the
        ' "Supplier Prices" security group.
        Grid_Columns.StockTypeName = New GridColumn(QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.STOCKTYPENAME, ColumnType.MaskEdit, "Stock Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.SupplierName = New GridColumn(QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.SUPPLIERNAME, ColumnType.MaskEdit, "Supplier", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.CurrencyCode = New GridColumn(QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.CURRENCYCODE, ColumnType.MaskEdit, "Currency", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 3, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.SupplierQuoteName = New GridColumn(QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.SUPPLIERQUOTENAME, ColumnType.MaskEdit, "Quote Name", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The caption is split across two header lines by NewLine, the column is right-aligned,
        ' and "n0" formats with no decimals and group separators, so a count of 1234 shows as
        ' "1,234" under an en-US culture.
        Grid_Columns.SupplierPriceCount = New GridColumn(QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.SUPPLIERPRICECOUNT, ColumnType.TrueValue, "No of Supplier" & ControlChars.NewLine & "Prices", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)

        ' The two button columns are the only Enabled ones, both pinned Right and named by literal
        ' strings; the edit button differs from the view button in its seventh argument, True
        ' instead of False.
        Grid_Columns.ViewSupplierPriceButton = New GridColumn("GRID_VIEWSUPPLIERPRICEBUTTON", ColumnType.Button, "Supplier Prices >>", 134, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        Grid_Columns.EditSupplierQuoteButton = New GridColumn("GRID_EDITSUPPLIERQUOTEBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Enabled, True, False, False, False, Nothing, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The Grid receives only the type of Grid_Columns, so it can reach column definitions
        ' solely through that structure's Shared properties, all assigned just above; the key
        ' field name passed here is the same constant used by the hidden SupplierQuoteID column.
        Grid = New Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.SUPPLIERQUOTEID, PermissionType.Enabled, False, False, False, False, True, False, "Supplier Prices", False, Nothing, Nothing, Nothing, False, False)

        ' The strip holds the single grid tab, and "Grid" matches GridTab.Name.
        Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
        ' This is the only place the stored configuration is used.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' Every member is Shared, so there is one set of columns for all instances; constructing
    ''' another Fields overwrites them, and any instance still alive then sees the columns of
    ''' whichever instance was built last.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property IsActive As GridColumn
        Public Shared Property StockTypeID As GridColumn
        Public Shared Property SupplierID As GridColumn
        Public Shared Property SupplierQuoteID As GridColumn

        ''' <summary>
        ''' The visible columns are declared in the same order in which the constructor assigns
        ''' them.
        ''' </summary>
        Public Shared Property StockTypeName As GridColumn

        Public Shared Property SupplierName As GridColumn

        Public Shared Property CurrencyCode As GridColumn

        Public Shared Property SupplierQuoteName As GridColumn

        Public Shared Property SupplierPriceCount As GridColumn

        ''' <summary>
        ''' Both button columns are assigned last in the constructor, after all the data columns.
        ''' </summary>
        Public Shared Property ViewSupplierPriceButton As GridColumn

        Public Shared Property EditSupplierQuoteButton As GridColumn

    End Structure
End Class
End Namespace
