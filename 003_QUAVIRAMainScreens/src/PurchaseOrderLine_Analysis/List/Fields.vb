' Builds every control a purchase-analysis list screen needs: header labels, a collapsible filter
' panel, four filter inputs, an export button, one tab and a grid with its column definitions. The
' constructor does all the work in a fixed order: header, filter panel, permission overrides,
' filter inputs, grid columns, the grid, then the tab strip. Column definitions are written into
' the shared properties of the nested Grid_Columns structure before the Grid is constructed with
' GetType(Grid_Columns), so those properties are filled when the Grid constructor runs. Because
' those properties are Shared, every new Fields instance overwrites the column objects for all
' readers.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Silos
Imports System.Drawing

Namespace PurchaseOrderLine_Analysis.List
    ''' <summary>
    ''' Only the three header labels are reached through Interfaces.IFields; every other control is
    ''' a plain public property, so code that holds only the interface cannot see them.
    ''' </summary>
    Public Class Fields
        Implements Interfaces.IFields

#Region "Implementation"

        ''' <summary>
        ''' Held for the single call to Tabs.UseCustomKeyHandlers at the end of the constructor;
        ''' nothing else in this class reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region "Header Fields"

        ''' <summary>
        ''' These three properties carry Implements clauses, so code working through IFields reaches
        ''' the same Label objects created in the constructor.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements Interfaces.IFields.HeaderPanelUserInfoLabel

#End Region

#Region "Filter Fields"

        ''' <summary>
        ''' The Filter, Clear, Collapse and Expand buttons are created with a height of 29 and no
        ''' Name, and no DesignPermissionType is set on any of them here.
        ''' </summary>
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        ''' <summary>
        ''' Created with an empty caption, so the label has no text until other code writes to it.
        ''' </summary>
        Public Property Filter_ValidationLabel As Label

#End Region

#Region "Screen Data Fields"

        ''' <summary>
        ''' The property initializer runs before the constructor body, and the type is Integer?, so
        ''' callers may replace the value or set it to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4139

#End Region

#Region "Tabs"

        ''' <summary>
        ''' Built at the end of the constructor and holds GridTab as its only tab.
        ''' </summary>
        Public Property Tabs As TabStrip

#End Region

#Region "Grid Tab Fields"

        Public Property GridTab As Tab
        Public Property ExportReportButton As Button
        ''' <summary>
        ''' Accepts whole numbers from -2,000,000,000 to 2,000,000,000, a range that fits inside
        ''' Integer, whose limits are about ±2,147,483,647.
        ''' </summary>
        Public Property PurchaseOrderNoFilterTextBox As MaskedNumericTextBox(Of Integer)
        Public Property PurchaseOrderNoFilterTextBox_Label As Label
        ''' <summary>
        ''' The product filter is a plain text box with a "&gt;&gt;" button beside it, and the
        ''' chosen product's ID is held apart in ProductID, which nothing in this file sets.
        ''' </summary>
        Public Property ProductIDFilterSelector As NonMaskedTextBox
        Public Property ProductID As Integer?
        Public Property ProductIDFilterSelector_Button As Button
        Public Property ProductIDFilterSelector_Label As Label
        ''' <summary>
        ''' Both filter combo boxes are created empty; no items or data source are assigned in this
        ''' file.
        ''' </summary>
        Public Property ProducerIDFilterComboBox As ComboBox
        Public Property ProducerIDFilterComboBox_Label As Label
        Public Property OrderStatusIDFilterComboBox As ComboBox
        Public Property OrderStatusIDFilterComboBox_Label As Label
        Public Property Grid As Grid

#End Region

#Region "Constructors"

        Public Sub New(configuration As Configuration)

            ' Stored first, but the only use comes at the end of the constructor, after Tabs
            ' exists.
            _cfg = configuration

#Region "Header Fields"

            'Header's Main Title
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Purchase Analysis"
            }

            ' No caption is set here, unlike the title label above it.
            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' The interpolated caption is evaluated once, when Fields is constructed, so a later
            ' change to WFSV.CurrentUser does not update it. AutoSize is off so TopRight alignment
            ' places the text against the right edge of the label's fixed bounds.
            HeaderPanelUserInfoLabel = New Label With {
                .Caption = $"{WFSV.CurrentUser.DisplayName} - {WFSV.CurrentUser.UserRole}",
                .AutoSize = False,
                .Font = StyleHelper.GetFont(8.25, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
            }

#End Region

#Region "Filter Fields"

            ' The two "Filters" labels differ only in TextOrientation; the vertical one belongs to
            ' the collapsed state of the panel.
            FilterPanelExpandedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White
            }
            FilterPanelCollapsedFilterLabel = New Label With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }
            ' "<<" and ">>" label the collapse and expand buttons, each pairing with one of the
            ' two "Filters" labels above.
            FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
            ' Under the usual Windows caption convention, the ampersand marks the mnemonic letter:
            ' F for Filter and L for Clear, and later X for the export button.
            FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}
            ' The colour is built from three byte components in red, green, blue order, because
            ' FromArgb with three arguments takes no alpha value.
            Filter_ValidationLabel = New Label() With {
                .Caption = "",
                .Font = StyleHelper.GetFont(8, True, False),
                .ForeColor = Color.FromArgb(&HFF, &HF7, &H5B)
            }

#End Region


#Region "Prevent auto permissions for defined controls"

            ' The three filter-panel labels get ForceSuper, the same type the Purchase Order No,
            ' Producer and Order Status inputs and their labels receive below.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ForceSuper
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ForceSuper
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ForceSuper

#End Region

#Region "Grid Tab Fields"

            ' The Name "Grid" is the same string passed as the second argument when Tabs is built,
            ' so renaming one without the other breaks the match.
            GridTab = New Tab() With {
                .Name = "Grid",
                .Caption = "Purchase Analysis"
            }
            ' "Purchases" is also the security group given to the export button, the Grid and
            ' every captioned data column except the dropdown button column.
            GridTab.ControlPermissions.SecurityGroup = "Purchases"

            ' The button gets a Name and, like the filter buttons, a height of 29; IsDataAction is
            ' set to False here.
            ExportReportButton = New Button() With {
                .Caption = "E&xport to Excel",
                .Name = "ExportReport",
                .Height = 29,
                .IsDataAction = False
            }
            ExportReportButton.ControlPermissions.SecurityGroup = "Purchases"


            ' The standard format "d0" writes a whole number with no group separators and no
            ' leading zeros, so 12345 shows as "12345".
            PurchaseOrderNoFilterTextBox = New MaskedNumericTextBox(Of Integer) With {
                .Name = "PurchaseOrderNoFilterTextBox",
                .FormatString = "d0",
                .MinValue = -2000000000,
                .MaxValue = 2000000000,
                .IsFilter = True,
                .Height = 23
            }
            PurchaseOrderNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.ForceSuper

            PurchaseOrderNoFilterTextBox_Label = New Label With {
                .ForeColor = Color.White,
                .Caption = "Purchase Order No:"
            }
            ' Each filter label takes the same DesignPermissionType as the input it describes.
            PurchaseOrderNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ForceSuper
            ProductIDFilterSelector = New NonMaskedTextBox() With {
                .Name = "ProductIDFilterSelector",
                .IsFilter = True,
                .Height = 23
            }
            ' The product selector and its label use ForceRestrict, while the other three filters
            ' and their labels use ForceSuper.
            ProductIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ForceRestrict

            ProductIDFilterSelector_Label = New Label With {
                .ForeColor = Color.White,
                .Caption = "Product:"
            }
            ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ForceRestrict
            ' Unlike the other buttons, this one gets no Name and no Height here.
            ProductIDFilterSelector_Button = New Button() With {.Caption = ">>"}

            ProducerIDFilterComboBox = New ComboBox() With {
                .Name = "ProducerIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            ProducerIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ForceSuper

            ProducerIDFilterComboBox_Label = New Label With {
                .ForeColor = Color.White,
                .Caption = "Producer:"
            }
            ProducerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ForceSuper
            OrderStatusIDFilterComboBox = New ComboBox() With {
                .Name = "OrderStatusIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            OrderStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ForceSuper

            OrderStatusIDFilterComboBox_Label = New Label With {
                .ForeColor = Color.White,
                .Caption = "Order Status:"
            }
            OrderStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ForceSuper

            ' Six bookkeeping columns use literal names, a Text type, no header and
            ' ForceLessThanSuper, the same permission type the ID columns below receive. Only
            ' COLUMN_ERRORBUTTON differs, with 21 as its fourth argument and a pin to the left.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceLessThanSuper, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceLessThanSuper, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceLessThanSuper, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceLessThanSuper, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.ForceLessThanSuper, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceLessThanSuper, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The ID columns are Numeric with no header and ForceLessThanSuper. Their names come
            ' from constants in PurchaseOrderLine_AnalysisList.Fields, not from literals, so they
            ' follow any change to those constants.
            Grid_Columns.OrderStatusID = New GridColumn(PurchaseOrderLine_AnalysisList.Fields.ORDERSTATUSID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceLessThanSuper, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProducerID = New GridColumn(PurchaseOrderLine_AnalysisList.Fields.PRODUCERID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceLessThanSuper, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductID = New GridColumn(PurchaseOrderLine_AnalysisList.Fields.PRODUCTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceLessThanSuper, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PurchaseOrderID = New GridColumn(PurchaseOrderLine_AnalysisList.Fields.PURCHASEORDERID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceLessThanSuper, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The same PURCHASEORDERLINEID constant is passed as the third argument when the Grid
            ' is constructed below.
            Grid_Columns.PurchaseOrderLineID = New GridColumn(PurchaseOrderLine_AnalysisList.Fields.PURCHASEORDERLINEID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceLessThanSuper, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PurchaseOrderNo = New GridColumn(PurchaseOrderLine_AnalysisList.Fields.PURCHASEORDERNO, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceLessThanSuper, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SupplierID = New GridColumn(PurchaseOrderLine_AnalysisList.Fields.SUPPLIERID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceLessThanSuper, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.TrafficLightID = New GridColumn(PurchaseOrderLine_AnalysisList.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceLessThanSuper, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The first captioned column is pinned left with ForceRestrict; its eleventh argument
            ' is 21, and the text columns that follow carry 50, 25, 156 or 3 in that position.
            Grid_Columns.PurchaseOrderLineNoText = New GridColumn(PurchaseOrderLine_AnalysisList.Fields.PURCHASEORDERLINENOTEXT, ColumnType.Text, "Line No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.ForceRestrict, False, False, False, False, 21, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A Separator column named as it stands, with 5 as its fourth argument and pinned
            ' left; it is assigned, and declared in Grid_Columns, between Line No and Supplier.
            Grid_Columns.PostSeparator104682 = New GridColumn("PostSeparator104682", ColumnType.Separator, Nothing, 5, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.ForceRestrict, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SupplierName = New GridColumn(PurchaseOrderLine_AnalysisList.Fields.SUPPLIERNAME, ColumnType.Text, "Supplier", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceRestrict, False, False, False, False, 50, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The column type is Text, yet both format positions hold "dd/MM/yyyy", which writes a
            ' two-digit day, then a two-digit month, then a four-digit year. The content is
            ' centred.
            Grid_Columns.OrderDateTime = New GridColumn(PurchaseOrderLine_AnalysisList.Fields.ORDERDATETIME, ColumnType.Text, "Order Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceRestrict, False, False, False, False, Nothing, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd/MM/yyyy", "dd/MM/yyyy", Nothing)
            Grid_Columns.DeliveryLocationName = New GridColumn(PurchaseOrderLine_AnalysisList.Fields.DELIVERYLOCATIONNAME, ColumnType.Text, "Delivery Depot", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceRestrict, False, False, False, False, 50, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StockTypeName = New GridColumn(PurchaseOrderLine_AnalysisList.Fields.STOCKTYPENAME, ColumnType.Text, "Stock Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceRestrict, False, False, False, False, 25, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductFullName = New GridColumn(PurchaseOrderLine_AnalysisList.Fields.PRODUCTFULLNAME, ColumnType.Text, "Product", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceRestrict, False, False, False, False, 156, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SupplierQuoteName = New GridColumn(PurchaseOrderLine_AnalysisList.Fields.SUPPLIERQUOTENAME, ColumnType.Text, "Supplier Quote", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceRestrict, False, False, False, False, 25, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf splits the header over two lines, "Case" over "Size". Under "n0" the value
            ' 1234 shows as "1,234" in a culture that uses commas for grouping.
            Grid_Columns.BatchSize = New GridColumn(PurchaseOrderLine_AnalysisList.Fields.BATCHSIZE, ColumnType.Numeric, "Case" & vbCrLf & "Size", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceRestrict, False, False, False, False, Nothing, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' The header is an empty string and the eleventh argument is 3; the code sits centred
            ' just before the Case Price column.
            Grid_Columns.CurrencyCode = New GridColumn(PurchaseOrderLine_AnalysisList.Fields.CURRENCYCODE, ColumnType.Text, "", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceRestrict, False, False, False, False, 3, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' In the custom pattern, the commas switch on group separators placed by the culture,
            ' not at the positions written, and ".0000" forces four decimals. So 1234.5 shows as
            ' "1,234.5000", the same as "n4" gives.
            Grid_Columns.BatchPrice = New GridColumn(PurchaseOrderLine_AnalysisList.Fields.BATCHPRICE, ColumnType.Numeric, "Case" & vbCrLf & "Price", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceRestrict, False, False, False, False, Nothing, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.0000", "n4", Nothing)
            ' The two formats differ. "0.###" keeps up to three decimals and drops trailing zeros,
            ' so 12.5 gives "12.5". "g3" keeps three significant digits, so 1234 gives "1.23E+03".
            Grid_Columns.BatchQty = New GridColumn(PurchaseOrderLine_AnalysisList.Fields.BATCHQTY, ColumnType.Numeric, "Case" & vbCrLf & "Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceRestrict, False, False, False, False, Nothing, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            ' Uses the same header layout, width and format pair as Case Qty.
            Grid_Columns.ExtraQty = New GridColumn(PurchaseOrderLine_AnalysisList.Fields.EXTRAQTY, ColumnType.Numeric, "Extra" & vbCrLf & "Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceRestrict, False, False, False, False, Nothing, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            ' The only column with ColumnSummaryType.Sum, and its summary has its own two-decimal
            ' format. Lines of 1500 and 250.5 give a summary of "1,750.50".
            Grid_Columns.LinePrice = New GridColumn(PurchaseOrderLine_AnalysisList.Fields.LINEPRICE, ColumnType.Numeric, "Line" & vbCrLf & "Price", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceRestrict, False, False, False, False, Nothing, Nothing, Nothing, "Purchases", ColumnSummaryType.Sum, "#####,###,###,###,##0.00", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)
            ' The status name is the visible text counterpart of the OrderStatusID column declared
            ' above.
            Grid_Columns.OrderStatusName = New GridColumn(PurchaseOrderLine_AnalysisList.Fields.ORDERSTATUSNAME, ColumnType.Text, "Order Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ForceRestrict, False, False, False, False, 25, Nothing, Nothing, "Purchases", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Pinned right, with ForceSuper and the "Universal Full Access" group, unlike the data
            ' columns. Each of its three menu items names this column as its fourth argument and
            ' has its own security group. Only the first item passes True as the sixth argument.
            Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ForceSuper, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing,
                New List(Of DropDownButtonMenuItem) From {
                    New DropDownButtonMenuItem("GRID_EDITPURCHASEORDERBUTTON", "Purchase Order Details >>", Nothing, "GridDropdownButton", "Purchases", True, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                    New DropDownButtonMenuItem("GRID_EDITSUPPLIERBUTTON", "Supplier Details >>", Nothing, "GridDropdownButton", "Suppliers", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
                    New DropDownButtonMenuItem("GRID_EDITPRODUCTBUTTON", "Product Details >>", Nothing, "GridDropdownButton", "Products", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing)
                }, Nothing, Nothing, Nothing)

            ' Built only after every Grid_Columns property has been assigned, because the Grid
            ' receives the structure's type, not the column objects. It uses the
            ' PURCHASEORDERLINEID constant and the "Purchases" group.
            Grid = New Grid("Grid", GetType(Grid_Columns), PurchaseOrderLine_AnalysisList.Fields.PURCHASEORDERLINEID, PermissionType.ForceSuper, False, False, True, False, False, False, "Purchases", False, Nothing, Nothing, Nothing, False, False)

#End Region

#Region "Tabs"

            ' The list holds GridTab alone, and the second argument matches that tab's Name.
            Tabs = New TabStrip(New List(Of Tab) From {
                GridTab
            }, "Grid")

            ' Must follow construction of Tabs, since it is called on the new instance; this is
            ' the only place _cfg is used.
            Tabs.UseCustomKeyHandlers(_cfg)

#End Region

        End Sub

#End Region

        ''' <summary>
        ''' A Friend structure with only Shared properties, so no instance is needed. Its type is
        ''' handed to the Grid, and one set of values is shared by every Fields object, the most
        ''' recently constructed one winning.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property OrderStatusID As GridColumn
            Public Shared Property ProducerID As GridColumn
            Public Shared Property ProductID As GridColumn
            Public Shared Property PurchaseOrderID As GridColumn
            Public Shared Property PurchaseOrderLineID As GridColumn
            Public Shared Property PurchaseOrderNo As GridColumn
            Public Shared Property SupplierID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            ''' <summary>
            ''' The properties are declared in the same order as the constructor assigns them:
            ''' bookkeeping columns first, then IDs, then captioned columns.
            ''' </summary>
            Public Shared Property PurchaseOrderLineNoText As GridColumn
            Public Shared Property PostSeparator104682 As GridColumn
            Public Shared Property SupplierName As GridColumn
            Public Shared Property OrderDateTime As GridColumn
            Public Shared Property DeliveryLocationName As GridColumn
            Public Shared Property StockTypeName As GridColumn
            Public Shared Property ProductFullName As GridColumn
            Public Shared Property SupplierQuoteName As GridColumn
            Public Shared Property BatchSize As GridColumn
            Public Shared Property CurrencyCode As GridColumn
            Public Shared Property BatchPrice As GridColumn
            Public Shared Property BatchQty As GridColumn
            Public Shared Property ExtraQty As GridColumn
            Public Shared Property LinePrice As GridColumn
            Public Shared Property OrderStatusName As GridColumn
            ''' <summary>
            ''' Declared last, matching the single right-pinned column assigned last in the
            ''' constructor.
            ''' </summary>
            Public Shared Property GridDropdownButton As GridColumn
        End Structure
    End Class
End Namespace
