' Builds, in one constructor, every control and grid-column definition for a read-only list screen
' of sales order lines that are short on quantity, and exposes them as properties for other code
' to lay out and wire up. The constructor goes in a fixed order: header labels, filter-panel
' buttons and labels, the grid tab and export button, the filter inputs with their captions, the
' grid columns, the grid, and finally the tab strip. Column definitions live in Shared properties
' of a nested structure, so they are class-wide state rather than per-instance state. The grid is
' built from that structure's type only after every column property has been assigned. The stored
' configuration is used only by the last call, which sets up keyboard handling on the tab strip.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Controls.Grids
Imports QUAVIRA.Common
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace SalesOrderLine_ShortQty.List
''' <summary>
''' Only the three header labels are members of IFields. The filter controls, tabs, grid and screen
''' ID are plain public properties that callers reach through this concrete type.
''' </summary>
Public Class Fields
  Implements IFields

  ''' <summary>
  ''' Set once in the constructor. Its only use is the UseCustomKeyHandlers call at the end of the
  ''' constructor.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#Region "Private Controls"

#Region "Header Panel Controls"

  ''' <summary>
  ''' Its caption and font are fixed in the constructor. Only the user-info label beside it gets
  ''' text that depends on runtime state.
  ''' </summary>
  Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
  ''' <summary>
  ''' Given a font and a yellow colour in the constructor but no caption, so its text has to be
  ''' supplied from outside this class.
  ''' </summary>
  Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region "Filter Panel Controls"

  ''' <summary>
  ''' The four filter-panel buttons all share a height of 29 so they line up in the panel.
  ''' </summary>
  Public Property FilterPanelClearButton As Button
  Public Property FilterPanelFilterButton As Button
  ''' <summary>
  ''' The expanded and collapsed filter labels carry the same caption and font. They differ only in
  ''' that the collapsed one is drawn vertically, for a narrow collapsed panel.
  ''' </summary>
  Public Property FilterPanelExpandedFilterLabel As Label
  Public Property FilterPanelCollapsedFilterLabel As Label
  Public Property FilterPanelCollapseButton As Button
  Public Property FilterPanelExpandButton As Button
  ''' <summary>
  ''' Created with a bold small font and a pale yellow colour, so any validation message stands out
  ''' against the white filter captions.
  ''' </summary>
  Public Property Filter_ValidationLabel As Label

#End Region

#Region "Screen, Results and Action Tabs"

  ''' <summary>
  ''' Nullable, with a default that is assigned at construction, before the constructor body runs.
  ''' Callers may overwrite it or set it to Nothing.
  ''' </summary>
  Public Property AppScreenID As Integer? = 3995
  ''' <summary>
  ''' Holds one tab, GridTab. It is created near the end of the constructor, after the grid, so it
  ''' stays Nothing until construction finishes.
  ''' </summary>
  Public Property Tabs As TabStrip

  ''' <summary>
  ''' Its Name, "Grid", must match the string passed to the TabStrip constructor below.
  ''' </summary>
  Public Property GridTab As Tab
  ''' <summary>
  ''' It has the same "Sales" security group as the tab and the grid, so one group setting covers
  ''' the whole screen.
  ''' </summary>
  Public Property ExportReportButton As Button

#End Region

#Region "Filters"
  ''' <summary>
  ''' Each combo box filter is paired with a white caption label. Both get the same design
  ''' permission type, so they behave as one unit.
  ''' </summary>
  Public Property FilterOrderStatusIDFilterComboBox As ComboBox
  Public Property FilterOrderStatusIDFilterComboBox_Label As Label

  ''' <summary>
  ''' The client filter is a selector rather than a combo box: a text box, a "&gt;&gt;" button and a
  ''' label, plus a separate nullable ID property.
  ''' </summary>
  Public Property ClientIDFilterSelector As NonMaskedTextBox
  ''' <summary>
  ''' No code in this class assigns this auto-property, so it stays Nothing until other code sets
  ''' it, presumably from the selector.
  ''' </summary>
  Public Property ClientID As Integer?

  Public Property ClientIDFilterSelector_Button As Button
  Public Property ClientIDFilterSelector_Label As Label

  Public Property AccountManagerUIDFilterComboBox As ComboBox
  Public Property AccountManagerUIDFilterComboBox_Label As Label

  Public Property StockTypeIDFilterComboBox As ComboBox
  Public Property StockTypeIDFilterComboBox_Label As Label

  Public Property ProductTypeIDFilterComboBox As ComboBox
  Public Property ProductTypeIDFilterComboBox_Label As Label

  Public Property ProductCategoryIDFilterComboBox As ComboBox
  Public Property ProductCategoryIDFilterComboBox_Label As Label

  ''' <summary>
  ''' Follows the same selector pattern as the client filter: a read-only-design text box, a
  ''' "&gt;&gt;" button, a label and a nullable ID that starts as Nothing.
  ''' </summary>
  Public Property ProductIDFilterSelector As NonMaskedTextBox
  Public Property ProductID As Integer?

  Public Property ProductIDFilterSelector_Button As Button
  Public Property ProductIDFilterSelector_Label As Label

  Public Property ProducerIDFilterComboBox As ComboBox
  Public Property ProducerIDFilterComboBox_Label As Label

  ''' <summary>
  ''' Follows the same selector pattern again, for suppliers. The ID property starts as Nothing and
  ''' is not set anywhere in this class.
  ''' </summary>
  Public Property SupplierIDFilterSelector As NonMaskedTextBox
  Public Property SupplierID As Integer?

  Public Property SupplierIDFilterSelector_Button As Button
  Public Property SupplierIDFilterSelector_Label As Label

  ''' <summary>
  ''' The four date pickers form two from/to pairs, one for order date and one for dispatch date.
  ''' Nothing in this class checks that a "from" value falls on or before its "to" value.
  ''' </summary>
  Public Property OrderDateFromFilterDatePicker As DatePicker
  Public Property OrderDateFromFilterDatePicker_Label As Label

  Public Property OrderDateToFilterDatePicker As DatePicker
  Public Property OrderDateToFilterDatePicker_Label As Label

  Public Property DispatchDateFromFilterDatePicker As DatePicker
  Public Property DispatchDateFromFilterDatePicker_Label As Label

  Public Property DispatchDateToFilterDatePicker As DatePicker
  Public Property DispatchDateToFilterDatePicker_Label As Label

#End Region

#Region "Grid"

  ''' <summary>
  ''' The structure holds no instance data. Every member is a Shared property, so it acts as a named
  ''' group of column definitions that the grid receives by type. Because the members are Shared,
  ''' building a second Fields instance replaces the column objects seen by every instance.
  ''' </summary>
  Friend Structure Grid_Columns

    ''' <summary>
    ''' The six COLUMN_ entries are bookkeeping columns for row state and errors, not data fields.
    ''' All are created with the HideField permission.
    ''' </summary>
    Public Shared Property COLUMN_ISVALID As GridColumn
    Public Shared Property COLUMN_HASCHANGED As GridColumn
    Public Shared Property COLUMN_ISDELETED As GridColumn
    Public Shared Property COLUMN_ERRORFLAG As GridColumn
    Public Shared Property COLUMN_ERRORBUTTON As GridColumn
    Public Shared Property COLUMN_ERRORTEXT As GridColumn

    ''' <summary>
    ''' These key and ID columns come from the data layer's field names and are all hidden. They
    ''' keep the raw IDs on each row next to the readable name columns below.
    ''' </summary>
    Public Shared Property AccountManagerUID As GridColumn
    Public Shared Property ClientID As GridColumn
    Public Shared Property FilterOrderStatusID As GridColumn
    Public Shared Property ProducerID As GridColumn
    Public Shared Property ProductCategoryID As GridColumn
    Public Shared Property ProductID As GridColumn
    Public Shared Property ProductTypeID As GridColumn
    Public Shared Property SalesOrderID As GridColumn
    Public Shared Property SalesOrderLineID As GridColumn
    Public Shared Property StockTypeID As GridColumn
    Public Shared Property SupplierID As GridColumn
    Public Shared Property TrafficLightID As GridColumn
    ''' <summary>
    ''' The display columns below are read-only and belong to the "Sales" security group.
    ''' </summary>
    Public Shared Property SalesOrderLineNoText As GridColumn
    Public Shared Property OrderDateTime As GridColumn
    Public Shared Property CompositeDispatchDate As GridColumn
    Public Shared Property ClientName As GridColumn
    Public Shared Property AccountManagerUserDisplayName As GridColumn
    Public Shared Property StockTypeName As GridColumn
    Public Shared Property ProductTypeName As GridColumn
    Public Shared Property ProductCategoryName As GridColumn
    Public Shared Property ProductFullName As GridColumn
    Public Shared Property ProducerName As GridColumn
    Public Shared Property ItemQty As GridColumn
    Public Shared Property RequestedQty As GridColumn
    ''' <summary>
    ''' A blank spacer column, pinned right, that sits just before the pinned-right quantity and
    ''' status columns.
    ''' </summary>
    Public Shared Property PreSeparator101484 As GridColumn
    Public Shared Property ShortQty As GridColumn
    Public Shared Property OrderStatusName As GridColumn

    ''' <summary>
    ''' This button column has no data-layer field. Its column name is the literal
    ''' "GRID_EDITSALESORDERBUTTON", not the property name, so anything that finds it by name must
    ''' use that string.
    ''' </summary>
    Public Shared Property EditSalesOrderButton As GridColumn
  End Structure

  ''' <summary>
  ''' Created only after every Grid_Columns property has been assigned, since it receives the
  ''' structure's type rather than the column values.
  ''' </summary>
  Public Property Grid As Grid
#End Region


#End Region

#Region "Constructor"


  ''' <summary>
  ''' Builds everything eagerly in one pass. Property getters do no lazy creation, so every control
  ''' exists once construction returns.
  ''' </summary>
  Public Sub New(configuration As Configuration)

    ' Stored before any control is built, although only the final tab-strip call reads it.
    _cfg = configuration

    HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14),
                                            .ForeColor = Color.White,
                                            .Caption = "Short Items"}

    HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12),
                                               .ForeColor = Color.Yellow}

    ' The caption is built once from the current user's display name and role, joined with " - ".
    ' It will not change if the user changes later while this instance is alive.
    HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                                               .AutoSize = False,
                                               .Font = StyleHelper.GetFont(8.25),
                                               .ForeColor = Color.White,
                                               .TextAlignment = ContentAlignment.TopRight}

    ' The expanded and collapsed filter labels are separate objects, so layout code can show one
    ' or the other without changing orientation at runtime.
    FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters",
                                                     .Font = StyleHelper.GetFont(14),
                                                     .ForeColor = Color.White}

    FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters",
                                                      .Font = StyleHelper.GetFont(14),
                                                      .ForeColor = Color.White,
                                                      .TextOrientation = Orientation.Vertical}

    ' The "<<" and ">>" buttons collapse and expand the filter panel. Nothing here links them;
    ' their behaviour must be wired by other code.
    FilterPanelCollapseButton = New Button With {.Caption = "<<",
                                                 .Height = 29}
    FilterPanelExpandButton = New Button With {.Caption = ">>",
                                               .Height = 29}

    ' In WinForms-style captions, the ampersand before a letter marks an access key. Here F, L and
    ' X are taken by Filter, Clear and Export, so a new captioned button should avoid those
    ' letters.
    FilterPanelFilterButton = New Button With {.Caption = "&Filter",
                                               .Height = 29}

    FilterPanelClearButton = New Button With {.Caption = "C&lear",
                                              .Height = 29}

    Filter_ValidationLabel = New Label With {.Caption = "",
                                             .Font = StyleHelper.GetFont(8, True),
                                             .ForeColor = Color.FromArgb(255, 247, 91)}

    ' These three labels, like most filter combo boxes and date pickers, use design permission
    ' None. The selector text boxes and their labels use ReadOnly instead.
    FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
    FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
    Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.None

    ' The name "Grid" is also the string passed when building the TabStrip, so renaming one
    ' without the other breaks the match.
    GridTab = New Tab With {.Name = "Grid",
                            .Caption = "Short Items"}


    ' The "Sales" group is shared by the tab, the export button, the grid and every visible data
    ' column.
    GridTab.ControlPermissions.SecurityGroup = "Sales"

    ' Create Export to Excel Button
    ExportReportButton = New Button With {.Caption = "E&xport to Excel",
                                          .Name = "ExportReport",
                                          .Height = 29,
                                          .IsDataAction = False}

    ExportReportButton.ControlPermissions.SecurityGroup = "Sales"

    ' IsFilter is True on every filter input. The name given to each control is the same as its
    ' property name, which keeps lookups by name aligned with the properties.
    FilterOrderStatusIDFilterComboBox = New ComboBox() With {.Name = "FilterOrderStatusIDFilterComboBox", .IsFilter = True, .Height = 23}
    FilterOrderStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
    FilterOrderStatusIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Order Status:"}
    FilterOrderStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

    ' The selector text box and its label use design permission ReadOnly, while the ">>" button
    ' that goes with it gets no permission setting.
    ClientIDFilterSelector = New NonMaskedTextBox() With {.Name = "ClientIDFilterSelector", .IsFilter = True, .Height = 23}
    ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
    ClientIDFilterSelector_Label = New Label() With {.ForeColor = Color.White, .Caption = "Client:"}
    ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
    ClientIDFilterSelector_Button = New Button() With {.Caption = ">>"}

    ' The account manager filter follows the same combo-box-plus-label pattern as the order status
    ' filter: the same height of 23, the same white caption and design permission None.
    AccountManagerUIDFilterComboBox = New ComboBox() With {.Name = "AccountManagerUIDFilterComboBox", .IsFilter = True, .Height = 23}
    AccountManagerUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
    AccountManagerUIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Account Manager:"}
    AccountManagerUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

    StockTypeIDFilterComboBox = New ComboBox() With {.Name = "StockTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
    StockTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
    StockTypeIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Stock Type:"}
    StockTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

    ' The product type and product category combo boxes match the ID columns ProductTypeID and
    ' ProductCategoryID defined on the grid below.
    ProductTypeIDFilterComboBox = New ComboBox() With {.Name = "ProductTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
    ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
    ProductTypeIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Product Type:"}
    ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

    ProductCategoryIDFilterComboBox = New ComboBox() With {.Name = "ProductCategoryIDFilterComboBox", .IsFilter = True, .Height = 23}
    ProductCategoryIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
    ProductCategoryIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Product Category:"}
    ProductCategoryIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

    ' The product selector repeats the client selector's setup exactly, including ReadOnly design
    ' permission on both the text box and its label.
    ProductIDFilterSelector = New NonMaskedTextBox() With {.Name = "ProductIDFilterSelector", .IsFilter = True, .Height = 23}
    ProductIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
    ProductIDFilterSelector_Label = New Label() With {.ForeColor = Color.White, .Caption = "Product:"}
    ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
    ProductIDFilterSelector_Button = New Button() With {.Caption = ">>"}

    ' The producer filter is a plain combo box rather than a selector, even though its grid ID
    ' column is built the same way as the product and supplier ones.
    ProducerIDFilterComboBox = New ComboBox() With {.Name = "ProducerIDFilterComboBox", .IsFilter = True, .Height = 23}
    ProducerIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
    ProducerIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Producer:"}
    ProducerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

    ' The supplier selector is the last of the three text-box selectors. Each one creates its own
    ' ">>" button with no name or height set.
    SupplierIDFilterSelector = New NonMaskedTextBox() With {.Name = "SupplierIDFilterSelector", .IsFilter = True, .Height = 23}
    SupplierIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
    SupplierIDFilterSelector_Label = New Label() With {.ForeColor = Color.White, .Caption = "Supplier:"}
    SupplierIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
    SupplierIDFilterSelector_Button = New Button() With {.Caption = ">>"}

    ' The format is day first, e.g. 05/03/2024 shows as 05/03/2024 meaning the fifth of March. All
    ' four pickers share this format and the same minimum and maximum values.
    OrderDateFromFilterDatePicker = New DatePicker() With {.Name = "OrderDateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
    OrderDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.None
    OrderDateFromFilterDatePicker_Label = New Label() With {.ForeColor = Color.White, .Caption = "Order Date From:"}
    OrderDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.None

    OrderDateToFilterDatePicker = New DatePicker() With {.Name = "OrderDateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
    OrderDateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.None
    OrderDateToFilterDatePicker_Label = New Label() With {.ForeColor = Color.White, .Caption = "Order Date To:"}
    OrderDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.None

    ' The dispatch-date filter pickers correspond to the CompositeDispatchDate column, whose
    ' header reads "Actual/Scheduled Dispatch Date".
    DispatchDateFromFilterDatePicker = New DatePicker() With {.Name = "DispatchDateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
    DispatchDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.None
    DispatchDateFromFilterDatePicker_Label = New Label() With {.ForeColor = Color.White, .Caption = "Dispatch Date From:"}
    DispatchDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.None

    DispatchDateToFilterDatePicker = New DatePicker() With {.Name = "DispatchDateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .IsFilter = True, .Height = 23}
    DispatchDateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.None
    DispatchDateToFilterDatePicker_Label = New Label() With {.ForeColor = Color.White, .Caption = "Dispatch Date To:"}
    DispatchDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.None

    ' Row-state columns: text type, no caption, HideField permission. Only COLUMN_ERRORBUTTON
    ' differs: it has width 21 and is pinned to the left edge.
    Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HideField, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HideField, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HideField, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HideField, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' Pinned left with width 21, it stays in view at the start of a row while the pinned-right
    ' group stays at the other end.
    Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.HideField, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HideField, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' Every ID column uses the number type and HideField. Each name comes from
    ' DAL.Silos.SalesOrderLine_ShortQty.Fields, so renaming a field in the data layer also renames
    ' the column.
    Grid_Columns.AccountManagerUID = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.AccountManagerUID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HideField, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ClientID = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.ClientID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HideField, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.FilterOrderStatusID = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.FilterOrderStatusID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HideField, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProducerID = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.ProducerID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HideField, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProductCategoryID = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.ProductCategoryID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HideField, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProductID = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.ProductID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HideField, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProductTypeID = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.ProductTypeID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HideField, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.SalesOrderID = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.SalesOrderID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HideField, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' This hidden column's field name is also passed as the third argument when the grid is built
    ' below.
    Grid_Columns.SalesOrderLineID = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.SalesOrderLineID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HideField, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.StockTypeID = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.StockTypeID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HideField, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.SupplierID = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.SupplierID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HideField, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.TrafficLightID = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.TrafficLightID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.HideField, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' The visible columns are read-only and in the "Sales" group. Those without an explicit width
    ' pass Nothing in the fourth argument and instead carry a number in the eleventh.
    Grid_Columns.SalesOrderLineNoText = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.SalesOrderLineNoText, ColumnType.Text, "Line No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 21, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' The type is Text, yet two date-time format strings are supplied. With this format, 09:05 on
    ' 3 March 2024 shows as "03 Mar 2024 09:05" in 24-hour time.
    Grid_Columns.OrderDateTime = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.OrderDateTime, ColumnType.Text, "Order Date/Time", 140, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
    ' The vbCrLf splits the caption over two header lines. The date-only format shows 3 March 2024
    ' as "03 Mar 2024".
    Grid_Columns.CompositeDispatchDate = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.CompositeDispatchDate, ColumnType.Text, "Actual/Scheduled" & vbCrLf & "Dispatch Date", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
    Grid_Columns.ClientName = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.ClientName, ColumnType.Text, "Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' This caption is also split with vbCrLf, giving a two-line header. That keeps the header
    ' narrow for a column that holds display names.
    Grid_Columns.AccountManagerUserDisplayName = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.AccountManagerUserDisplayName, ColumnType.Text, "Account" & vbCrLf & "Manager", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.StockTypeName = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.StockTypeName, ColumnType.Text, "Stock Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProductTypeName = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.ProductTypeName, ColumnType.Text, "Product Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProductCategoryName = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.ProductCategoryName, ColumnType.Text, "Product Category", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProductFullName = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.ProductFullName, ColumnType.Text, "Product", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 156, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    Grid_Columns.ProducerName = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.ProducerName, ColumnType.Text, "Producer", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    ' With the first format, 1234.5 shows as "1,234.5", 2.0004 as "2" and 0 as "0": at most three
    ' decimals, no trailing zeros. The .NET "g3" format keeps three significant digits, e.g.
    ' 1234.5 gives "1.23e+03".
    Grid_Columns.ItemQty = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.ItemQty, ColumnType.Number, "Order Qty", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
    ' Uses the same formats, width and right alignment as Order Qty, so the two quantity columns
    ' line up side by side.
    Grid_Columns.RequestedQty = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.RequestedQty, ColumnType.Number, "Requested Qty", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)

    ' The spacer's name is a literal, not a data-layer field. It uses the Blank type, width 5 and
    ' right pinning, so it travels with the pinned-right group.
    Grid_Columns.PreSeparator101484 = New GridColumn("PreSeparator101484", ColumnType.Blank, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' Short By Qty is pinned right with the status and edit button, so the shortfall stays visible
    ' when scrolling horizontally. It uses the same number formats as the other quantity columns.
    Grid_Columns.ShortQty = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.ShortQty, ColumnType.Number, "Short By Qty", 90, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
    ' Order Status joins the pinned-right group after Short By Qty. Like the text columns to its
    ' left, it passes a number in the eleventh argument rather than a width.
    Grid_Columns.OrderStatusName = New GridColumn(DAL.Silos.SalesOrderLine_ShortQty.Fields.OrderStatusName, ColumnType.Text, "Order Status", Nothing, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' This is the only column with design permission None instead of ReadOnly or HideField, and
    ' the only one with True in the seventh argument.
    Grid_Columns.EditSalesOrderButton = New GridColumn("GRID_EDITSALESORDERBUTTON", ColumnType.Button, "Sales Order >>", 108, PinnedColumnPosition.Right, PermissionType.None, True, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

    ' Built after all Grid_Columns properties are set. It receives the structure's type, the
    ' SalesOrderLineID field name and the "Sales" group, matching the tab and columns.
    Grid = New Grid("Grid", GetType(Grid_Columns), DAL.Silos.SalesOrderLine_ShortQty.Fields.SalesOrderLineID, PermissionType.None, False, False, True, False, False, False, "Sales", False, Nothing, Nothing, Nothing, False, False)

    ' A single-tab strip whose second argument, "Grid", matches GridTab's Name. Adding a tab means
    ' adding it to this list.
    Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")


    ' This must come after Tabs exists, and it is the only place the stored configuration is
    ' passed on.
    Tabs.UseCustomKeyHandlers(_cfg)

  End Sub


#End Region

End Class
End Namespace
