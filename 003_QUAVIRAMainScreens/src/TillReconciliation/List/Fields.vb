' Builds every control for a till reconciliation list screen: header and filter-panel labels and
' buttons, two action buttons, a depot combo box and a from/to date range as filters, a results
' grid and a single tab that hosts it. The constructor creates everything in one pass, in a fixed
' order. Column definitions are assigned to the shared properties of Grid_Columns before the Grid
' is built, so they are in place when the Grid receives that structure's type. The TabStrip is
' created last because it needs GridTab, and its key handlers need the Configuration kept in _cfg.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports Telerik.WinControls.UI

Namespace TillReconciliation.List
''' <summary>
''' Holds the controls as public properties so the hosting screen can lay out and wire them. Only
''' the three header labels are bound to IFields members by an Implements clause; every other
''' property is a plain public property of this class.
''' </summary>
Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Kept from the constructor argument, and read only once, when the tab strip's custom key
    ''' handlers are set up at the end of the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region "Base Controls"
    'IFields base controls are placed above the other fields.
    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' The filter-panel buttons and labels from here down are not tied to IFields members, so a
    ''' consumer that works only through the interface cannot reach them.
    ''' </summary>
    Public Property FilterPanelClearButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property FilterPanelFilterButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapsedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapseButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property Filter_ValidationLabel As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Nullable screen identifier with an initial value of 232. Nothing in this class reads or
    ''' changes it, so any consumer sees that value unless it assigns another.
    ''' </summary>
    Public Property AppScreenID As Integer? = 232

    ''' <summary>
    ''' Assigned at the very end of the constructor, so it stays Nothing while the other controls
    ''' are being built.
    ''' </summary>
    Public Property Tabs As TabStrip
#End Region

#Region "Tabs"
    ''' <summary>
    ''' The only tab passed to the TabStrip. Its Name "Grid" is also the second TabStrip argument,
    ''' so renaming one without the other breaks that link.
    ''' </summary>
    Public Property GridTab As Tab 'This tab should not be removed.

#End Region

    Public Property EditTillReconciliationButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property ExportReportButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property LocationIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property LocationIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ReconciliationDateFromFilterDatePicker As CloudStreet.WinForms.Controls.DateTimePickers.DatePicker
    Public Property ReconciliationDateFromFilterDatePicker_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ReconciliationDateToFilterDatePicker As CloudStreet.WinForms.Controls.DateTimePickers.DatePicker
    Public Property ReconciliationDateToFilterDatePicker_Label As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Starts as Nothing and is never assigned within this class.
    ''' </summary>
    Public Property NewTillReconciliationID As Integer? = Nothing
    Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid

    ''' <summary>
    ''' Builds the controls in dependency order: plain controls first, then the shared grid column
    ''' definitions, then the Grid that is given the column structure's type, then the tab strip
    ''' that wraps GridTab. A null configuration is stored without a check and reaches
    ''' UseCustomKeyHandlers unchanged.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        'Ensure that all base fields have been configured
        _cfg = configuration
        ' The header title and subtitle use 14pt and 12pt fonts, and the filter captions reuse
        ' 14pt. The two false flags passed to StyleHelper.GetFont are the same as for every other
        ' label except the validation label.
        HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = StyleHelper.GetFont(14.0!, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Till Reconciliation"}
        HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = StyleHelper.GetFont(12.0!, False, False), .ForeColor = System.Drawing.Color.Yellow}
        ' The caption is joined once from the current user's display name and role, for example
        ' "Name - Role". It is a fixed string and does not follow later changes to CurrentUser.
        ' AutoSize is off and the text is right-aligned so it sits at the top-right of the header
        ' area.
        HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = CloudStreet.WinForms.Settings.WFSV.CurrentUser.DisplayName & " - " & CloudStreet.WinForms.Settings.WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25!, False, False), .ForeColor = System.Drawing.Color.White, .TextAlignment = System.Drawing.ContentAlignment.TopRight}
        FilterPanelExpandedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0!, False, False), .ForeColor = System.Drawing.Color.White}
        ' Same caption as the expanded label but drawn vertically, so it still fits once the
        ' filter panel is collapsed to a narrow strip.
        FilterPanelCollapsedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14.0!, False, False), .ForeColor = System.Drawing.Color.White, .TextOrientation = System.Windows.Forms.Orientation.Vertical}
        ' The "<<" and ">>" buttons form a collapse/expand pair. All filter-panel and action
        ' buttons share a height of 29.
        FilterPanelCollapseButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = ">>", .Height = 29}
        ' The ampersand is the usual WinForms access-key marker. "C&lear" puts it on l so it does
        ' not clash with the F of "&Filter" or the R and X used by the action buttons.
        FilterPanelFilterButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Caption = "C&lear", .Height = 29}
        ' Starts with an empty caption and is the only label here with the second GetFont flag
        ' set. The nested CType calls only widen each colour component from Byte to Integer for
        ' Color.FromArgb, which does not change values in 0–255.
        Filter_ValidationLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Caption = "", .Font = StyleHelper.GetFont(8.0!, True, False), .ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(91, Byte), Integer))}


        ' These three filter-panel labels get ReadAllowed as their design permission. The filter
        ' controls below receive the same setting.
        Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadAllowed
        Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadAllowed
        Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadAllowed

#Region "Fields"
            GridTab = New Tab With {
            .Name = "Grid",
                .Caption = "Till Reconciliation"
            }
            ' Every secured control and visible grid column in this file uses the same group
            ' string "Till Reconciliation". Changing it in one place moves only that control into
            ' a different group.
            GridTab.ControlPermissions.SecurityGroup = "Till Reconciliation"


        ' Named EditTillReconciliation but captioned "Add Till &Reconciliation". The Name, not the
        ' caption, is what identifies it, and it is kept distinct from the grid's row-level button
        ' column "GRID_EDITTILLRECONCILIATIONBUTTON".
        Me.EditTillReconciliationButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Caption = "Add Till &Reconciliation",
            .Name = "EditTillReconciliation",
            .Height = 29,
            .IsDataAction = True
        }
        Me.EditTillReconciliationButton.ControlPermissions.SecurityGroup = "Till Reconciliation"


        Me.ExportReportButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {
            .Caption = "E&xport to Excel",
            .Name = "ExportReport",
            .Height = 29,
            .IsDataAction = False
        }
        Me.ExportReportButton.ControlPermissions.SecurityGroup = "Till Reconciliation"


            ' IsFilter marks this combo box as a filter input alongside the two date pickers. Its
            ' items are not filled here.
            LocationIDFilterComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox() With {
                .Name = "LocationIDFilterComboBox",
                .IsFilter = True,
                .Height = 23
            }
            LocationIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadAllowed
            LocationIDFilterComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Depot:"
            }
            LocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.ReadAllowed


        ' Day-first display format with fixed bounds. MinValue and MaxValue are given as strings
        ' and converted to the property type by VB when assigned. Both pickers use the same range,
        ' and nothing here requires From to be on or before To.
        Me.ReconciliationDateFromFilterDatePicker = New CloudStreet.WinForms.Controls.DateTimePickers.DatePicker() With {
            .Name = "ReconciliationDateFromFilterDatePicker",
            .FormatString = "dd/MM/yyyy",
            .MinValue = "01/01/1900",
            .MaxValue = "01/01/2050",
            .IsFilter = True,
            .Height = 23
        }
        Me.ReconciliationDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadAllowed


        Me.ReconciliationDateFromFilterDatePicker_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "From Date:"
        }
        Me.ReconciliationDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadAllowed


        Me.ReconciliationDateToFilterDatePicker = New CloudStreet.WinForms.Controls.DateTimePickers.DatePicker() With {
            .Name = "ReconciliationDateToFilterDatePicker",
            .FormatString = "dd/MM/yyyy",
            .MinValue = "01/01/1900",
            .MaxValue = "01/01/2050",
            .IsFilter = True,
            .Height = 23
        }
        Me.ReconciliationDateToFilterDatePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadAllowed


        Me.ReconciliationDateToFilterDatePicker_Label = New CloudStreet.WinForms.Controls.Labels.Label() With {
            .ForeColor = System.Drawing.Color.White,
            .Caption = "To Date:"
        }
        Me.ReconciliationDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadAllowed

#End Region

#Region "Grid"
        ' The six COLUMN_* definitions form a set of row-state and error columns. All are Text
        ' type with Denied permission. COLUMN_ERRORBUTTON is the only one with a width (21) and a
        ' pin (left), so it is the one placed for display while the others carry state.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Denied, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Denied, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Denied, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Denied, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Denied, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Denied, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The positional arguments start with field name, column type, caption, width, pin
        ' position and permission. Denied here, with no caption, is what keeps this key column off
        ' screen, as the trailing comment notes.
        Grid_Columns.LocationID = New GridColumn(QUAVIRA.Common.DAL.Silos.TillReconciliation_List.Fields.LOCATIONID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Denied, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing) 'Hidden field
        ' Its field name matches the key field passed to the Grid constructor below, so both must
        ' come from the same DAL constant.
        Grid_Columns.TillReconciliationID = New GridColumn(QUAVIRA.Common.DAL.Silos.TillReconciliation_List.Fields.TILLRECONCILIATIONID, ColumnType.Number, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Denied, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing) 'Hidden field, PK
        ' Visible columns use EditAllowed and join the shared security group. The 50 in the
        ' eleventh position, and the 4 in the same slot for the initials columns, are set only on
        ' those three text columns.
        Grid_Columns.LocationName = New GridColumn(QUAVIRA.Common.DAL.Silos.TillReconciliation_List.Fields.LOCATIONNAME, ColumnType.Text, "Depot", Nothing, PinnedColumnPosition.None, PermissionType.EditAllowed, False, False, False, False, 50, Nothing, Nothing, "Till Reconciliation", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Declared as Text type yet given the format "dd MMM yyyy HH:mm" in two slots, so a value
        ' of 5 March 2024 14:07 would show as "05 Mar 2024 14:07". Width 140 and centred alignment
        ' match the confirmed date column.
        Grid_Columns.AddedDateTime = New GridColumn(QUAVIRA.Common.DAL.Silos.TillReconciliation_List.Fields.ADDEDDATETIME, ColumnType.Text, "Added" & vbNewLine & "Date/Time", 140, PinnedColumnPosition.None, PermissionType.EditAllowed, False, False, False, False, Nothing, Nothing, Nothing, "Till Reconciliation", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        Grid_Columns.AddedByInitials = New GridColumn(QUAVIRA.Common.DAL.Silos.TillReconciliation_List.Fields.ADDEDBYINITIALS, ColumnType.Text, "Added" & vbNewLine & "By", Nothing, PinnedColumnPosition.None, PermissionType.EditAllowed, False, False, False, False, 4, Nothing, Nothing, "Till Reconciliation", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ConfirmedDateTime = New GridColumn(QUAVIRA.Common.DAL.Silos.TillReconciliation_List.Fields.CONFIRMEDDATETIME, ColumnType.Text, "Confirmed" & vbNewLine & "Date/Time", 140, PinnedColumnPosition.None, PermissionType.EditAllowed, False, False, False, False, Nothing, Nothing, Nothing, "Till Reconciliation", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        Grid_Columns.ConfirmedByInitials = New GridColumn(QUAVIRA.Common.DAL.Silos.TillReconciliation_List.Fields.CONFIRMEDBYINITIALS, ColumnType.Text, "Conf" & vbNewLine & "By", Nothing, PinnedColumnPosition.None, PermissionType.EditAllowed, False, False, False, False, 4, Nothing, Nothing, "Till Reconciliation", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Separator columns are 5 wide with no field name from the DAL. The numeric suffixes only
        ' make each property name unique. There are five of them, splitting the money columns into
        ' groups: sales/receipts, banked, card balance and write-offs.
        Grid_Columns.PostSeparator17714 = New GridColumn("PostSeparator17714", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.EditAllowed, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Money columns are Number type, 90 wide and right-aligned. "c2" is the .NET currency
        ' format with two decimals in the current culture, so 1234.5 would show as 1,234.50 with
        ' the local currency symbol.
        Grid_Columns.TotalSales = New GridColumn(QUAVIRA.Common.DAL.Silos.TillReconciliation_List.Fields.TOTALSALES, ColumnType.Number, "Total" & vbNewLine & "Sales", 90, PinnedColumnPosition.None, PermissionType.EditAllowed, False, False, False, False, Nothing, Nothing, Nothing, "Till Reconciliation", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        Grid_Columns.TotalReceipts = New GridColumn(QUAVIRA.Common.DAL.Silos.TillReconciliation_List.Fields.TOTALRECEIPTS, ColumnType.Number, "Total" & vbNewLine & "Receipts", 90, PinnedColumnPosition.None, PermissionType.EditAllowed, False, False, False, False, Nothing, Nothing, Nothing, "Till Reconciliation", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        Grid_Columns.PostSeparator6731 = New GridColumn("PostSeparator6731", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.EditAllowed, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CashBanked = New GridColumn(QUAVIRA.Common.DAL.Silos.TillReconciliation_List.Fields.CASHBANKED, ColumnType.Number, "Cash" & vbNewLine & "Banked", 90, PinnedColumnPosition.None, PermissionType.EditAllowed, False, False, False, False, Nothing, Nothing, Nothing, "Till Reconciliation", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        ' The only money caption without vbNewLine, so it wraps or spans according to the grid
        ' rather than a forced line break.
        Grid_Columns.ChequesBanked = New GridColumn(QUAVIRA.Common.DAL.Silos.TillReconciliation_List.Fields.CHEQUESBANKED, ColumnType.Number, "Cheques Banked", 90, PinnedColumnPosition.None, PermissionType.EditAllowed, False, False, False, False, Nothing, Nothing, Nothing, "Till Reconciliation", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        Grid_Columns.PostSeparator6717 = New GridColumn("PostSeparator6717", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.EditAllowed, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CardsActualBalance = New GridColumn(QUAVIRA.Common.DAL.Silos.TillReconciliation_List.Fields.CARDSACTUALBALANCE, ColumnType.Number, "Card" & vbNewLine & "Actual Balance", 90, PinnedColumnPosition.None, PermissionType.EditAllowed, False, False, False, False, Nothing, Nothing, Nothing, "Till Reconciliation", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        Grid_Columns.PostSeparator6703 = New GridColumn("PostSeparator6703", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.EditAllowed, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.CashWriteOff = New GridColumn(QUAVIRA.Common.DAL.Silos.TillReconciliation_List.Fields.CASHWRITEOFF, ColumnType.Number, "Cash" & vbNewLine & "Write Off", 90, PinnedColumnPosition.None, PermissionType.EditAllowed, False, False, False, False, Nothing, Nothing, Nothing, "Till Reconciliation", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        Grid_Columns.ChequesWriteOff = New GridColumn(QUAVIRA.Common.DAL.Silos.TillReconciliation_List.Fields.CHEQUESWRITEOFF, ColumnType.Number, "Cheques" & vbNewLine & "Write Off", 90, PinnedColumnPosition.None, PermissionType.EditAllowed, False, False, False, False, Nothing, Nothing, Nothing, "Till Reconciliation", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        Grid_Columns.CardsWriteOff = New GridColumn(QUAVIRA.Common.DAL.Silos.TillReconciliation_List.Fields.CARDSWRITEOFF, ColumnType.Number, "Cards" & vbNewLine & "Write Off", 90, PinnedColumnPosition.None, PermissionType.EditAllowed, False, False, False, False, Nothing, Nothing, Nothing, "Till Reconciliation", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
        Grid_Columns.PostSeparator6704 = New GridColumn("PostSeparator6704", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.EditAllowed, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Row-level action column pinned to the right with caption ">>" and width 29. It is the
        ' only column with ReadAllowed and the only one with True in the seventh argument. Its
        ' field name is a literal rather than a DAL constant because it holds no data.
        Grid_Columns.EditTillReconciliationButton = New GridColumn("GRID_EDITTILLRECONCILIATIONBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.ReadAllowed, True, False, False, False, Nothing, Nothing, Nothing, "Till Reconciliation", ColumnSummaryType.None, Nothing, False, Nothing, System.Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

#End Region

#Region "Grid"
        ' The Grid gets the structure's type, not column instances, along with the key field
        ' TILLRECONCILIATIONID, its own ReadAllowed permission and the shared security group. The
        ' column definitions above must therefore already be assigned.
        Grid = New CloudStreet.WinForms.Controls.Grids.Grid(
            "Grid",
            GetType(Grid_Columns),
            QUAVIRA.Common.DAL.Silos.TillReconciliation_List.Fields.TILLRECONCILIATIONID,
            CloudStreet.WinForms.Security.PermissionType.ReadAllowed,
            False,
            False,
            False,
            False,
            False,
            False,
            "Till Reconciliation",
            False,
            Nothing,
            Nothing,
            Nothing,
            False,
            False
        )

#End Region

        ' The list has GridTab as its single entry, and "Grid" names that tab.
        Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
        ' Called last, once Tabs exists, and passes the configuration saved at the start of the
        ' constructor.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' A value type used only as a holder of shared properties. It is never instantiated here, and
    ''' its type is what the Grid receives. Because the properties are Shared, every Fields
    ''' constructor overwrites the same definitions, so all instances see the columns from the most
    ''' recent construction.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        ''' <summary>
        ''' The data columns follow the same order as they are assigned in the constructor, from the
        ''' hidden keys through the money groups to the pinned edit button. Adding a column means
        ''' declaring it here and assigning it in the constructor's grid region.
        ''' </summary>
        Public Shared Property LocationID As GridColumn
        Public Shared Property TillReconciliationID As GridColumn
        Public Shared Property LocationName As GridColumn
        Public Shared Property AddedDateTime As GridColumn
        Public Shared Property AddedByInitials As GridColumn
        Public Shared Property ConfirmedDateTime As GridColumn
        Public Shared Property ConfirmedByInitials As GridColumn
        Public Shared Property PostSeparator17714 As GridColumn
        Public Shared Property TotalSales As GridColumn
        Public Shared Property TotalReceipts As GridColumn
        Public Shared Property PostSeparator6731 As GridColumn
        Public Shared Property CashBanked As GridColumn
        Public Shared Property ChequesBanked As GridColumn
        Public Shared Property PostSeparator6717 As GridColumn
        Public Shared Property CardsActualBalance As GridColumn
        Public Shared Property PostSeparator6703 As GridColumn
        Public Shared Property CashWriteOff As GridColumn
        Public Shared Property ChequesWriteOff As GridColumn
        Public Shared Property CardsWriteOff As GridColumn
        Public Shared Property PostSeparator6704 As GridColumn
        Public Shared Property EditTillReconciliationButton As GridColumn

    End Structure
End Class
End Namespace
