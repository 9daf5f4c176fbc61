' Builds, in one constructor, every control a supplier price list screen uses: header labels, a
' collapsible filter panel, search and filter inputs, action buttons, one grid tab and the grid's
' column set. The constructor first fills the Shared column properties of Grid_Columns, then
' creates the Grid from that structure's type. It then wraps the grid tab in a TabStrip and
' attaches key handlers using the injected configuration. Because the column properties are
' Shared, each new Fields instance overwrites the definitions seen by every other instance. No
' events are wired and no layout is set here; the class only creates and configures controls.
Option Strict On
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Enums
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace SupplierPrice.List
    ''' <summary>
    ''' Only the three header labels are tied to IFields members; the filter, grid and button
    ''' properties are reachable only through the concrete Fields type.
    ''' </summary>
    Public Class Fields
        Implements IFields

#Region "Header Panel"

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region "Filter Panel"

        Public Property FilterPanelClearButton As Button

        Public Property FilterPanelFilterButton As Button

        Public Property FilterPanelExpandedFilterLabel As Label

        Public Property FilterPanelCollapsedFilterLabel As Label

        Public Property FilterPanelCollapseButton As Button

        Public Property FilterPanelExpandButton As Button

        Public Property Filter_ValidationLabel As Label

#End Region


        ''' <summary>
        ''' The initializer runs for each instance before the constructor body, which leaves the
        ''' value unchanged; being nullable, it can later be cleared to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 254

        ''' <summary>
        ''' Kept only so the constructor can hand it to Tabs.UseCustomKeyHandlers; nothing else in
        ''' the class reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Order matters here: the Grid_Columns properties are assigned before the Grid is created,
        ''' since the Grid receives only GetType(Grid_Columns) and no column instances. GridTab must
        ''' also exist before the TabStrip is built around it. A Nothing configuration is stored as
        ''' given and passed on unchanged at the end.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            ' Title and subtitle use StyleHelper fonts of size 14 and 12. The subtitle gets no
            ' caption in this constructor, so any text it shows must be assigned elsewhere.
            Me.HeaderPanelTitleLabel = New Label() With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Supplier Prices"
                     }
            Me.HeaderPanelSubTitleLabel = New Label() With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
                     }
            ' The caption joins the current user's display name and role with " - " and is read
            ' once at construction, so a later change to WFSV.CurrentUser is not reflected.
            ' AutoSize is off and alignment is TopRight, so the text sits against the right edge
            ' of whatever bounds the label is given.
            Me.HeaderPanelUserInfoLabel = New Label() With {
                .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                .AutoSize = False,
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25F, False, False),
                .ForeColor = Color.White,
                .TextAlignment = ContentAlignment.TopRight
                }

            ' Two labels carry the same "Filters" caption: one horizontal for the expanded panel
            ' and one vertical for the collapsed strip, so the panel is named in either state.
            Me.FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            Me.FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = System.Windows.Forms.Orientation.Vertical}
            ' Collapse and expand are separate controls rather than one button with a changing
            ' caption. Like Filter and Clear, both use height 29, matching the grid action
            ' buttons.
            Me.FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
            Me.FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}


            ' The letters after & across this screen's buttons are F, l, C, S, A, E and r. A new
            ' caption should pick a letter outside that set so the access keys stay distinct.
            Me.FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
            Me.FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}
            ' Starts with no text. Its bold size-8 font and non-white colour set it apart from the
            ' white filter captions.
            Me.Filter_ValidationLabel = New Label() With {.Caption = "", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8, True, False), .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)}


            ' The filter title labels and the validation label get PermissionType.None as their
            ' design permission, as do most filter inputs below, while the Supplier and Product
            ' selectors use Read.
            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.None

            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.None


            ' The tab, the Save button and the three action buttons all name the same "Supplier
            ' Prices" security group as the grid and most visible columns. Renaming the group
            ' means changing every one of these strings together.
            Me.GridTab = New Tab() With {.Name = "Grid", .Caption = "Supplier Prices"}
            Me.GridTab.ControlPermissions.SecurityGroup = "Supplier Prices"
            ' Cancel and Save are both left out of default tab order. Save is flagged IsDataAction
            ' and gets a security group; Cancel gets neither.
            Me.GridCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            Me.GridSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

            Me.GridSaveButton.ControlPermissions.SecurityGroup = "Supplier Prices"

            ' Each action button gets a Name besides its caption. The import caption ends in ">>"
            ' like the selector buttons.
            Me.AddSupplierQuoteButton = New Button() With {.Caption = "&Add Supplier Quote", .Name = "AddSupplierQuote", .Height = 29, .IsDataAction = True}
            Me.AddSupplierQuoteButton.ControlPermissions.SecurityGroup = "Supplier Prices"
            Me.EditExportPricesButton = New Button() With {.Caption = "&Export Prices", .Name = "EditExportPrices", .Height = 29, .IsDataAction = True}
            Me.EditExportPricesButton.ControlPermissions.SecurityGroup = "Supplier Prices"
            Me.ViewSupplierPriceImportButton = New Button() With {.Caption = "Impo&rt Prices >>", .Name = "ViewSupplierPriceImport", .Height = 29, .IsDataAction = True}
            Me.ViewSupplierPriceImportButton.ControlPermissions.SecurityGroup = "Supplier Prices"

            ' Every filter input is flagged IsFilter, has a Name equal to its property name and
            ' height 23. Each has a matching _Label whose caption ends in a colon.
            Me.DBSearchTextFilterTextBox = New NonMaskedTextBox() With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
            Me.DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.None
            Me.DBSearchTextFilterTextBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Search:"}
            Me.DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
            Me.StockTypeIDFilterComboBox = New ComboBox() With {.Name = "StockTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.StockTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
            Me.StockTypeIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Stock Type:"}
            Me.StockTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
            ' Supplier and Product are picked through a NonMaskedTextBox plus a ">>" button rather
            ' than a combo box. Each also has a nullable Integer property of the same stem
            ' declared beside it.
            Me.SupplierIDFilterSelector = New NonMaskedTextBox() With {.Name = "SupplierIDFilterSelector", .IsFilter = True, .Height = 23}
            Me.SupplierIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Read
            Me.SupplierIDFilterSelector_Label = New Label() With {.ForeColor = Color.White, .Caption = "Supplier:"}
            Me.SupplierIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Read
            ' Selector buttons get no Name, Height or permission settings, unlike the inputs they
            ' accompany.
            Me.SupplierIDFilterSelector_Button = New Button() With {.Caption = ">>"}
            Me.SupplierQuoteIDFilterComboBox = New ComboBox() With {.Name = "SupplierQuoteIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.SupplierQuoteIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
            Me.SupplierQuoteIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Quote:"}
            Me.SupplierQuoteIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
            Me.ProductTypeIDFilterComboBox = New ComboBox() With {.Name = "ProductTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
            Me.ProductTypeIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Product Type:"}
            Me.ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None
            Me.ProductIDFilterSelector = New NonMaskedTextBox() With {.Name = "ProductIDFilterSelector", .IsFilter = True, .Height = 23}
            Me.ProductIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Read
            Me.ProductIDFilterSelector_Label = New Label() With {.ForeColor = Color.White, .Caption = "Product:"}
            Me.ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Read
            Me.ProductIDFilterSelector_Button = New Button() With {.Caption = ">>"}
            Me.ProducerIDFilterComboBox = New ComboBox() With {.Name = "ProducerIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.ProducerIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.None
            Me.ProducerIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Producer:"}
            Me.ProducerIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.None

            ' The six COLUMN_* columns use literal names instead of SupplierPrice_List field
            ' constants and are String columns with no caption. Only COLUMN_ERRORBUTTON gets a
            ' width (21) and a left pin.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' These key and flag columns take their names from SupplierPrice_List.Fields but, like
            ' the COLUMN_* set, pass no caption and no security group.
            Grid_Columns.IsActive = New GridColumn(SupplierPrice_List.Fields.ISACTIVE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProducerID = New GridColumn(SupplierPrice_List.Fields.PRODUCERID, ColumnType.Int32, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductTypeID = New GridColumn(SupplierPrice_List.Fields.PRODUCTTYPEID, ColumnType.Int32, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StockTypeID = New GridColumn(SupplierPrice_List.Fields.STOCKTYPEID, ColumnType.Int32, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SupplierPriceID = New GridColumn(SupplierPrice_List.Fields.SUPPLIERPRICEID, ColumnType.Int32, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Write, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' List columns pass two fields from a lookup silo, an ID field and a name field; for
            ' example, Supplier_SimpleList SUPPLIERID with SUPPLIERNAME. The Supplier column
            ' differs from Supplier Quote and Product by passing False rather than True as its
            ' tenth argument.
            Grid_Columns.SupplierID = New GridColumn(SupplierPrice_List.Fields.SUPPLIERID, ColumnType.List, "Supplier", Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, True, False, Nothing, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Supplier_SimpleList.Fields.SUPPLIERID, Supplier_SimpleList.Fields.SUPPLIERNAME, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SupplierQuoteID = New GridColumn(SupplierPrice_List.Fields.SUPPLIERQUOTEID, ColumnType.List, "Supplier Quote", Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, True, True, Nothing, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.SUPPLIERQUOTEID, QUAVIRA.Common.DAL.Silos.SupplierQuote.Fields.SUPPLIERQUOTENAME, Nothing, Nothing, Nothing, Nothing)
            ' StockTypeName, ProductVolume and CurrencyCode use PermissionType.Read, while the
            ' list and case columns use None. vbCrLf splits a header over two lines, as with
            ' "Stock" and "Type".
            Grid_Columns.StockTypeName = New GridColumn(SupplierPrice_List.Fields.STOCKTYPENAME, ColumnType.String, "Stock" & vbCrLf & "Type", Nothing, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 20, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductID = New GridColumn(SupplierPrice_List.Fields.PRODUCTID, ColumnType.List, "Product", Nothing, PinnedColumnPosition.None, PermissionType.None, False, False, True, True, Nothing, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Product_SimpleList.Fields.PRODUCTID, Product_SimpleList.Fields.PRODUCTFULLNAME, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductVolume = New GridColumn(SupplierPrice_List.Fields.PRODUCTVOLUME, ColumnType.Int32, "Volume" & vbCrLf & "(litres)", 90, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, Nothing, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.00", "n2", Nothing)

            ' Case Size and Case Price are the only columns passing values as the twelfth and
            ' thirteenth arguments: 0 with 2000000000 for the Int32 size, and 0 with
            ' 1000000000000L for the Decimal price. The second number exceeds the Int32 maximum of
            ' 2147483647, so it is written as a Long.
            Grid_Columns.BatchSize = New GridColumn(SupplierPrice_List.Fields.BATCHSIZE, ColumnType.Int32, "Case" & vbCrLf & "Size", 60, PinnedColumnPosition.None, PermissionType.None, False, False, True, True, Nothing, 0, 2000000000, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
            ' Price shows four decimals ("n4" and a four-place pattern) while size shows none
            ' ("n0"); both are right-aligned.
            Grid_Columns.BatchPrice = New GridColumn(SupplierPrice_List.Fields.BATCHPRICE, ColumnType.Decimal, "Case" & vbCrLf & "Price", 90, PinnedColumnPosition.None, PermissionType.None, False, False, False, True, Nothing, 0, 1000000000000L, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.0000", "n4", Nothing)
            Grid_Columns.CurrencyCode = New GridColumn(SupplierPrice_List.Fields.CURRENCYCODE, ColumnType.String, "Currency", Nothing, PinnedColumnPosition.None, PermissionType.Read, False, False, False, False, 3, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The delete column is a Button column captioned "X", 22 wide and pinned right. It is
            ' the only column passing True as the eighth argument, and it uses a literal name.
            Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 22, PinnedColumnPosition.Right, PermissionType.None, False, True, False, False, Nothing, Nothing, Nothing, "Supplier Prices", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


            ' For DBSearch -- set IsFilter = True here if we need to filter out records from the grid based on the control
            Me.Grid = New Grid("Grid", GetType(Grid_Columns), SupplierPrice_List.Fields.SUPPLIERPRICEID, PermissionType.None,
                    False, False, False, False, True, False, "Supplier Prices", True, Nothing, Nothing, Nothing, False, False)

            ' The second argument "Grid" matches GridTab.Name, so renaming the tab means changing
            ' this string as well.
            Me.Tabs = New TabStrip(New List(Of Tab) From {Me.GridTab}, "Grid")


            ' Runs last, after Tabs has been assigned; calling it before the TabStrip is built
            ' would dereference a Tabs that is still Nothing.
            Me.Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

#Region "Tabs"

        Public Property Tabs As TabStrip

        Public Property GridTab As Tab


#End Region

#Region "Buttons"

        Public Property GridSaveButton As Button

        Public Property GridCancelButton As Button


        Public Property AddSupplierQuoteButton As Button
        Public Property EditExportPricesButton As Button

        Public Property ViewSupplierPriceImportButton As Button

#End Region

#Region "DBSearch"
        Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As Label
        Public Property StockTypeIDFilterComboBox As ComboBox
        Public Property StockTypeIDFilterComboBox_Label As Label
        Public Property SupplierIDFilterSelector As NonMaskedTextBox
        ''' <summary>
        ''' Not set by the constructor, so it starts as Nothing. Along with ProductID, it is the
        ''' only non-control property in this region, paired by name with its selector.
        ''' </summary>
        Public Property SupplierID As Integer?
        Public Property SupplierIDFilterSelector_Button As Button
        Public Property SupplierIDFilterSelector_Label As Label
        Public Property SupplierQuoteIDFilterComboBox As ComboBox
        Public Property SupplierQuoteIDFilterComboBox_Label As Label
        Public Property ProductTypeIDFilterComboBox As ComboBox
        Public Property ProductTypeIDFilterComboBox_Label As Label
        Public Property ProductIDFilterSelector As NonMaskedTextBox
        Public Property ProductID As Integer?
        Public Property ProductIDFilterSelector_Button As Button
        Public Property ProductIDFilterSelector_Label As Label
        Public Property ProducerIDFilterComboBox As ComboBox
        Public Property ProducerIDFilterComboBox_Label As Label
#End Region

#Region "Grids"

        ''' <summary>
        ''' Built in the constructor from GetType(Grid_Columns) and keyed on SUPPLIERPRICEID.
        ''' </summary>
        Public Property Grid As Grid

        ''' <summary>
        ''' Holds column definitions only in Shared properties, so its values live on the type, not
        ''' on any instance. The Grid is given this type. Values persist across Fields instances,
        ''' and the most recent constructor's columns replace earlier ones. Friend limits it to this
        ''' assembly.
        ''' </summary>
        Friend Structure Grid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property IsActive As GridColumn
            Public Shared Property ProducerID As GridColumn
            Public Shared Property ProductTypeID As GridColumn
            Public Shared Property StockTypeID As GridColumn
            Public Shared Property SupplierPriceID As GridColumn

            Public Shared Property SupplierID As GridColumn
            Public Shared Property SupplierQuoteID As GridColumn
            Public Shared Property StockTypeName As GridColumn
            Public Shared Property ProductID As GridColumn
            Public Shared Property ProductVolume As GridColumn

            Public Shared Property BatchSize As GridColumn
            Public Shared Property BatchPrice As GridColumn
            Public Shared Property CurrencyCode As GridColumn

            Public Shared Property DeleteButton As GridColumn
        End Structure
#End Region

    End Class
End Namespace
