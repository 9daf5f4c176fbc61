' Builds every control of a pending sales lines list screen in one constructor and exposes each
' through a public property; only the three header labels are bound to IFields members. The
' constructor runs in a fixed sequence. It creates the header and filter panel labels and buttons
' first, then the product text box and the four filter combo boxes with their caption labels. Next
' it fills every shared column property of Grid_Columns, and only then builds the Grid from that
' structure's type and wraps the single grid tab in a TabStrip. Because the column definitions are
' Shared, every Fields instance reads and writes one common set, and the most recently constructed
' instance decides which GridColumn objects it holds.
Imports CloudStreet.WinForms.Controls.Grids

Namespace SalesOrderLine_Pending.List
    ''' <summary>
    ''' Only HeaderPanelTitleLabel, HeaderPanelSubTitleLabel and HeaderPanelUserInfoLabel carry
    ''' Implements clauses. The remaining public properties are ordinary members of this class and
    ''' are reachable only through the concrete Fields type, not through the interface.
    ''' </summary>
    Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields
        
        ''' <summary>
        ''' Holds no instance data, because every member is a Shared property. The structure
        ''' therefore serves only as a type, passed to the Grid constructor through GetType, and as
        ''' a container for the column objects. Friend limits it to this assembly. Because the
        ''' properties are shared, assigning them in one Fields constructor replaces the values seen
        ''' by all other instances.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' The six COLUMN_ properties are built from literal names rather than data field
            ''' constants. All of them except COLUMN_ERRORBUTTON use identical constructor arguments
            ''' apart from that name.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' The seven ID columns from here through StockTypeID are numeric, watermarked
            ''' read-only and have Nothing as caption. In that they match the bookkeeping columns
            ''' above rather than the captioned columns below.
            ''' </summary>
            Public Shared Property DispatchLocationID As GridColumn
            Public Shared Property ProductID As GridColumn
            Public Shared Property SaleByUID As GridColumn
            Public Shared Property SaleLocationID As GridColumn
            Public Shared Property SalesOrderID As GridColumn
            Public Shared Property SalesOrderLineID As GridColumn
            Public Shared Property StockTypeID As GridColumn
            ''' <summary>
            ''' From here through SaleLocationName, each column has a caption, plain ReadOnly
            ''' permission and the "Sales" group string in its fourteenth argument.
            ''' </summary>
            Public Shared Property SalesOrderLineNoText As GridColumn
            Public Shared Property ClientName As GridColumn
            Public Shared Property ProductFullName As GridColumn
            Public Shared Property OutstandingQty As GridColumn
            Public Shared Property OrderDateTime As GridColumn
            Public Shared Property StockTypeName As GridColumn
            Public Shared Property DispatchLocationName As GridColumn
            Public Shared Property SaleByUserDisplayName As GridColumn
            Public Shared Property SaleLocationName As GridColumn
            ''' <summary>
            ''' The only Button-typed column and the only column given ReadWrite permission. Its
            ''' name is a literal rather than a data field constant.
            ''' </summary>
            Public Shared Property EditSalesOrderButton As GridColumn
        End Structure
        
        ''' <summary>
        ''' Assigned once in the constructor. In this class it is read only when the tab strip's
        ''' custom key handlers are installed, at the end of the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        
        ''' <summary>
        ''' Only two ordering rules matter here. Every Grid_Columns property is assigned before the
        ''' Grid receives GetType(Grid_Columns), so no shared column is still Nothing at that point.
        ''' GridTab must also exist before the TabStrip wraps it. Each call creates fresh control
        ''' objects for this instance, but it overwrites the shared column properties for every
        ''' instance.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            ' The configuration is not checked here. A Nothing value is stored as is and only
            ' surfaces when UseCustomKeyHandlers receives it at the end.
            Me._cfg = configuration
            
            ' Size 14 from StyleHelper.GetFont. This is the same size used for the expanded and
            ' collapsed Filters labels, while the subtitle uses 12 and the user info label 8.25.
            Me.HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                    .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
                    .ForeColor = Color.White,
                    .Caption = "Pending Sales"
                }
            
            ' No Caption is given here; only font size 12 and yellow foreground are fixed.
            Me.HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                    .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12),
                    .ForeColor = Color.Yellow
                }
            
            ' The caption is concatenated once, at construction, from the current user's display
            ' name and role joined by " - ". A display name X with role Y therefore reads "X - Y",
            ' and later changes to CurrentUser do not refresh it. AutoSize is off, so the label
            ' keeps whatever size it is given, with text aligned top right. The 8.25! literal uses
            ' the Single type suffix.
            Me.HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                    .Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole,
                    .AutoSize = False,
                    .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25!),
                    .ForeColor = Color.White,
                    .TextAlignment = ContentAlignment.TopRight
                }
            
            ' The expanded and collapsed Filters labels share caption, font and colour. Only the
            ' collapsed one sets TextOrientation to vertical.
            Me.FilterPanelExpandedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                    .Caption = "Filters",
                    .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
                    .ForeColor = Color.White
                }
            
            Me.FilterPanelCollapsedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                    .Caption = "Filters",
                    .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
                    .ForeColor = Color.White,
                    .TextOrientation = Orientation.Vertical
                }
            
            ' Collapse and expand use "<<" and ">>" captions, and all four panel buttons share
            ' height 29. None of the four is given a design permission below, unlike the two
            ' Filters labels and the validation label.
            Me.FilterPanelCollapseButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                    .Caption = "<<",
                    .Height = 29
                }
            
            Me.FilterPanelExpandButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                    .Caption = ">>",
                    .Height = 29
                }
            
            ' Under the WinForms mnemonic convention, the ampersand marks F as the access key, so
            ' Alt+F activates the button if the caption is rendered that way.
            Me.FilterPanelFilterButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                    .Caption = "&Filter",
                    .Height = 29
                }
            
            ' The ampersand sits before l, so the access key is L rather than C, which keeps it
            ' distinct from the Filter button's F.
            Me.FilterPanelClearButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                    .Caption = "C&lear",
                    .Height = 29
                }
            
            ' Starts with an empty caption. The three-argument Color.FromArgb sets red 255, green
            ' 247, blue 91 at full opacity, giving a pale yellow.
            Me.Filter_ValidationLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                    .Caption = "",
                    .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8, True),
                    .ForeColor = Color.FromArgb(255,247,91)
                }
            
            ' Only these three panel controls get an explicit design permission here. The header
            ' labels and the four panel buttons keep whatever ControlPermissions holds by default.
            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
            
            ' The Name "Grid" is the same string passed as the second argument to the TabStrip at
            ' the end of the constructor. Renaming one without the other breaks that match.
            Me.GridTab = New CloudStreet.WinForms.Layout.Tabs.Tab() With {
                    .Name = "Grid",
                    .Caption = "Pending Sales"
                }
            ' "Sales" is the same group string given to the captioned columns, the edit button
            ' column and the Grid itself.
            Me.GridTab.ControlPermissions.SecurityGroup = "Sales"
            
            ' The product filter is a text box rather than a combo box and gets ReadOnly design
            ' permission, unlike the four combo box filters, which get ReadWrite. The nullable
            ' ProductID property further down is a separate member that this constructor never
            ' assigns.
            Me.ProductIDFilterSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
                    .Name = "ProductIDFilterSelector",
                    .IsFilter = True,
                    .Height = 23
                }
            Me.ProductIDFilterSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            
            Me.ProductIDFilterSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                    .ForeColor = Color.White,
                    .Caption = "Product:"
                }
            ' Matches the ReadOnly permission of the product text box. The combo box caption
            ' labels instead mirror their combo boxes' ReadWrite permission.
            Me.ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            
            ' Unlike the other filter inputs, this button is given no Name, Height or design
            ' permission here.
            Me.ProductIDFilterSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button() With {
                    .Caption = ">>"
                }
            ' Each combo box filter follows one pattern: Name equal to its property name, IsFilter
            ' True, height 23 and ReadWrite permission, plus a white caption label with the same
            ' permission. A filter added in the same style needs all of these and a matching pair
            ' of properties at the end of the class.
            Me.StockTypeIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {
                    .Name = "StockTypeIDFilterComboBox",
                    .IsFilter = True,
                    .Height = 23
                }
            Me.StockTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
            
            Me.StockTypeIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                    .ForeColor = Color.White,
                    .Caption = "Stock Type:"
                }
            Me.StockTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
            
            ' Its label reads "Dispatch Depot:", while the name and the matching data field use
            ' DispatchLocation.
            Me.DispatchLocationIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {
                    .Name = "DispatchLocationIDFilterComboBox",
                    .IsFilter = True,
                    .Height = 23
                }
            Me.DispatchLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
            
            Me.DispatchLocationIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                    .ForeColor = Color.White,
                    .Caption = "Dispatch Depot:"
                }
            Me.DispatchLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
            
            ' Same pattern as the other combo box filters; it is the filter paired with the
            ' SaleByUID column.
            Me.SaleByUIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {
                    .Name = "SaleByUIDFilterComboBox",
                    .IsFilter = True,
                    .Height = 23
                }
            Me.SaleByUIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
            
            Me.SaleByUIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                    .ForeColor = Color.White,
                    .Caption = "Sale By:"
                }
            Me.SaleByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
            
            ' The last combo box filter; its label reads "Sale Depot:" for the SaleLocationID
            ' field.
            Me.SaleLocationIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {
                    .Name = "SaleLocationIDFilterComboBox",
                    .IsFilter = True,
                    .Height = 23
                }
            Me.SaleLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
            
            Me.SaleLocationIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                    .ForeColor = Color.White,
                    .Caption = "Sale Depot:"
                }
            Me.SaleLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadWrite
            
            ' The bookkeeping columns use literal names, text type, no pin and ReadOnlyWaterMark
            ' permission. They pass Nothing in the third and fourth positions, where later columns
            ' put a caption and a number, and Nothing in the eleventh position as well.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID",
                  ColumnType.TextColumn,
                  Nothing,
                  Nothing,
                  Telerik.WinControls.UI.PinnedColumnPosition.None,
                  CloudStreet.WinForms.Security.PermissionType.ReadOnlyWaterMark,
                  False,
                  False,
                  False,
                  False,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  ColumnSummaryType.None,
                  Nothing,
                  False,
                  Nothing,
                  ContentAlignment.MiddleLeft,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing)
            
            ' Same arguments as COLUMN_ISVALID apart from the name.
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED",
                  ColumnType.TextColumn,
                  Nothing,
                  Nothing,
                  Telerik.WinControls.UI.PinnedColumnPosition.None,
                  CloudStreet.WinForms.Security.PermissionType.ReadOnlyWaterMark,
                  False,
                  False,
                  False,
                  False,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  ColumnSummaryType.None,
                  Nothing,
                  False,
                  Nothing,
                  ContentAlignment.MiddleLeft,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing)
            
            ' Same arguments as COLUMN_ISVALID apart from the name.
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED",
                  ColumnType.TextColumn,
                  Nothing,
                  Nothing,
                  Telerik.WinControls.UI.PinnedColumnPosition.None,
                  CloudStreet.WinForms.Security.PermissionType.ReadOnlyWaterMark,
                  False,
                  False,
                  False,
                  False,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  ColumnSummaryType.None,
                  Nothing,
                  False,
                  Nothing,
                  ContentAlignment.MiddleLeft,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing)
            
            ' Same arguments as COLUMN_ISVALID apart from the name.
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG",
                  ColumnType.TextColumn,
                  Nothing,
                  Nothing,
                  Telerik.WinControls.UI.PinnedColumnPosition.None,
                  CloudStreet.WinForms.Security.PermissionType.ReadOnlyWaterMark,
                  False,
                  False,
                  False,
                  False,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  ColumnSummaryType.None,
                  Nothing,
                  False,
                  Nothing,
                  ContentAlignment.MiddleLeft,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing)
            
            ' The only column pinned to the left. It differs from the other bookkeeping columns in
            ' two places: that pin, and the 21 in its fourth position. In that same position
            ' OutstandingQty and OrderDateTime pass 90 and the edit button passes 108.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON",
                  ColumnType.TextColumn,
                  Nothing,
                  21,
                  Telerik.WinControls.UI.PinnedColumnPosition.Left,
                  CloudStreet.WinForms.Security.PermissionType.ReadOnlyWaterMark,
                  False,
                  False,
                  False,
                  False,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  ColumnSummaryType.None,
                  Nothing,
                  False,
                  Nothing,
                  ContentAlignment.MiddleLeft,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing)
            
            ' Same arguments as COLUMN_ISVALID apart from the name.
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT",
                  ColumnType.TextColumn,
                  Nothing,
                  Nothing,
                  Telerik.WinControls.UI.PinnedColumnPosition.None,
                  CloudStreet.WinForms.Security.PermissionType.ReadOnlyWaterMark,
                  False,
                  False,
                  False,
                  False,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  ColumnSummaryType.None,
                  Nothing,
                  False,
                  Nothing,
                  ContentAlignment.MiddleLeft,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing)
            
            ' Takes its name from the SalesOrderLine_PendingList.Fields constant, so the grid
            ' column name is exactly that field string. Like the other ID columns it is numeric
            ' and uncaptioned, with ReadOnlyWaterMark permission.
            Grid_Columns.DispatchLocationID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_PendingList.Fields.DISPATCHLOCATIONID,
                  ColumnType.NumericColumn,
                  Nothing,
                  Nothing,
                  Telerik.WinControls.UI.PinnedColumnPosition.None,
                  CloudStreet.WinForms.Security.PermissionType.ReadOnlyWaterMark,
                  False,
                  False,
                  False,
                  False,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  ColumnSummaryType.None,
                  Nothing,
                  False,
                  Nothing,
                  ContentAlignment.MiddleLeft,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing)
            
            ' This shared column is unrelated to the instance property Fields.ProductID further
            ' down, which is a nullable Integer of the same name.
            Grid_Columns.ProductID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_PendingList.Fields.PRODUCTID,
                  ColumnType.NumericColumn,
                  Nothing,
                  Nothing,
                  Telerik.WinControls.UI.PinnedColumnPosition.None,
                  CloudStreet.WinForms.Security.PermissionType.ReadOnlyWaterMark,
                  False,
                  False,
                  False,
                  False,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  ColumnSummaryType.None,
                  Nothing,
                  False,
                  Nothing,
                  ContentAlignment.MiddleLeft,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing)
            
            ' Numeric ID column paired with the SaleByUIDFilterComboBox filter above.
            Grid_Columns.SaleByUID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_PendingList.Fields.SALEBYUID,
                  ColumnType.NumericColumn,
                  Nothing,
                  Nothing,
                  Telerik.WinControls.UI.PinnedColumnPosition.None,
                  CloudStreet.WinForms.Security.PermissionType.ReadOnlyWaterMark,
                  False,
                  False,
                  False,
                  False,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  ColumnSummaryType.None,
                  Nothing,
                  False,
                  Nothing,
                  ContentAlignment.MiddleLeft,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing)
            
            Grid_Columns.SaleLocationID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_PendingList.Fields.SALELOCATIONID,
                  ColumnType.NumericColumn,
                  Nothing,
                  Nothing,
                  Telerik.WinControls.UI.PinnedColumnPosition.None,
                  CloudStreet.WinForms.Security.PermissionType.ReadOnlyWaterMark,
                  False,
                  False,
                  False,
                  False,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  ColumnSummaryType.None,
                  Nothing,
                  False,
                  Nothing,
                  ContentAlignment.MiddleLeft,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing)
            
            Grid_Columns.SalesOrderID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_PendingList.Fields.SALESORDERID,
                  ColumnType.NumericColumn,
                  Nothing,
                  Nothing,
                  Telerik.WinControls.UI.PinnedColumnPosition.None,
                  CloudStreet.WinForms.Security.PermissionType.ReadOnlyWaterMark,
                  False,
                  False,
                  False,
                  False,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  ColumnSummaryType.None,
                  Nothing,
                  False,
                  Nothing,
                  ContentAlignment.MiddleLeft,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing)
            
            ' The same SALESORDERLINEID constant is passed as the third argument to the Grid
            ' constructor, so changing it here without changing it there would make the two names
            ' disagree.
            Grid_Columns.SalesOrderLineID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_PendingList.Fields.SALESORDERLINEID,
                  ColumnType.NumericColumn,
                  Nothing,
                  Nothing,
                  Telerik.WinControls.UI.PinnedColumnPosition.None,
                  CloudStreet.WinForms.Security.PermissionType.ReadOnlyWaterMark,
                  False,
                  False,
                  False,
                  False,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  ColumnSummaryType.None,
                  Nothing,
                  False,
                  Nothing,
                  ContentAlignment.MiddleLeft,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing)
            
            Grid_Columns.StockTypeID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_PendingList.Fields.STOCKTYPEID,
                  ColumnType.NumericColumn,
                  Nothing,
                  Nothing,
                  Telerik.WinControls.UI.PinnedColumnPosition.None,
                  CloudStreet.WinForms.Security.PermissionType.ReadOnlyWaterMark,
                  False,
                  False,
                  False,
                  False,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  ColumnSummaryType.None,
                  Nothing,
                  False,
                  Nothing,
                  ContentAlignment.MiddleLeft,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing)
            
            ' The first captioned column. It uses ReadOnly rather than ReadOnlyWaterMark and has
            ' "Sales" in the fourteenth position and 21 in the eleventh, where the ID columns have
            ' Nothing.
            Grid_Columns.SalesOrderLineNoText = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_PendingList.Fields.SALESORDERLINENOTEXT,
                  ColumnType.TextColumn,
                  "Line No",
                  Nothing,
                  Telerik.WinControls.UI.PinnedColumnPosition.None,
                  CloudStreet.WinForms.Security.PermissionType.ReadOnly,
                  False,
                  False,
                  False,
                  False,
                  21,
                  Nothing,
                  Nothing,
                  "Sales",
                  ColumnSummaryType.None,
                  Nothing,
                  False,
                  Nothing,
                  ContentAlignment.MiddleLeft,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing)
            
            ' Same shape as the line number column. Apart from OrderDateTime, the captioned text
            ' columns differ only in caption and in the eleventh-position number: 21, 100, 156,
            ' 20, 50, 30 and 50 in declaration order.
            Grid_Columns.ClientName = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_PendingList.Fields.CLIENTNAME,
                  ColumnType.TextColumn,
                  "Client",
                  Nothing,
                  Telerik.WinControls.UI.PinnedColumnPosition.None,
                  CloudStreet.WinForms.Security.PermissionType.ReadOnly,
                  False,
                  False,
                  False,
                  False,
                  100,
                  Nothing,
                  Nothing,
                  "Sales",
                  ColumnSummaryType.None,
                  Nothing,
                  False,
                  Nothing,
                  ContentAlignment.MiddleLeft,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing)
            
            ' Carries the largest eleventh-position number of the text columns, 156.
            Grid_Columns.ProductFullName = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_PendingList.Fields.PRODUCTFULLNAME,
                  ColumnType.TextColumn,
                  "Product",
                  Nothing,
                  Telerik.WinControls.UI.PinnedColumnPosition.None,
                  CloudStreet.WinForms.Security.PermissionType.ReadOnly,
                  False,
                  False,
                  False,
                  False,
                  156,
                  Nothing,
                  Nothing,
                  "Sales",
                  ColumnSummaryType.None,
                  Nothing,
                  False,
                  Nothing,
                  ContentAlignment.MiddleLeft,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing)
            
            ' The caption contains vbCrLf, so it splits into "Pending" and "Sale Qty" on two
            ' lines. This is the only column with ColumnSummaryType.Sum and the only one aligned
            ' MiddleRight. The custom format groups digits, keeps at least one integer digit and
            ' shows up to three decimals without trailing zeros. In an English culture, 1234567.8
            ' formats as "1,234,567.8", 2 as "2" and 1.23456 as "1.235". If "g3" is applied as a
            ' .NET format, it keeps three significant digits, so 12.345 gives "12.3" and 1234.5
            ' gives "1.23E+03".
            Grid_Columns.OutstandingQty = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_PendingList.Fields.OUTSTANDINGQTY,
                  ColumnType.NumericColumn,
                  "Pending" & vbCrLf & "Sale Qty",
                  90,
                  Telerik.WinControls.UI.PinnedColumnPosition.None,
                  CloudStreet.WinForms.Security.PermissionType.ReadOnly,
                  False,
                  False,
                  False,
                  False,
                  Nothing,
                  Nothing,
                  Nothing,
                  "Sales",
                  ColumnSummaryType.Sum,
                  "#####,###,###,###,##0.###",
                  False,
                  Nothing,
                  ContentAlignment.MiddleRight,
                  Nothing,
                  Nothing,
                  Nothing,
                  "#####,###,###,###,##0.###",
                  "g3",
                  Nothing)
            
            ' Declared as a TextColumn but centered, with 90 in the fourth position and Nothing in
            ' the eleventh. It supplies "dd MMM yyyy" in both the twenty-third and twenty-fourth
            ' positions, which OutstandingQty fills with its numeric format and "g3". Under .NET
            ' date formatting, this pattern gives a two-digit day, the culture's abbreviated month
            ' name and a four-digit year.
            Grid_Columns.OrderDateTime = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_PendingList.Fields.ORDERDATETIME,
                  ColumnType.TextColumn,
                  "Order Date",
                  90,
                  Telerik.WinControls.UI.PinnedColumnPosition.None,
                  CloudStreet.WinForms.Security.PermissionType.ReadOnly,
                  False,
                  False,
                  False,
                  False,
                  Nothing,
                  Nothing,
                  Nothing,
                  "Sales",
                  ColumnSummaryType.None,
                  Nothing,
                  False,
                  Nothing,
                  ContentAlignment.MiddleCenter,
                  Nothing,
                  Nothing,
                  Nothing,
                  "dd MMM yyyy",
                  "dd MMM yyyy",
                  Nothing)
            
            ' Has the smallest eleventh-position number of the text columns, 20.
            Grid_Columns.StockTypeName = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_PendingList.Fields.STOCKTYPENAME,
                  ColumnType.TextColumn,
                  "Stock Type",
                  Nothing,
                  Telerik.WinControls.UI.PinnedColumnPosition.None,
                  CloudStreet.WinForms.Security.PermissionType.ReadOnly,
                  False,
                  False,
                  False,
                  False,
                  20,
                  Nothing,
                  Nothing,
                  "Sales",
                  ColumnSummaryType.None,
                  Nothing,
                  False,
                  Nothing,
                  ContentAlignment.MiddleLeft,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing)
            
            ' vbCrLf splits the caption into "Dispatch" and "Depot" on two lines.
            Grid_Columns.DispatchLocationName = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_PendingList.Fields.DISPATCHLOCATIONNAME,
                  ColumnType.TextColumn,
                  "Dispatch" & vbCrLf & "Depot",
                  Nothing,
                  Telerik.WinControls.UI.PinnedColumnPosition.None,
                  CloudStreet.WinForms.Security.PermissionType.ReadOnly,
                  False,
                  False,
                  False,
                  False,
                  50,
                  Nothing,
                  Nothing,
                  "Sales",
                  ColumnSummaryType.None,
                  Nothing,
                  False,
                  Nothing,
                  ContentAlignment.MiddleLeft,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing)
            
            ' Shows the user name that goes with the numeric SaleByUID column declared earlier.
            Grid_Columns.SaleByUserDisplayName = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_PendingList.Fields.SALEBYUSERDISPLAYNAME,
                  ColumnType.TextColumn,
                  "Sale By",
                  Nothing,
                  Telerik.WinControls.UI.PinnedColumnPosition.None,
                  CloudStreet.WinForms.Security.PermissionType.ReadOnly,
                  False,
                  False,
                  False,
                  False,
                  30,
                  Nothing,
                  Nothing,
                  "Sales",
                  ColumnSummaryType.None,
                  Nothing,
                  False,
                  Nothing,
                  ContentAlignment.MiddleLeft,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing)
            
            ' Shares the eleventh-position value 50 with the dispatch depot column.
            Grid_Columns.SaleLocationName = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrderLine_PendingList.Fields.SALELOCATIONNAME,
                  ColumnType.TextColumn,
                  "Sale Depot",
                  Nothing,
                  Telerik.WinControls.UI.PinnedColumnPosition.None,
                  CloudStreet.WinForms.Security.PermissionType.ReadOnly,
                  False,
                  False,
                  False,
                  False,
                  50,
                  Nothing,
                  Nothing,
                  "Sales",
                  ColumnSummaryType.None,
                  Nothing,
                  False,
                  Nothing,
                  ContentAlignment.MiddleLeft,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing)
            
            ' Named "GRID_EDITSALESORDERBUTTON", which is neither the property name nor a data
            ' field constant, so no field string from the data list matches it. It is pinned
            ' right, takes 108 in the fourth position and is the only column with True in the
            ' seventh position.
            Grid_Columns.EditSalesOrderButton = New GridColumn("GRID_EDITSALESORDERBUTTON",
                  ColumnType.Button,
                  "Sales Order >>",
                  108,
                  Telerik.WinControls.UI.PinnedColumnPosition.Right,
                  CloudStreet.WinForms.Security.PermissionType.ReadWrite,
                  True,
                  False,
                  False,
                  False,
                  Nothing,
                  Nothing,
                  Nothing,
                  "Sales",
                  ColumnSummaryType.None,
                  Nothing,
                  False,
                  Nothing,
                  ContentAlignment.MiddleLeft,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing,
                  Nothing)
            
            ' Built only after every Grid_Columns property above is set, and it receives the
            ' structure as a Type rather than a list of columns. The name "Grid" matches GridTab's
            ' name and the TabStrip argument. The third argument repeats the SalesOrderLineID
            ' column's field constant, and "Sales" in the eleventh position matches the tab's
            ' security group.
            Me.Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid",
                  GetType(Grid_Columns),
                  QUAVIRA.Common.DAL.Silos.SalesOrderLine_PendingList.Fields.SALESORDERLINEID,
                  CloudStreet.WinForms.Security.PermissionType.ReadWrite,
                  False,
                  False,
                  False,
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
            
            ' Wraps an array literal holding only GridTab in a new List, so the strip holds
            ' exactly one tab. The trailing "Grid" matches GridTab.Name.
            Me.Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(New List(Of CloudStreet.WinForms.Layout.Tabs.Tab)(New CloudStreet.WinForms.Layout.Tabs.Tab() {Me.GridTab}), "Grid")
            ' Must run after Tabs is assigned, since it is called on that instance. This is the
            ' only read of _cfg in the class.
            Me.Tabs.UseCustomKeyHandlers(_cfg)
        End Sub
        
        ''' <summary>
        ''' The three header label properties are the IFields members; all three are assigned early
        ''' in the constructor.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Plain auto-implemented properties. Each is assigned in the constructor and can be
        ''' replaced afterwards, because they are not ReadOnly.
        ''' </summary>
        Public Property FilterPanelClearButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelFilterButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapseButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Filter_ValidationLabel As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' A property initializer, so it runs before the constructor body on every instance. It is
        ''' nullable and has a public setter, so the value can later be replaced or set to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4361
        Public Property Tabs As CloudStreet.WinForms.Layout.Tabs.TabStrip
        Public Property GridTab As CloudStreet.WinForms.Layout.Tabs.Tab
        Public Property ProductIDFilterSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        ''' <summary>
        ''' Never assigned in this class, so it stays Nothing until assigned from outside. It is not
        ''' the shared Grid_Columns.ProductID column.
        ''' </summary>
        Public Property ProductID As Integer?
        Public Property ProductIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property ProductIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property StockTypeIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property StockTypeIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property DispatchLocationIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property DispatchLocationIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property SaleByUIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property SaleByUIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property SaleLocationIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property SaleLocationIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Assigned near the end of the constructor, after all shared column definitions exist.
        ''' </summary>
        Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid
    End Class
End Namespace
