' Builds every control and grid column for a stock history list screen, all inside one
' constructor. It creates the header labels, a filter panel with collapse and expand buttons,
' thirteen filter inputs each paired with a caption label, an export button, and a single-tab
' strip holding the grid. The grid's columns live in shared properties of the nested Grid_Columns
' structure, and every Fields instance writes to those same slots. All columns must therefore be
' assigned before the grid is created from that structure's type. The six flag columns used by the
' View Related dropdown must also exist before that dropdown column is built, and the stored
' configuration is used only at the very end to attach custom key handlers.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Trees
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Reporting.Controls
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security
Imports QUAVIRA.Common
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace Stock_Movement.List

    ''' <summary>
    ''' Only the three header labels are declared as implementing IFields; every other control is a
    ''' public property outside that interface. Nothing in the class wires events or loads data,
    ''' because the constructor only creates and configures objects.
    ''' </summary>
    Public Class Fields : Implements IFields

        ''' <summary>
        ''' Kept only so the constructor's last step can pass it to Tabs.UseCustomKeyHandlers; no
        ''' other member of the class reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The title's caption is fixed in the constructor. The subtitle is created with a font and
        ''' colour but no caption, and the user info label is filled from the current user at
        ''' construction time.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' These panel buttons get captions and a shared height of 29, but unlike the filter inputs
        ''' they get no Name and no design permission in the constructor.
        ''' </summary>
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        ''' <summary>
        ''' Both labels carry the same "Filters" caption; the constructor sets vertical text
        ''' orientation only on the collapsed one.
        ''' </summary>
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button


        ''' <summary>
        ''' Created with an empty caption and locked with NoAccess design permission. It uses a
        ''' smaller font and an explicit RGB colour instead of the white used by the other panel
        ''' labels.
        ''' </summary>
        Public Property Filter_ValidationLabel As Label
        ''' <summary>
        ''' Nullable and preset to 238 when the object is created. The setter is public, so any
        ''' caller can overwrite it or set it to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 238

        ''' <summary>
        ''' Assigned last in the constructor, after the grid exists. It is built from a list whose
        ''' only member is GridTab.
        ''' </summary>
        Public Property Tabs As TabStrip
        ''' <summary>
        ''' Shares the "Stock History" caption with the header title and is placed in the "Stock
        ''' Control" security group. Its Name, "Grid", is also the string the TabStrip constructor
        ''' receives as its second argument.
        ''' </summary>
        Public Property GridTab As Tab

        ''' <summary>
        ''' This is the only button given a Name and a security group. IsDataAction is switched off
        ''' for it.
        ''' </summary>
        Public Property ExportReportButton As Button 

        ''' <summary>
        ''' Each filter input from here down is created with IsFilter set, a height of 23 and a Name
        ''' equal to its own property name. Each is paired with a white caption label.
        ''' </summary>
        Public Property LocationIDFilterComboBox As ComboBox
        Public Property LocationIDFilterComboBox_Label As Label
        Public Property StockLocationIDFilterComboBox As ComboBox
        Public Property StockLocationIDFilterComboBox_Label As Label
        Public Property ProductTypeIDFilterComboBox As ComboBox
        Public Property ProductTypeIDFilterComboBox_Label As Label
        ''' <summary>
        ''' Product is chosen through a text box plus a "&gt;&gt;" button rather than a combo box.
        ''' The Integer? ProductID beside it is never assigned in this class, so it stays Nothing
        ''' until other code sets it.
        ''' </summary>
        Public Property ProductIDFilterSelector As NonMaskedTextBox
        Public Property ProductID As Integer?
        Public Property ProductIDFilterSelector_Button As Button
        Public Property ProductIDFilterSelector_Label As Label
        Public Property MovementTypeIDFilterComboBox As ComboBox
        Public Property MovementTypeIDFilterComboBox_Label As Label
        Public Property DateFromFilterDatePicker As DatePicker
        Public Property DateFromFilterDatePicker_Label As Label
        Public Property DateToFilterDatePicker As DatePicker
        Public Property DateToFilterDatePicker_Label As Label
        Public Property StockTypeIDFilterComboBox As ComboBox
        Public Property StockTypeIDFilterComboBox_Label As Label
        ''' <summary>
        ''' Typed on Integer, which makes it the only numeric filter input. Product and Client use
        ''' plain text selectors instead.
        ''' </summary>
        Public Property PurchaseOrderNoFilterTextBox As MaskedNumericTextBox(Of Integer)
        Public Property PurchaseOrderNoFilterTextBox_Label As Label
        Public Property IsOurStockFilterCheckBox As CheckBox
        Public Property IsOurStockFilterCheckBox_Label As Label
        Public Property IsCurrentFilterCheckBox As CheckBox
        Public Property IsCurrentFilterCheckBox_Label As Label
        ''' <summary>
        ''' Same arrangement as the product selector: a text box, a "&gt;&gt;" button, a label and a
        ''' nullable ClientID that this class never assigns.
        ''' </summary>
        Public Property ClientIDFilterSelector As NonMaskedTextBox
        Public Property ClientID As Integer?
        Public Property ClientIDFilterSelector_Button As Button
        Public Property ClientIDFilterSelector_Label As Label
        Public Property AddedByUIDFilterComboBox As ComboBox
        Public Property AddedByUIDFilterComboBox_Label As Label

        ''' <summary>
        ''' Created near the end of the constructor from the Grid_Columns type, after every shared
        ''' column property has been assigned.
        ''' </summary>
        Public Property Grid As Grid

        ''' <summary>
        ''' Order matters here in three places. _cfg is stored first because the final line uses it.
        ''' The flag columns are assigned before the dropdown column that references them. The grid
        ''' and tab strip come after all columns. Calling this constructor again replaces every
        ''' shared column object.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            ' Font sizes step down from 14 for the title to 12 for the subtitle to 8.25 for the
            ' user info label. The subtitle gets a yellow colour but no caption here.
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Stock History"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' This must be done via code, because the hidden designer doesn't get hold of the correct UI user for this screen
            HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            ' The expanded and collapsed labels differ only in TextOrientation; both use the same
            ' 14-point font, white colour and caption.
            FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            ' The "<<" and ">>" captions pair with the collapse and expand roles. All four panel
            ' buttons share a height of 29, which matches the export button.
            FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
            ' In the usual WinForms convention, the ampersand marks the access-key letter, so
            ' "&Filter" uses F and "C&lear" uses L. The export button's "E&xport to Excel" uses X.
            FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}

            ' Of the panel's own labels, only this one and the two "Filters" labels are locked
            ' below. The title, subtitle, user info label and panel buttons get no design
            ' permission in this constructor.
            Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

            ' Don't let the designer change these
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.NoAccess
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.NoAccess
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.NoAccess

            ' The tab and the export button both use the "Stock Control" security group, which is
            ' also the group on the grid and on every captioned data column.
            GridTab = New Tab With {.Name = "Grid", .Caption = "Stock History"}
            GridTab.ControlPermissions.SecurityGroup = "Stock Control"

            ' Height 29 keeps it in line with the filter panel buttons. IsDataAction is set to
            ' False explicitly, while no other button here sets it.
            ExportReportButton = New Button With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
            ExportReportButton.ControlPermissions.SecurityGroup = "Stock Control"

            ' Combo boxes are created empty, and this class loads no items into them. Both the
            ' control and its label get NoAccess design permission, the same setting the earlier
            ' comment applies to the panel labels.
            LocationIDFilterComboBox = New ComboBox With {.Name = "LocationIDFilterComboBox", .IsFilter = True, .Height = 23}
            LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
            LocationIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Depot:"}
            LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

            ' Same pattern as the depot filter: a named filter combo box and a white label, both
            ' set to NoAccess.
            StockLocationIDFilterComboBox = New ComboBox With {.Name = "StockLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
            StockLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
            StockLocationIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Stock Location:"}
            StockLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

            ' Product type follows the same NoAccess combo box and label pattern.
            ProductTypeIDFilterComboBox = New ComboBox With {.Name = "ProductTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            ProductTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
            ProductTypeIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Product Type:"}
            ProductTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

            ' The product and client selectors and their labels are the only filter controls given
            ' ReadOnly design permission instead of NoAccess. Their ">>" buttons get no
            ' permission, Name or height here.
            ProductIDFilterSelector = New NonMaskedTextBox With {.Name = "ProductIDFilterSelector", .IsFilter = True, .Height = 23}
            ProductIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ProductIDFilterSelector_Label = New Label With {.ForeColor = Color.White, .Caption = "Product:"}
            ProductIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ProductIDFilterSelector_Button = New Button With {.Caption = ">>"}

            ' Movement type uses the standard NoAccess combo box and label pattern.
            MovementTypeIDFilterComboBox = New ComboBox With {.Name = "MovementTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            MovementTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
            MovementTypeIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Movement Type:"}
            MovementTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

            ' The fixed lower and upper bounds are given as strings with 01 in both the day and
            ' month positions. CDate therefore reads them identically whether the current culture
            ' puts the day or the month first. FormatString "dd/MM/yyyy" displays the day first.
            DateFromFilterDatePicker = New DatePicker With {.Name = "DateFromFilterDatePicker", .IsFilter = True, .Height = 23, .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050")}
            DateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
            DateFromFilterDatePicker_Label = New Label With {.ForeColor = Color.White, .Caption = "From Date:"}
            DateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

            ' Built exactly like the From picker, with the same bounds and format. The two pickers
            ' differ only in Name and caption.
            DateToFilterDatePicker = New DatePicker With {.Name = "DateToFilterDatePicker", .IsFilter = True, .Height = 23, .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050")}
            DateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
            DateToFilterDatePicker_Label = New Label With {.ForeColor = Color.White, .Caption = "To Date:"}
            DateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

            ' Stock type uses the same NoAccess combo box and label pattern.
            StockTypeIDFilterComboBox = New ComboBox With {.Name = "StockTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            StockTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
            StockTypeIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Stock Type:"}
            StockTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

            ' MinValue 0 rules out negative numbers. MaxValue 2,000,000,000 stays below
            ' Integer.MaxValue of 2,147,483,647, so every allowed entry fits the Integer type
            ' parameter. "d0" formats the number with no padding, so 42 displays as 42.
            PurchaseOrderNoFilterTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "PurchaseOrderNoFilterTextBox", .IsFilter = True, .Height = 23, .FormatString = "d0", .MinValue = 0, .MaxValue = 2000000000}
            PurchaseOrderNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
            PurchaseOrderNoFilterTextBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Purchase Order No:"}
            PurchaseOrderNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

            ' The check box shares its name stem with the Boolean IsOurStock grid column below.
            ' This class matches them by name only and does not link the two.
            IsOurStockFilterCheckBox = New CheckBox With {.Name = "IsOurStockFilterCheckBox", .IsFilter = True, .Height = 23}
            IsOurStockFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
            IsOurStockFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Show QUAVIRA Stock Only?:"}
            IsOurStockFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

            IsCurrentFilterCheckBox = New CheckBox With {.Name = "IsCurrentFilterCheckBox", .IsFilter = True, .Height = 23}
            IsCurrentFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
            ' vbNewLine splits the caption into two lines, "Current Stock" and "Movements Only?:".
            ' The multi-line grid headers below use the same technique.
            IsCurrentFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Current Stock" & vbNewLine & "Movements Only?:"}
            IsCurrentFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

            ' Client selector: the same text box, ">>" button and ReadOnly design permission as
            ' the product selector.
            ClientIDFilterSelector = New NonMaskedTextBox With {.Name = "ClientIDFilterSelector", .IsFilter = True, .Height = 23}
            ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ClientIDFilterSelector_Label = New Label With {.ForeColor = Color.White, .Caption = "Client:"}
            ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ClientIDFilterSelector_Button = New Button With {.Caption = ">>"}

            ' The caption "Recorded By:" matches the header of the AddedByUserDisplayName column
            ' defined below.
            AddedByUIDFilterComboBox = New ComboBox With {.Name = "AddedByUIDFilterComboBox", .IsFilter = True, .Height = 23}
            AddedByUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
            AddedByUIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Recorded By:"}
            AddedByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.NoAccess

            ' Indicator/notification columns
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Read, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Like COLUMN_ISVALID, these indicator columns are keyed by literal names rather than
            ' DAL fields. They have no caption and keep Full permission.
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Read, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Read, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Read, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This is the only indicator column pinned left and the only one given a value, 21, as
            ' its fourth argument; every other indicator column leaves that argument as Nothing.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Read, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Read, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Insert all columns here - any manual edits must be below this line
            ' ##INSERT-COLUMNS##
            ' ##END-OF-COLUMNS##

            Grid_Columns.AddedByUID = New GridColumn(DAL.Silos.Movement.Fields.ADDEDBYUID, ColumnType.Rendered, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Like AddedByUID, the columns from here through StockTypeID bind DAL movement fields
            ' with no caption, no security group and Full permission. IDs use ColumnType.Rendered,
            ' and the Has and Is flags use ColumnType.Boolean.
            Grid_Columns.BondedPickListID = New GridColumn(DAL.Silos.Movement.Fields.BONDEDPICKLISTID, ColumnType.Rendered, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientID = New GridColumn(DAL.Silos.Movement.Fields.CLIENTID, ColumnType.Rendered, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.CreditSalesOrderID = New GridColumn(DAL.Silos.Movement.Fields.CREDITSALESORDERID, ColumnType.Rendered, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' HasBondedPickList, HasCreditSalesOrder, HasPickList, HasPurchaseOrder, HasSalesOrder
            ' and IsStocktakeCorrectionOrCount are the six columns passed as the last argument of
            ' the View Related menu items. They must be assigned before GridDropdownButton is
            ' built, or each item would receive Nothing.
            Grid_Columns.HasBondedPickList = New GridColumn(DAL.Silos.Movement.Fields.HASBONDEDPICKLIST, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.HasCreditSalesOrder = New GridColumn(DAL.Silos.Movement.Fields.HASCREDITSALESORDER, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.HasPickList = New GridColumn(DAL.Silos.Movement.Fields.HASPICKLIST, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.HasPurchaseOrder = New GridColumn(DAL.Silos.Movement.Fields.HASPURCHASEORDER, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.HasSalesOrder = New GridColumn(DAL.Silos.Movement.Fields.HASSALESORDER, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsCurrent and IsOurStock are Boolean columns too, but no dropdown menu item
            ' references them.
            Grid_Columns.IsCurrent = New GridColumn(DAL.Silos.Movement.Fields.ISCURRENT, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsOurStock = New GridColumn(DAL.Silos.Movement.Fields.ISOURSTOCK, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsStocktakeCorrectionOrCount = New GridColumn(DAL.Silos.Movement.Fields.ISSTOCKTAKECORRECTIONORCOUNT, ColumnType.Boolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LocationID = New GridColumn(DAL.Silos.Movement.Fields.LOCATIONID, ColumnType.Rendered, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The same MOVEMENTID field is also passed to the Grid constructor as its third
            ' argument.
            Grid_Columns.MovementID = New GridColumn(DAL.Silos.Movement.Fields.MOVEMENTID, ColumnType.Rendered, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.MovementTypeID = New GridColumn(DAL.Silos.Movement.Fields.MOVEMENTTYPEID, ColumnType.Rendered, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PickListID = New GridColumn(DAL.Silos.Movement.Fields.PICKLISTID, ColumnType.Rendered, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductID = New GridColumn(DAL.Silos.Movement.Fields.PRODUCTID, ColumnType.Rendered, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductTypeID = New GridColumn(DAL.Silos.Movement.Fields.PRODUCTTYPEID, ColumnType.Rendered, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PurchaseOrderID = New GridColumn(DAL.Silos.Movement.Fields.PURCHASEORDERID, ColumnType.Rendered, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PurchaseOrderNo = New GridColumn(DAL.Silos.Movement.Fields.PURCHASEORDERNO, ColumnType.Rendered, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SalesOrderID = New GridColumn(DAL.Silos.Movement.Fields.SALESORDERID, ColumnType.Rendered, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StockLocationID = New GridColumn(DAL.Silos.Movement.Fields.STOCKLOCATIONID, ColumnType.Rendered, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StocktakeID = New GridColumn(DAL.Silos.Movement.Fields.STOCKTAKEID, ColumnType.Rendered, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StockTypeID = New GridColumn(DAL.Silos.Movement.Fields.STOCKTYPEID, ColumnType.Rendered, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The captioned, visible columns start here. Each is ReadOnly and restricted to the
            ' "Stock Control" group. Depot, Product, Stock Item Qty and the separator are the only
            ' data-area columns pinned left. For every column in this file, at most one of the
            ' fourth and eleventh arguments is set; for this column it is the eleventh, set to 50.
            Grid_Columns.LocationName = New GridColumn(DAL.Silos.Movement.Fields.LOCATIONNAME, ColumnType.Read, "Depot", Nothing, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductFullName = New GridColumn(DAL.Silos.Movement.Fields.PRODUCTFULLNAME, ColumnType.Read, "Product", Nothing, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, 156, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Rendered rather than Read, right-aligned and summed in the summary row. The format
            ' keeps up to three decimals with group separators from the current culture. For
            ' example, 12345.678 shows as 12,345.678, 2.5 shows as 2.5, and 0.0004 shows as 0,
            ' because ##0 always keeps one integer digit.
            Grid_Columns.ItemQty = New GridColumn(DAL.Silos.Movement.Fields.ITEMQTY, ColumnType.Rendered, "Stock" & vbNewLine & "Item Qty", 90, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.Sum, "#####,###,###,###,##0.###", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            ' A separator column keyed by a literal name rather than a DAL field. It is pinned
            ' left like the three columns before it and has 5 as its fourth argument.
            Grid_Columns.PostSeparator6922 = New GridColumn("PostSeparator6922", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' First of the unpinned captioned columns. It takes 5 as its eleventh argument and
            ' leaves the fourth as Nothing.
            Grid_Columns.ProductNoText = New GridColumn(DAL.Silos.Movement.Fields.PRODUCTNOTEXT, ColumnType.Read, "Product No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 5, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProducerName = New GridColumn(DAL.Silos.Movement.Fields.PRODUCERNAME, ColumnType.Read, "Producer", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ProductTypeName = New GridColumn(DAL.Silos.Movement.Fields.PRODUCTTYPENAME, ColumnType.Read, "Product Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A header caption built with vbNewLine renders over two lines. The date, order number
            ' and pick list columns below do the same.
            Grid_Columns.MovementTypeName = New GridColumn(DAL.Silos.Movement.Fields.MOVEMENTTYPENAME, ColumnType.Read, "Movement" & vbNewLine & "Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 35, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' HH is the 24-hour hour, so a movement at five past two in the afternoon shows 14:05
            ' after the day, abbreviated month and four-digit year. The value is centre-aligned
            ' and has 140 as its fourth argument.
            Grid_Columns.MovementDateTime = New GridColumn(DAL.Silos.Movement.Fields.MOVEMENTDATETIME, ColumnType.Read, "Stock Movement" & vbNewLine & "Date/Time", 140, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
            Grid_Columns.StockTypeName = New GridColumn(DAL.Silos.Movement.Fields.STOCKTYPENAME, ColumnType.Read, "Stock Type", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientName = New GridColumn(DAL.Silos.Movement.Fields.CLIENTNAME, ColumnType.Read, "Client Account", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StockLocationName = New GridColumn(DAL.Silos.Movement.Fields.STOCKLOCATIONNAME, ColumnType.Read, "Stock Location", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.RotationNo = New GridColumn(DAL.Silos.Movement.Fields.ROTATIONNO, ColumnType.Read, "Rotation No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The purchase and sales order columns bind the line-number text fields rather than
            ' the PurchaseOrderNo or SalesOrderID columns above.
            Grid_Columns.PurchaseOrderLineNoText = New GridColumn(DAL.Silos.Movement.Fields.PURCHASEORDERLINENOTEXT, ColumnType.Read, "Purchase" & vbNewLine & "Order No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 21, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SalesOrderLineNoText = New GridColumn(DAL.Silos.Movement.Fields.SALESORDERLINENOTEXT, ColumnType.Read, "Sales" & vbNewLine & "Order No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 21, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.CreditSalesOrderNoText = New GridColumn(DAL.Silos.Movement.Fields.CREDITSALESORDERNOTEXT, ColumnType.Read, "Credit Sales" & vbNewLine & "Order No", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 6, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.BondedPickListRef = New GridColumn(DAL.Silos.Movement.Fields.BONDEDPICKLISTREF, ColumnType.Read, "Bonded Pick" & vbNewLine & "List Ref", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 6, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.PickListRef = New GridColumn(DAL.Silos.Movement.Fields.PICKLISTREF, ColumnType.Read, "Pick" & vbNewLine & "List Ref", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 5, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Buying Client and Client Account are separate captioned columns bound to different
            ' DAL fields.
            Grid_Columns.BuyingClientName = New GridColumn(DAL.Silos.Movement.Fields.BUYINGCLIENTNAME, ColumnType.Read, "Buying Client", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AddedByUserDisplayName = New GridColumn(DAL.Silos.Movement.Fields.ADDEDBYUSERDISPLAYNAME, ColumnType.Read, "Recorded By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' ShortNotes is the visible notes column, with a caption and ReadOnly permission.
            Grid_Columns.ShortNotes = New GridColumn(DAL.Silos.Movement.Fields.SHORTNOTES, ColumnType.Read, "Short Notes", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 103, Nothing, Nothing, "Stock Control", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Unlike ShortNotes, Notes has no caption, no security group and Full rather than
            ' ReadOnly permission. That matches the uncaptioned id columns above rather than the
            ' visible ones.
            Grid_Columns.Notes = New GridColumn(DAL.Silos.Movement.Fields.NOTES, ColumnType.Read, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' View Related >> dropdown button declaration 
            Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.NoAccess, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, New List(Of DropDownButtonMenuItem) From {New DropDownButtonMenuItem("GRID_EDITSALESORDER_CREDITBUTTON", "Credit Sales Order >>", Nothing, "GridDropdownButton", "Sales", False, False, DropDownButtonMenuItemType.StandardItem, Nothing, Grid_Columns.HasCreditSalesOrder), New DropDownButtonMenuItem("GRID_EDITSALESORDERBUTTON", "Sales Order >>", Nothing, "GridDropdownButton", "Sales", False, False, DropDownButtonMenuItemType.StandardItem, Nothing, Grid_Columns.HasSalesOrder), New DropDownButtonMenuItem("GRID_EDITPURCHASEORDERBUTTON", "Purchase Order >>", Nothing, "GridDropdownButton", "Sales", False, False, DropDownButtonMenuItemType.StandardItem, Nothing, Grid_Columns.HasPurchaseOrder), New DropDownButtonMenuItem("GRID_EDITPICKLISTBUTTON", "Pick List >>", Nothing, "GridDropdownButton", "Sales", False, False, DropDownButtonMenuItemType.StandardItem, Nothing, Grid_Columns.HasPickList), New DropDownButtonMenuItem("GRID_EDITBONDEDPICKLISTBUTTON", "Bonded Pick List >>", Nothing, "GridDropdownButton", "Sales", True, False, DropDownButtonMenuItemType.StandardItem, Nothing, Grid_Columns.HasBondedPickList), New DropDownButtonMenuItem("GRID_EDITSTOCKTAKEBUTTON", "Stocktake >>", Nothing, "GridDropdownButton", "Stock Control", False, False, DropDownButtonMenuItemType.StandardItem, Nothing, Grid_Columns.IsStocktakeCorrectionOrCount)}, Nothing, Nothing, Nothing)

            ' The View Related column built just above is pinned right with NoAccess permission
            ' and the "Universal Full Access" group. Five of its six menu items use the "Sales"
            ' group and the Stocktake item uses "Stock Control". The Grid receives the
            ' Grid_Columns type rather than column objects, so it can only reach the shared
            ' properties assigned above. The grid itself is NoAccess and uses the "Stock Control"
            ' group.
            Grid = New Grid("Grid", GetType(Grid_Columns), DAL.Silos.Movement.Fields.MOVEMENTID, PermissionType.NoAccess, False, False, False, False, False, False, "Stock Control", False, Nothing, Nothing, Nothing, False, False)

            ' The second argument, "Grid", equals GridTab.Name, so it names the strip's only tab.
            Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")

            ' Specify any custom form/control key handlers
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

        ''' <summary>
        ''' Holds nothing but shared GridColumn properties, so its instances carry no state and
        ''' every Fields object reads and writes the same slots. Constructing Fields again replaces
        ''' the column objects that the earlier grid's type points to. The properties are declared
        ''' in the same order the constructor assigns them.
        ''' </summary>
        Friend Structure Grid_Columns

            ''' <summary>
            ''' Indicator columns, built from literal names rather than DAL fields.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            ''' <summary>
            ''' Uncaptioned id and flag columns bound to DAL movement fields.
            ''' </summary>
            Public Shared Property AddedByUID As GridColumn
            Public Shared Property BondedPickListID As GridColumn
            Public Shared Property ClientID As GridColumn
            Public Shared Property CreditSalesOrderID As GridColumn
            Public Shared Property HasBondedPickList As GridColumn
            Public Shared Property HasCreditSalesOrder As GridColumn
            Public Shared Property HasPickList As GridColumn
            Public Shared Property HasPurchaseOrder As GridColumn
            Public Shared Property HasSalesOrder As GridColumn
            Public Shared Property IsCurrent As GridColumn
            Public Shared Property IsOurStock As GridColumn
            Public Shared Property IsStocktakeCorrectionOrCount As GridColumn
            Public Shared Property LocationID As GridColumn
            Public Shared Property MovementID As GridColumn
            Public Shared Property MovementTypeID As GridColumn
            Public Shared Property PickListID As GridColumn
            Public Shared Property ProductID As GridColumn
            Public Shared Property ProductTypeID As GridColumn
            Public Shared Property PurchaseOrderID As GridColumn
            Public Shared Property PurchaseOrderNo As GridColumn
            Public Shared Property SalesOrderID As GridColumn
            Public Shared Property StockLocationID As GridColumn
            Public Shared Property StocktakeID As GridColumn
            Public Shared Property StockTypeID As GridColumn
            ''' <summary>
            ''' Captioned, visible columns, beginning with the left-pinned group.
            ''' </summary>
            Public Shared Property LocationName As GridColumn
            Public Shared Property ProductFullName As GridColumn
            Public Shared Property ItemQty As GridColumn
            Public Shared Property PostSeparator6922 As GridColumn
            Public Shared Property ProductNoText As GridColumn
            Public Shared Property ProducerName As GridColumn
            Public Shared Property ProductTypeName As GridColumn
            Public Shared Property MovementTypeName As GridColumn
            Public Shared Property MovementDateTime As GridColumn
            Public Shared Property StockTypeName As GridColumn
            Public Shared Property ClientName As GridColumn
            Public Shared Property StockLocationName As GridColumn
            Public Shared Property RotationNo As GridColumn
            Public Shared Property PurchaseOrderLineNoText As GridColumn
            Public Shared Property SalesOrderLineNoText As GridColumn
            Public Shared Property CreditSalesOrderNoText As GridColumn
            Public Shared Property BondedPickListRef As GridColumn
            Public Shared Property PickListRef As GridColumn
            Public Shared Property BuyingClientName As GridColumn
            Public Shared Property AddedByUserDisplayName As GridColumn
            Public Shared Property ShortNotes As GridColumn
            Public Shared Property Notes As GridColumn
            ''' <summary>
            ''' Holds the View Related dropdown. Its menu items keep references to whichever flag
            ''' column objects existed when it was built.
            ''' </summary>
            Public Shared Property GridDropdownButton As GridColumn

        End Structure

    End Class

End Namespace
