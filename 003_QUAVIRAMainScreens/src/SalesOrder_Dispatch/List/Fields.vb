' Builds every control object for a sales dispatch list screen in a single constructor: the header
' labels, a collapsible filter panel with labelled filter inputs, a strip holding one tab, and a
' two-level grid. Grid columns are kept as shared properties of the nested Grid_Columns structure.
' Top-level columns name fields of DAL.Silos.SalesOrder_DispatchList, and the Child columns name
' fields of DAL.Silos.SalesOrderLine_List. The constructor assigns every column before it builds
' the Grid from that structure's type, and it builds the tab strip only after GridTab exists.
' Because the columns are shared, each new instance replaces them for all instances.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings

Imports QUAVIRA.Common

Namespace SalesOrder_Dispatch.List

    ''' <summary>
    ''' Holds the header, filter, tab and grid definitions for the sales dispatch list and builds
    ''' all of them in the constructor. Tabs and GridTab implement ITabbedFields members.
    ''' </summary>
    Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields, CloudStreet.WinForms.Interfaces.ITabbedFields

#Region " Properties "

        ''' <summary>
        ''' Taken from the constructor argument. Within this class it is read only once, at the end
        ''' of the constructor, when the tab strip's custom key handlers are wired up.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Nullable, and preset to 308 by its initializer. Nothing in this class reads or changes
        ''' it, so any other value has to be set from outside after construction.
        ''' </summary>
        Public Property AppScreenID As Integer? = 308

#Region " Control Objects "

        ''' <summary>
        ''' The three header labels are the IFields members. The constructor creates each of them,
        ''' so they are set once New returns, unless a caller later replaces them through the public
        ''' setters.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' The filter panel's buttons and labels are created in the constructor but get no Name.
        ''' The expanded and collapsed labels share caption, font and colour, and differ only in the
        ''' collapsed one's vertical text orientation.
        ''' </summary>
        Public Property FilterPanelClearButton As Controls.Buttons.Button
        Public Property FilterPanelFilterButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandedFilterLabel As Controls.Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapseButton As Controls.Buttons.Button
        Public Property FilterPanelExpandButton As Controls.Buttons.Button
        Public Property Filter_ValidationLabel As CloudStreet.WinForms.Controls.Labels.Label

        ''' <summary>
        ''' Holds a strip whose only tab is GridTab. It is assigned near the end of the constructor,
        ''' after GridTab has been built.
        ''' </summary>
        Public Property Tabs As Layout.Tabs.TabStrip Implements CloudStreet.WinForms.Interfaces.ITabbedFields.Tabs

        Public Property GridTab As Layout.Tabs.Tab Implements CloudStreet.WinForms.Interfaces.ITabbedFields.GridTab

        ''' <summary>
        ''' Each filter input has a matching _Label property. Every input sets IsFilter and a Name
        ''' equal to its own property name, while the labels carry only a caption and colour.
        ''' </summary>
        Public Property DispatchLocationIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property DispatchLocationIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property DeliveryLocationIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property DeliveryLocationIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property FilterSaleLocationIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property FilterSaleLocationIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property DeliveryMethodIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property DeliveryMethodIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' A plain text box rather than a combo box, paired with a separate "&gt;&gt;" button. The
        ''' nullable ClientID beside it is declared here but never assigned in this class, so it
        ''' stays Nothing until other code sets it.
        ''' </summary>
        Public Property ClientIDFilterSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ClientID As Integer?
        Public Property ClientIDFilterSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property ClientIDFilterSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Generic over Integer. The bounds set in the constructor keep accepted values inside the
        ''' Int32 range.
        ''' </summary>
        Public Property SalesOrderNoFilterTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
        Public Property SalesOrderNoFilterTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ScheduledFromDateFilterDatePicker As Controls.DateTimePickers.DatePicker
        Public Property ScheduledFromDateFilterDatePicker_Label As Controls.Labels.Label
        Public Property ScheduledToDateFilterDatePicker As Controls.DateTimePickers.DatePicker
        Public Property ScheduledToDateFilterDatePicker_Label As Controls.Labels.Label
        ''' <summary>
        ''' A plain Boolean, so it starts as False. The constructor creates no control for it.
        ''' </summary>
        Public Property IsDispatchCheckOutFilter As Boolean

        ''' <summary>
        ''' Assigned after every Grid_Columns property has been set, so the column objects already
        ''' exist when the Grid is given that structure's type.
        ''' </summary>
        Public Property Grid As Controls.Grids.Grid

#End Region

#End Region

#Region " Constructors "

        ''' <summary>
        ''' The steps run in a fixed order: header, filter panel, filter inputs, grid columns, Grid,
        ''' and finally the tab strip. The Grid must follow the column assignments, the strip must
        ''' follow GridTab, and the key handler call must follow the strip. Running the constructor
        ''' again replaces the shared Grid_Columns values for every instance.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)

            ' Stored first, although the only place it is used is the last statement of the
            ' constructor.
            _cfg = configuration

            'Header Panel
            HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Drawing.Color.White, .Caption = "Sales Dispatch"}
            ' No caption is set here, so the subtitle stays blank until some other code sets one.
            HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12), .ForeColor = Drawing.Color.Yellow}
            ' The caption is built once, from WFSV.CurrentUser at construction time, so
            ' WFSV.CurrentUser must already be available. Later changes to the current user are
            ' not reflected here.
            HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8.25), .ForeColor = Drawing.Color.White, .TextAlignment = Drawing.ContentAlignment.TopRight}

            'Filter Panel
            FilterPanelExpandedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Drawing.Color.White}
            ' Identical to the expanded label except for vertical text orientation.
            FilterPanelCollapsedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14), .ForeColor = Drawing.Color.White, .TextOrientation = Orientation.Vertical}

            ' All four panel buttons use Height 29, while the filter inputs below use 23.
            FilterPanelCollapseButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = ">>", .Height = 29}
            FilterPanelFilterButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}
            ' Its caption is set here, while the font, colour and Required permission match the
            ' two "Filters" labels.
            Filter_ValidationLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "", .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(8, True), .ForeColor = Drawing.Color.FromArgb(255, 247, 91)}

            ' Only these three panel labels get a DesignPermissionType. The header labels and the
            ' four panel buttons are left with whatever default their controls carry.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Required
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Required
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Required

            ' The Name "Grid" is the same string passed to the TabStrip constructor further down,
            ' so the two should change together.
            GridTab = New Layout.Tabs.Tab() With {.Name = "Grid", .Caption = "Sales Dispatch"}
            ' The same "Stock Control" group is passed to the Grid and to most columns. The edit
            ' sales order button column is the only one that names "Sales".
            GridTab.ControlPermissions.SecurityGroup = "Stock Control"

            ' This is the only filter marked IsRequired, and its label is the only caption ending
            ' in "*". If the flag changes, the label should change with it.
            DispatchLocationIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "DispatchLocationIDFilterComboBox", .IsRequired = True, .IsFilter = True, .Height = 23}
            DispatchLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Required

            DispatchLocationIDFilterComboBox_Label = New Controls.Labels.Label() With {.ForeColor = Drawing.Color.White, .Caption = "Dispatch Depot: *"}
            DispatchLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Required
            ' Delivery depot, sale depot and delivery method follow the same pattern as the
            ' dispatch depot, but they are optional filters.
            DeliveryLocationIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "DeliveryLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
            DeliveryLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Required

            DeliveryLocationIDFilterComboBox_Label = New Controls.Labels.Label() With {.ForeColor = Drawing.Color.White, .Caption = "Delivery Depot:"}
            DeliveryLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Required
            FilterSaleLocationIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "FilterSaleLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
            FilterSaleLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Required

            FilterSaleLocationIDFilterComboBox_Label = New Controls.Labels.Label() With {.ForeColor = Drawing.Color.White, .Caption = "Sale Depot:"}
            FilterSaleLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Required
            DeliveryMethodIDFilterComboBox = New Controls.ComboBoxes.ComboBox() With {.Name = "DeliveryMethodIDFilterComboBox", .IsFilter = True, .Height = 23}
            DeliveryMethodIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Required

            DeliveryMethodIDFilterComboBox_Label = New Controls.Labels.Label() With {.ForeColor = Drawing.Color.White, .Caption = "Delivery Method:"}
            DeliveryMethodIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Required
            ' Unlike the other filters, the client selector and its label are Configurable rather
            ' than Required.
            ClientIDFilterSelector = New Controls.TextBoxes.NonMaskedTextBox() With {.Name = "ClientIDFilterSelector", .IsFilter = True, .Height = 23}
            ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Configurable

            ClientIDFilterSelector_Label = New Controls.Labels.Label() With {.ForeColor = Drawing.Color.White, .Caption = "Client:"}
            ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Configurable
            ' The selector button gets no Name, Height or DesignPermissionType, unlike the other
            ' filter controls.
            ClientIDFilterSelector_Button = New Controls.Buttons.Button() With {.Caption = ">>"}
            ' The ±2,000,000,000 bounds sit inside Int32's ±2,147,483,647, so they are valid
            ' Integer limits. The "d0" format prints whole numbers with no padding and no group
            ' separators, so 42 shows as "42" and -7 as "-7".
            SalesOrderNoFilterTextBox = New Controls.TextBoxes.MaskedNumericTextBox(Of Integer)() With {.Name = "SalesOrderNoFilterTextBox", .FormatString = "d0", .MinValue = -2000000000, .MaxValue = 2000000000, .PlaceholderText = "Super Filter", .IsFilter = True, .Height = 23}
            SalesOrderNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Required

            SalesOrderNoFilterTextBox_Label = New Controls.Labels.Label() With {.ForeColor = Drawing.Color.White, .Caption = "Order No:"}
            SalesOrderNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Required
            ' CDate parses by the current culture. "01/01/1900" reads the same with day first or
            ' month first, so both bounds parse identically under either ordering. The display
            ' format puts the day before the month.
            ScheduledFromDateFilterDatePicker = New Controls.DateTimePickers.DatePicker() With {.Name = "ScheduledFromDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            ScheduledFromDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Required

            ScheduledFromDateFilterDatePicker_Label = New Controls.Labels.Label() With {.ForeColor = Drawing.Color.White, .Caption = "Dispatch Date From:"}
            ScheduledFromDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Required
            ' It has the same format and bounds as the From picker. Nothing in this class checks
            ' that From is not later than To.
            ScheduledToDateFilterDatePicker = New Controls.DateTimePickers.DatePicker() With {.Name = "ScheduledToDateFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            ScheduledToDateFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Required

            ScheduledToDateFilterDatePicker_Label = New Controls.Labels.Label() With {.ForeColor = Drawing.Color.White, .Caption = "Dispatch Date To:"}
            ScheduledToDateFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Required

            ' These six columns use literal names rather than DAL field constants. All are hidden
            ' Text columns with every flag False, so code that looks them up must use these exact
            ' strings.
            Grid_Columns.COLUMN_ISVALID = New Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This differs from the other five only by passing 21 in the fourth argument and
            ' pinning the column to the left.
            Grid_Columns.COLUMN_ERRORBUTTON = New Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The names come from DAL.Silos.SalesOrder_DispatchList.Fields constants, so these
            ' hidden ID columns match that list's field names. The IDs are numeric and hidden.
            Grid_Columns.ClientID = New Grids.GridColumn(DAL.Silos.SalesOrder_DispatchList.Fields.CLIENTID, Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DeliveryLocationID = New Grids.GridColumn(DAL.Silos.SalesOrder_DispatchList.Fields.DELIVERYLOCATIONID, Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DeliveryMethodID = New Grids.GridColumn(DAL.Silos.SalesOrder_DispatchList.Fields.DELIVERYMETHODID, Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DispatchLocationID = New Grids.GridColumn(DAL.Silos.SalesOrder_DispatchList.Fields.DISPATCHLOCATIONID, Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FilterSaleLocationID = New Grids.GridColumn(DAL.Silos.SalesOrder_DispatchList.Fields.FILTERSALELOCATIONID, Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The only top-level data column with the CheckBox type.
            Grid_Columns.IsDispatchCheckout = New Grids.GridColumn(DAL.Silos.SalesOrder_DispatchList.Fields.ISDISPATCHCHECKOUT, Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SalesOrderID = New Grids.GridColumn(DAL.Silos.SalesOrder_DispatchList.Fields.SALESORDERID, Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SalesOrderNo = New Grids.GridColumn(DAL.Silos.SalesOrder_DispatchList.Fields.SALESORDERNO, Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A hidden numeric column, built exactly like the ID columns above it.
            Grid_Columns.TrafficLightID = New Grids.GridColumn(DAL.Silos.SalesOrder_DispatchList.Fields.TRAFFICLIGHTID, Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The Child columns use DAL.Silos.SalesOrderLine_List.Fields constants instead.
            ' Several names repeat the top-level ones, so the nested structure is what keeps the
            ' two sets of properties apart.
            Grid_Columns.Child.ClientID = New Grids.GridColumn(DAL.Silos.SalesOrderLine_List.Fields.CLIENTID, Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.DeliveryLocationID = New Grids.GridColumn(DAL.Silos.SalesOrderLine_List.Fields.DELIVERYLOCATIONID, Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.DispatchLocationID = New Grids.GridColumn(DAL.Silos.SalesOrderLine_List.Fields.DISPATCHLOCATIONID, Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.FilterSaleLocationID = New Grids.GridColumn(DAL.Silos.SalesOrderLine_List.Fields.FILTERSALELOCATIONID, Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.IsDispatchCheckOut = New Grids.GridColumn(DAL.Silos.SalesOrderLine_List.Fields.ISDISPATCHCHECKOUT, Grids.ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.SalesOrderID = New Grids.GridColumn(DAL.Silos.SalesOrderLine_List.Fields.SALESORDERID, Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The line ID field used here is also passed to the Grid constructor, next to the
            ' order ID field from each of the two lists.
            Grid_Columns.Child.SalesOrderLineID = New Grids.GridColumn(DAL.Silos.SalesOrderLine_List.Fields.SALESORDERLINEID, Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.SalesOrderNo = New Grids.GridColumn(DAL.Silos.SalesOrderLine_List.Fields.SALESORDERNO, Grids.ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' These are the visible top-level columns. Each is Configurable, carries a caption,
            ' and names the "Stock Control" group. A number goes in the eleventh argument, where
            ' the hidden columns pass Nothing.
            Grid_Columns.ClientName = New Grids.GridColumn(DAL.Silos.SalesOrder_DispatchList.Fields.CLIENTNAME, Grids.ColumnType.Text, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Configurable, False, False, False, False, 100, Nothing, Nothing, "Stock Control", Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SalesOrderNoText = New Grids.GridColumn(DAL.Silos.SalesOrder_DispatchList.Fields.SALESORDERNOTEXT, Grids.ColumnType.Text, "Order No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Configurable, False, False, False, False, 6, Nothing, Nothing, "Stock Control", Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.StockTypeName = New Grids.GridColumn(DAL.Silos.SalesOrder_DispatchList.Fields.STOCKTYPENAME, Grids.ColumnType.Text, "Stock Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Configurable, False, False, False, False, 20, Nothing, Nothing, "Stock Control", Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.OrderStatusName = New Grids.GridColumn(DAL.Silos.SalesOrder_DispatchList.Fields.ORDERSTATUSNAME, Grids.ColumnType.Text, "Order Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Configurable, False, False, False, False, 25, Nothing, Nothing, "Stock Control", Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.DeliveryMethodName = New Grids.GridColumn(DAL.Silos.SalesOrder_DispatchList.Fields.DELIVERYMETHODNAME, Grids.ColumnType.Text, "Delivery Method", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Configurable, False, False, False, False, 50, Nothing, Nothing, "Stock Control", Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Although typed Text, this column passes 90 in the fourth argument, centres its
            ' content and supplies "dd MMM yyyy" twice near the end. Those strings are .NET custom
            ' date formats with a three-letter month name between day and year.
            Grid_Columns.ScheduledDispatchDate = New Grids.GridColumn(DAL.Silos.SalesOrder_DispatchList.Fields.SCHEDULEDDISPATCHDATE, Grids.ColumnType.Text, "Scheduled Dispatch ", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Configurable, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)

            ' These are the visible line-level columns. They follow the same pattern as the
            ' visible top-level columns, but use the line list's field names.
            Grid_Columns.Child.SalesOrderLineNoText = New Grids.GridColumn(DAL.Silos.SalesOrderLine_List.Fields.SALESORDERLINENOTEXT, Grids.ColumnType.Text, "Line No", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Configurable, False, False, False, False, 21, Nothing, Nothing, "Stock Control", Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.ProductFullName = New Grids.GridColumn(DAL.Silos.SalesOrderLine_List.Fields.PRODUCTFULLNAME, Grids.ColumnType.Text, "Product", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Configurable, False, False, False, False, 156, Nothing, Nothing, "Stock Control", Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.Child.DefaultDispatchStockLocationName = New Grids.GridColumn(DAL.Silos.SalesOrderLine_List.Fields.DEFAULTDISPATCHSTOCKLOCATIONNAME, Grids.ColumnType.Text, "Stock Location", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Configurable, False, False, False, False, 50, Nothing, Nothing, "Stock Control", Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf splits the caption over two lines ("Order" above "Item Qty"). In the custom
            ' format, 1234567.5 shows as "1,234,567.5" and 2 shows as "2", with up to three
            ' decimals and at least one integer digit. In "g3" (three significant digits), 12.345
            ' gives "12.3" and 1234.5 gives "1.23e+03".
            Grid_Columns.Child.ItemQty = New Grids.GridColumn(DAL.Silos.SalesOrderLine_List.Fields.ITEMQTY, Grids.ColumnType.Numeric, "Order" & vbCrLf & "Item Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Configurable, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            ' Shares ItemQty's width, alignment and both format strings, so the three quantity
            ' columns line up.
            Grid_Columns.Child.DispatchQty = New Grids.GridColumn(DAL.Silos.SalesOrderLine_List.Fields.DISPATCHQTY, Grids.ColumnType.Numeric, "Dispatched" & vbCrLf & "Item Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Configurable, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            ' The same settings again as ItemQty and DispatchQty.
            Grid_Columns.Child.OutstandingQty = New Grids.GridColumn(DAL.Silos.SalesOrderLine_List.Fields.OUTSTANDINGQTY, Grids.ColumnType.Numeric, "Outstanding" & vbCrLf & "Item Qty", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Configurable, False, False, False, False, Nothing, Nothing, Nothing, "Stock Control", Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "#####,###,###,###,##0.###", "g3", Nothing)
            ' Same settings as the top-level OrderStatusName, but captioned "Status".
            Grid_Columns.Child.OrderStatusName = New Grids.GridColumn(DAL.Silos.SalesOrderLine_List.Fields.ORDERSTATUSNAME, Grids.ColumnType.Text, "Status", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Configurable, False, False, False, False, 25, Nothing, Nothing, "Stock Control", Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Button columns use literal names and no DAL field. They are pinned right and marked
            ' Required. Only this column names the "Sales" group.
            Grid_Columns.EditSalesOrderButton = New Grids.GridColumn("GRID_EDITSALESORDERBUTTON", Grids.ColumnType.Button, "Sales Order >>", 108, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Required, False, False, False, False, Nothing, Nothing, Nothing, "Sales", Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike the sales order button, both dispatch buttons pass True for the first two
            ' boolean arguments. Otherwise they differ only in name and level.
            Grid_Columns.EditSalesOrder_DispatchButton = New Grids.GridColumn("GRID_EDITSALESORDER_DISPATCHBUTTON", Grids.ColumnType.Button, "Dispatched >>", 101, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Required, True, True, False, False, Nothing, Nothing, Nothing, "Stock Control", Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The line-level counterpart of the top-level dispatch button, with identical settings
            ' apart from the name.
            Grid_Columns.Child.EditSalesOrderLine_DispatchButton = New Grids.GridColumn("GRID_EDITSALESORDERLINE_DISPATCHBUTTON", Grids.ColumnType.Button, "Dispatched >>", 101, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Required, True, True, False, False, Nothing, Nothing, Nothing, "Stock Control", Grids.ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' Receives Grid_Columns only as a type, so it relies on the shared properties already
            ' being set above. It is given the dispatch list's SALESORDERID field along with the
            ' line list's SALESORDERLINEID and SALESORDERID fields. It also names the same "Stock
            ' Control" group as GridTab.
            Grid = New Grids.Grid("Grid", GetType(Grid_Columns), DAL.Silos.SalesOrder_DispatchList.Fields.SALESORDERID, PermissionType.Required, False, True, True, False, False, False, "Stock Control", False, DAL.Silos.SalesOrderLine_List.Fields.SALESORDERLINEID, DAL.Silos.SalesOrder_DispatchList.Fields.SALESORDERID, DAL.Silos.SalesOrderLine_List.Fields.SALESORDERID, False, False)

            'TabStrip
            Tabs = New Layout.Tabs.TabStrip(New List(Of Layout.Tabs.Tab)({GridTab}), "Grid")
            ' Called on the instance just built, so it must come after the strip is assigned. This
            ' is the only use of the stored configuration.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

#End Region

#Region " Grid Columns "

        ''' <summary>
        ''' Friend and made only of Shared properties, so instances carry no data. The structure
        ''' works as a holder of column objects and as the type handed to the Grid. Every Fields
        ''' constructor overwrites all of these properties.
        ''' </summary>
        Friend Structure Grid_Columns

            ''' <summary>
            ''' Hidden system columns built with literal names.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As Grids.GridColumn
            Public Shared Property COLUMN_ERRORFLAG As Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As Grids.GridColumn

            ''' <summary>
            ''' Hidden numeric IDs from the dispatch list. The Child structure repeats several of
            ''' these names.
            ''' </summary>
            Public Shared Property ClientID As Grids.GridColumn
            Public Shared Property DeliveryLocationID As Grids.GridColumn
            Public Shared Property DeliveryMethodID As Grids.GridColumn
            Public Shared Property DispatchLocationID As Grids.GridColumn
            Public Shared Property FilterSaleLocationID As Grids.GridColumn

            ''' <summary>
            ''' IsDispatchCheckout is the CheckBox column, and the other three are hidden numeric
            ''' columns.
            ''' </summary>
            Public Shared Property IsDispatchCheckout As Grids.GridColumn
            Public Shared Property SalesOrderID As Grids.GridColumn
            Public Shared Property SalesOrderNo As Grids.GridColumn
            Public Shared Property TrafficLightID As Grids.GridColumn

            ''' <summary>
            ''' The visible, Configurable columns of the top-level rows.
            ''' </summary>
            Public Shared Property ClientName As Grids.GridColumn
            Public Shared Property SalesOrderNoText As Grids.GridColumn
            Public Shared Property StockTypeName As Grids.GridColumn
            Public Shared Property OrderStatusName As Grids.GridColumn
            Public Shared Property DeliveryMethodName As Grids.GridColumn
            Public Shared Property ScheduledDispatchDate As Grids.GridColumn

            ''' <summary>
            ''' Right-pinned button columns for the top-level rows.
            ''' </summary>
            Public Shared Property EditSalesOrderButton As Grids.GridColumn
            Public Shared Property EditSalesOrder_DispatchButton As Grids.GridColumn

            ''' <summary>
            ''' Holds the line-level columns, built from DAL.Silos.SalesOrderLine_List fields. These
            ''' are set in the same constructor and are shared in the same way as the outer
            ''' properties.
            ''' </summary>
            Public Structure Child

                ''' <summary>
                ''' Hidden numeric IDs and the CheckBox column for line rows.
                ''' </summary>
                Public Shared Property ClientID As Grids.GridColumn
                Public Shared Property DeliveryLocationID As Grids.GridColumn
                Public Shared Property DispatchLocationID As Grids.GridColumn
                Public Shared Property FilterSaleLocationID As Grids.GridColumn
                Public Shared Property IsDispatchCheckOut As Grids.GridColumn

                ''' <summary>
                ''' SalesOrderLineNoText is the only visible column in this group; the other three
                ''' are hidden numeric IDs.
                ''' </summary>
                Public Shared Property SalesOrderID As Grids.GridColumn
                Public Shared Property SalesOrderLineID As Grids.GridColumn
                Public Shared Property SalesOrderNo As Grids.GridColumn
                Public Shared Property SalesOrderLineNoText As Grids.GridColumn

                Public Shared Property ProductFullName As Grids.GridColumn
                Public Shared Property DefaultDispatchStockLocationName As Grids.GridColumn

                ''' <summary>
                ''' The three quantity columns share width 90, right alignment and the same pair of
                ''' numeric formats.
                ''' </summary>
                Public Shared Property ItemQty As Grids.GridColumn
                Public Shared Property DispatchQty As Grids.GridColumn
                Public Shared Property OutstandingQty As Grids.GridColumn

                Public Shared Property OrderStatusName As Grids.GridColumn
                ''' <summary>
                ''' The only button column at line level.
                ''' </summary>
                Public Shared Property EditSalesOrderLine_DispatchButton As Grids.GridColumn

            End Structure

        End Structure

#End Region

    End Class

End Namespace
