' Builds every control and the grid layout for a list screen of client balances: header labels, a
' collapsible filter panel with its buttons and validation label, filter inputs each paired with a
' white caption label, two action buttons, and a read-only grid shown inside a one-tab strip. All
' of it is created in the constructor, and callers read the results through public properties,
' three of which also satisfy the header part of the IFields contract. The column definitions live
' in Shared properties of the nested Grid_Columns structure. The constructor assigns all of them
' before it creates the Grid, and it hands the Grid only that structure's type, so the columns are
' state shared by every instance. The injected Configuration is stored and used once, when the tab
' strip sets up its key handling after it has been built.
Option Explicit On
Option Strict On
Option Infer Off

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.RichTextBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.Radio
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DropDowns
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.NumericTextBoxes
Imports CloudStreet.WinForms.Controls.Common
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Layout.TemplateControls.Filter
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Settings

Namespace ClientReceipt_Balance.List
    ''' <summary>
    ''' Only the three header labels carry Implements clauses, so code that holds this object as
    ''' IFields sees just those labels. The filters, buttons, grid and tabs can only be reached
    ''' through the concrete Fields type.
    ''' </summary>
    Public Class Fields
        Implements CloudStreet.WinForms.Interfaces.IFields

        ''' <summary>
        ''' Read once, at the very end of the constructor, to wire the tab strip's key handlers.
        ''' ReadOnly means it can only be set in the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Creates the controls in a set order: header, filter-panel buttons and labels, tab and
        ''' action buttons, filter inputs, column definitions, grid, then tab strip. The order
        ''' matters in two places. GridTab must exist before the TabStrip list is built, or the list
        ''' would hold Nothing. The columns are all assigned before the Grid receives the
        ''' Grid_Columns type.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            Me._cfg = configuration
            ' The title uses font size 14 and the subtitle below uses 12. The subtitle is given no
            ' caption, so it starts out blank.
            Me.HeaderPanelTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .Caption = "Client Balances"
        }
            Me.HeaderPanelSubTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(12),
            .ForeColor = Color.Yellow
        }
            ' The caption is put together once, from the current user's display name and role
            ' joined by " - ". It does not follow later changes to the user unless it is set
            ' again. With AutoSize off, TopRight places the text in the top-right corner of
            ' whatever size the layout gives the label.
            Me.HeaderPanelUserInfoLabel = New Label() With {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(),
            .ForeColor = Color.White,
            .TextAlignment = ContentAlignment.TopRight
        }

            'T4201-Start
            Me.FilterPanelExpandedFilterLabel = New Label() With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14),
                .ForeColor = Color.White
            }

            ' Same caption and styling as the expanded filter label, but with vertical text
            ' orientation, for the panel's collapsed state.
            Me.FilterPanelCollapsedFilterLabel = New Label() With {
                .Caption = "Filters",
                .Font = StyleHelper.GetFont(14),
                .ForeColor = Color.White,
                .TextOrientation = Orientation.Vertical
            }

            'T4201-End
            Me.FilterPanelCollapseButton = New Button() With {
            .Caption = "<<",
            .Height = 29 'T4201
        }
            ' "<<" and ">>" form the collapse/expand pair. All four filter-panel buttons share
            ' height 29, the same as the two action buttons, while the filter inputs below use 23.
            Me.FilterPanelExpandButton = New Button() With {
            .Caption = ">>",
            .Height = 29 'T4201
        }
            ' The filter and clear buttons are created like the collapse/expand pair, with only
            ' their captions differing.
            Me.FilterPanelFilterButton = New Button() With {
            .Caption = "&Filter",
            .Height = 29 'T4201
        }
            Me.FilterPanelClearButton = New Button() With {
            .Caption = "C&lear",
            .Height = 29 'T4201
        }

            ' Starts with an empty caption. The three-argument Color.FromArgb takes red, green and
            ' blue and sets alpha to 255, so this yellow is fully opaque.
            Me.Filter_ValidationLabel = New Label() With {
            .Caption = String.Empty,
            .Font = StyleHelper.GetFont(8, True),
            .ForeColor = Color.FromArgb(255, 247, 91)
            }

            ' Both filter-panel labels and the validation label get PermissionType.Invisible as
            ' their design permission. The same assignment is repeated for every filter input and
            ' filter caption label that follows.
            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible 'T4201
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible 'T4201
            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible
            ' The tab's Name "Grid" is the same string passed as the second argument to the
            ' TabStrip at the end of the constructor. Its SecurityGroup "Sales" matches the action
            ' buttons and most grid columns.
            Me.GridTab = New Tab() With {.Name = "Grid", .Caption = "Client Balances"}
            Me.GridTab.ControlPermissions.SecurityGroup = "Sales"
            ' Both action buttons share height 29 and the "Sales" group. Besides caption and name,
            ' they differ only in IsDataAction, which is True here and False for the export
            ' button.
            Me.CalcBalanceButton = New Button() With {.Caption = "&Update Balances", .Name = "CalcBalance", .Height = 29, .IsDataAction = True}
            Me.CalcBalanceButton.ControlPermissions.SecurityGroup = "Sales"
            Me.ExportReportButton = New Button() With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
            Me.ExportReportButton.ControlPermissions.SecurityGroup = "Sales"
            ' Every filter below follows one pattern: an input with IsFilter True, height 23 and a
            ' Name that repeats its property name, then a white caption label. Both the input and
            ' the label get the Invisible design permission.
            Me.DBSearchTextFilterTextBox = New NonMaskedTextBox() With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
            Me.DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible
            Me.DBSearchTextFilterTextBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Search:"}
            Me.DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible 'T4201
            ' The combo boxes are created empty; no items are added to them in this constructor.
            Me.ClientTypeIDFilterComboBox = New ComboBox() With {.Name = "ClientTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.ClientTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible 'T4201
            Me.ClientTypeIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Client Type:"}
            Me.ClientTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible 'T4201
            Me.AccountManagerUIDFilterComboBox = New ComboBox() With {.Name = "AccountManagerUIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.AccountManagerUIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible 'T4201
            Me.AccountManagerUIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Account Manager:"} 'T4201 Acount>>Account
            Me.AccountManagerUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible 'T4201
            ' This filter's name pairs with the FilterDirectDebitScheduleTypeID grid column. The
            ' text shown in the grid comes from the separate DirectDebitScheduleTypeName column.
            Me.FilterDirectDebitScheduleTypeIDFilterComboBox = New ComboBox() With {.Name = "FilterDirectDebitScheduleTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.FilterDirectDebitScheduleTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible 'T4201
            Me.FilterDirectDebitScheduleTypeIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Direct Debit Type:"}
            Me.FilterDirectDebitScheduleTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible 'T4201
            ' The bound strings have both day and month set to 01, so CDate yields the same value
            ' whichever day/month order the current culture uses. The picker's own format shows
            ' day before month.
            Me.LastUnallocatedInvoiceDateFromFilterDatePicker = New DatePicker() With {
            .Name = "LastUnallocatedInvoiceDateFromFilterDatePicker",
            .FormatString = "dd/MM/yyyy",
            .MinValue = CDate("01/01/1900"),
            .MaxValue = CDate("01/01/2050"),
            .IsFilter = True,
            .Height = 23
        }
            Me.LastUnallocatedInvoiceDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible 'T4201
            Me.LastUnallocatedInvoiceDateFromFilterDatePicker_Label = New Label() With {.ForeColor = Color.White, .Caption = "Last Unallocated Invoice Date From:"}
            Me.LastUnallocatedInvoiceDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible 'T4201
            ' Same format and bounds as the From picker. The two pickers are independent objects,
            ' and nothing here enforces that From comes before To.
            Me.LastUnallocatedInvoiceDateToFilterDatePicker = New DatePicker() With {
            .Name = "LastUnallocatedInvoiceDateToFilterDatePicker",
            .FormatString = "dd/MM/yyyy",
            .MinValue = CDate("01/01/1900"),
            .MaxValue = CDate("01/01/2050"),
            .IsFilter = True,
            .Height = 23
        }
            Me.LastUnallocatedInvoiceDateToFilterDatePicker.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible 'T4201
            Me.LastUnallocatedInvoiceDateToFilterDatePicker_Label = New Label() With {.ForeColor = Color.White, .Caption = "Last Unallocated Invoice Date To:"}
            Me.LastUnallocatedInvoiceDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible 'T4201
            ' Pairs with the LastSaleLocationID grid column. The depot name the user reads comes
            ' from the LastSaleLocationName column, whose header also carries the Non-web note.
            Me.LastSaleLocationIDFilterComboBox = New ComboBox() With {.Name = "LastSaleLocationIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.LastSaleLocationIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible 'T4201
            Me.LastSaleLocationIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Last Sale Depot (Non-web):"}
            Me.LastSaleLocationIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible 'T4201
            ' This check box and the next are separate controls with no link between them, so both
            ' can be ticked at once.
            Me.IsWWAgencyFilterCheckBox = New CheckBox() With {.Name = "IsWWAgencyFilterCheckBox", .IsFilter = True, .Height = 23}
            Me.IsWWAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible 'T4201
            Me.IsWWAgencyFilterCheckBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "QUAVIRA Agencies?:"}
            Me.IsWWAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible 'T4201
            Me.IsNotWWAgencyFilterCheckBox = New CheckBox() With {.Name = "IsNotWWAgencyFilterCheckBox", .IsFilter = True, .Height = 23}
            Me.IsNotWWAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible 'T4201
            Me.IsNotWWAgencyFilterCheckBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Non QUAVIRA Agencies?:"}
            Me.IsNotWWAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible 'T4201
            ' The last filter input; its label follows the same white-caption pattern as the
            ' others.
            Me.IsActiveFilterCheckBox = New CheckBox() With {.Name = "IsActiveFilterCheckBox", .IsFilter = True, .Height = 23}
            Me.IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible 'T4201
            Me.IsActiveFilterCheckBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Active Client Only?:"}
            Me.IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible 'T4201

            ' The six COLUMN_ bookkeeping columns use literal names rather than the data-layer
            ' field constants. They pass Nothing where display columns pass a caption, and they
            ' use PermissionType.Full with no group. COLUMN_ERRORBUTTON alone passes 21 in the
            ' fourth position and is pinned Left.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Columns 157 to 164 take their names from the data-layer field constants but have no
            ' caption and Full permission. The ID columns are Numeric and the three flag columns
            ' are CheckBox. They carry key and filter values alongside the captioned display
            ' columns.
            Grid_Columns.AccountManagerUID = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.Fields.ACCOUNTMANAGERUID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientID = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.Fields.CLIENTID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientTypeID = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.Fields.CLIENTTYPEID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.FilterDirectDebitScheduleTypeID = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.Fields.FILTERDIRECTDEBITSCHEDULETYPEID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsNotReconciled = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.Fields.ISNOTRECONCILED, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsNotWWAgency = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.Fields.ISNOTWWAGENCY, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsWWAgency = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.Fields.ISWWAGENCY, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.LastSaleLocationID = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.Fields.LASTSALELOCATIONID, ColumnType.Numeric, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Full, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Display columns start here. Each is ReadOnly, in the "Sales" group and captioned.
            ' The text columns through 169 pass a number in the eleventh position (15, 20, 100,
            ' 30, 25) and Nothing in the fourth. The amount, date and flag columns after them do
            ' the reverse.
            Grid_Columns.ClientTypeName = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.Fields.CLIENTTYPENAME, ColumnType.Text, "Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.SageRef = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.Fields.SAGEREF, ColumnType.Text, "A/C", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 20, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.ClientName = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.Fields.CLIENTNAME, ColumnType.Text, "Client", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.AccountManagerUserDisplayName = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.Fields.ACCOUNTMANAGERUSERDISPLAYNAME, ColumnType.Text, "Account Manager", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 30, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' vbCrLf puts a line break inside the caption, so the header reads "Direct Debit" on
            ' one line and " Type", with a leading space, on the next.
            Grid_Columns.DirectDebitScheduleTypeName = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.Fields.DIRECTDEBITSCHEDULETYPENAME, ColumnType.Text, "Direct Debit" & vbCrLf & " Type", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 25, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The three amount columns ask for a Sum summary and pass "c2" three times. In .NET,
            ' "c2" is currency with two decimals in the current culture, so 1234.5 shows as
            ' 1,234.50 with the culture's symbol and separators. MiddleRight alignment keeps the
            ' decimals lined up.
            Grid_Columns.ClientBalance = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.Fields.CLIENTBALANCE, ColumnType.Numeric, "Account" & vbCrLf & "Balance", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' Same settings as the balance column, differing only in data field and caption, so
            ' the summary row totals unpaid invoices the same way.
            Grid_Columns.UnallocatedInvoiceAmt = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.Fields.UNALLOCATEDINVOICEAMT, ColumnType.Numeric, "Unpaid" & vbCrLf & "Invoices", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            Grid_Columns.UnallocatedReceiptAmt = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.Fields.UNALLOCATEDRECEIPTAMT, ColumnType.Numeric, "Unallocated" & vbCrLf & "Receipts", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.Sum, "c2", False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
            ' The two date columns are declared Text yet carry the "dd MMM yyyy" pattern:
            ' two-digit day, abbreviated month name, four-digit year. Both are centered and pass
            ' 90 in the fourth position.
            Grid_Columns.LastUnallocatedInvoiceDate = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.Fields.LASTUNALLOCATEDINVOICEDATE, ColumnType.Text, "Last Unallocated" & vbCrLf & "Invoice Date", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            Grid_Columns.LastInvoiceDate = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.Fields.LASTINVOICEDATE, ColumnType.Text, "Last Invoice Date" & vbCrLf & "(Non-web)", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
            Grid_Columns.LastSaleLocationName = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.Fields.LASTSALELOCATIONNAME, ColumnType.Text, "Last Sale Depot" & vbCrLf & "(Non-web)", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The two flag display columns are CheckBox type, pass 60 in the fourth position and
            ' center their content. Their captions are split over two lines by vbCrLf.
            Grid_Columns.IsSentStatements = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.Fields.ISSENTSTATEMENTS, ColumnType.CheckBox, "Send" & vbCrLf & "Statements?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            Grid_Columns.IsActive = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.Fields.ISACTIVE, ColumnType.CheckBox, "Client" & vbCrLf & "Active?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' A Button column with a literal name, pinned Right and set to Invisible permission.
            ' It is the only column in the "Clients" group rather than "Sales".
            Grid_Columns.EditClientButton = New GridColumn("GRID_EDITCLIENTBUTTON", ColumnType.Button, "Client >>", 75, Telerik.WinControls.UI.PinnedColumnPosition.Right, Security.PermissionType.Invisible, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The last column and the only one passing True in the seventh and eighth positions.
            ' It is a ">>" button pinned Right next to the client button.
            Grid_Columns.EditClientReceipt_BalanceButton = New GridColumn("GRID_EDITCLIENTRECEIPT_BALANCEBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, Security.PermissionType.Invisible, True, True, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

            ' The Grid gets the Grid_Columns type rather than an instance, so the column values it
            ' can see are the Shared ones assigned above. PrimaryKey names the same CLIENTID field
            ' as the ClientID column. Every editing flag is False except AllowCloning, and the
            ' in-grid filtering row is off.
            Me.Grid = New Grid(
            Name:="Grid",
            GridColumnsClass:=GetType(Grid_Columns),
            PrimaryKey:=QUAVIRA.Common.DAL.Silos.ClientReceipt_BalanceList.Fields.CLIENTID,
            SecurityGroup:=Security.PermissionType.Invisible,
            AllowDeleting:=False,
            AllowEditing:=False,
            AllowIngridEditing:=False,
            AllowAdding:=False,
            AllowCloning:=True,
            EnableFilteringRow:=False,
            Category:="Sales")

            ' The strip holds a one-element list containing GridTab. Its second argument is
            ' "Grid", the same string as GridTab's Name, so renaming either one breaks that match.
            Me.Tabs = New TabStrip(New System.Collections.Generic.List(Of Tab)({Me.GridTab}), "Grid")
            ' This has to run after the TabStrip exists. It is the only place the stored
            ' configuration is used.
            Me.Tabs.UseCustomKeyHandlers(Me._cfg)
        End Sub

#Region "Header"
        ''' <summary>
        ''' These three satisfy IFields. Like every property here they are publicly settable, so
        ''' assigning a new label after construction replaces the styled one created above.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
#End Region

#Region "Filter"
        ''' <summary>
        ''' Auto-properties filled by the constructor. Replacing one afterwards also drops the
        ''' styling and permissions set there.
        ''' </summary>
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label 'T4201
        Public Property FilterPanelCollapsedFilterLabel As Label 'T4201
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button
        Public Property Filter_ValidationLabel As Label


        ''' <summary>
        ''' The initializer runs before the constructor body, so every new instance starts with this
        ''' value. Being Integer?, it can also be set to Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 213

        ''' <summary>
        ''' Built last in the constructor, wrapping the single GridTab.
        ''' </summary>
        Public Property Tabs As TabStrip

        Public Property GridTab As Tab

        Public Property CalcBalanceButton As Button
        Public Property ExportReportButton As Button

        ''' <summary>
        ''' A plain flag with no control behind it. It defaults to False, and the grid has a
        ''' matching IsNotReconciled CheckBox column.
        ''' </summary>
        Public Property IsNotReconciledFilter As Boolean

        Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As Label

        Public Property ClientTypeIDFilterComboBox As ComboBox
        Public Property ClientTypeIDFilterComboBox_Label As Label

        Public Property AccountManagerUIDFilterComboBox As ComboBox
        Public Property AccountManagerUIDFilterComboBox_Label As Label

        Public Property FilterDirectDebitScheduleTypeIDFilterComboBox As ComboBox
        Public Property FilterDirectDebitScheduleTypeIDFilterComboBox_Label As Label
        Public Property LastUnallocatedInvoiceDateFromFilterDatePicker As DatePicker
        Public Property LastUnallocatedInvoiceDateFromFilterDatePicker_Label As Label
        Public Property LastUnallocatedInvoiceDateToFilterDatePicker As DatePicker
        Public Property LastUnallocatedInvoiceDateToFilterDatePicker_Label As Label
        Public Property LastSaleLocationIDFilterComboBox As ComboBox
        Public Property LastSaleLocationIDFilterComboBox_Label As Label
        Public Property IsWWAgencyFilterCheckBox As CheckBox
        Public Property IsWWAgencyFilterCheckBox_Label As Label
        Public Property IsNotWWAgencyFilterCheckBox As CheckBox
        Public Property IsNotWWAgencyFilterCheckBox_Label As Label
        Public Property IsActiveFilterCheckBox As CheckBox
        Public Property IsActiveFilterCheckBox_Label As Label
        ''' <summary>
        ''' Created after all Grid_Columns values are assigned. Rows are keyed by the client ID
        ''' field.
        ''' </summary>
        Public Property Grid As Grid
#End Region

#Region "Layouts"
        ''' <summary>
        ''' Has only Shared members, so its values are not tied to any Fields instance. Each Fields
        ''' construction overwrites all 29 columns, and every instance then sees the newest
        ''' definitions. Nothing synchronizes these writes.
        ''' </summary>
        Friend Structure Grid_Columns
            Private Shared _COLUMN_ISVALID As GridColumn
            Private Shared _COLUMN_HASCHANGED As GridColumn
            Private Shared _COLUMN_ISDELETED As GridColumn
            Private Shared _COLUMN_ERRORFLAG As GridColumn
            Private Shared _COLUMN_ERRORBUTTON As GridColumn
            Private Shared _COLUMN_ERRORTEXT As GridColumn
            Private Shared _AccountManagerUID As GridColumn
            Private Shared _ClientID As GridColumn
            Private Shared _ClientTypeID As GridColumn
            Private Shared _FilterDirectDebitScheduleTypeID As GridColumn
            Private Shared _IsNotReconciled As GridColumn
            Private Shared _IsNotWWAgency As GridColumn
            Private Shared _IsWWAgency As GridColumn
            Private Shared _LastSaleLocationID As GridColumn
            Private Shared _ClientTypeName As GridColumn
            Private Shared _SageRef As GridColumn
            Private Shared _ClientName As GridColumn
            Private Shared _AccountManagerUserDisplayName As GridColumn
            Private Shared _DirectDebitScheduleTypeName As GridColumn
            Private Shared _ClientBalance As GridColumn
            Private Shared _UnallocatedInvoiceAmt As GridColumn
            Private Shared _UnallocatedReceiptAmt As GridColumn
            Private Shared _LastUnallocatedInvoiceDate As GridColumn
            Private Shared _LastInvoiceDate As GridColumn
            Private Shared _LastSaleLocationName As GridColumn
            Private Shared _IsSentStatements As GridColumn
            Private Shared _IsActive As GridColumn
            Private Shared _EditClientButton As GridColumn
            Private Shared _EditClientReceipt_BalanceButton As GridColumn


            ''' <summary>
            ''' Each property below is a bare Shared getter and setter over its backing field, with
            ''' no validation or copying. Until the Fields constructor runs, all of them return
            ''' Nothing.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
                Set(value As GridColumn)
                    _COLUMN_ISVALID = value
                End Set
                Get
                    Return _COLUMN_ISVALID
                End Get
            End Property
            Public Shared Property COLUMN_HASCHANGED As GridColumn
                Set(value As GridColumn)
                    _COLUMN_HASCHANGED = value
                End Set
                Get
                    Return _COLUMN_HASCHANGED
                End Get
            End Property
            Public Shared Property COLUMN_ISDELETED As GridColumn
                Set(value As GridColumn)
                    _COLUMN_ISDELETED = value
                End Set
                Get
                    Return _COLUMN_ISDELETED
                End Get
            End Property
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
                Set(value As GridColumn)
                    _COLUMN_ERRORFLAG = value
                End Set
                Get
                    Return _COLUMN_ERRORFLAG
                End Get
            End Property
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
                Set(value As GridColumn)
                    _COLUMN_ERRORBUTTON = value
                End Set
                Get
                    Return _COLUMN_ERRORBUTTON
                End Get
            End Property
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
                Set(value As GridColumn)
                    _COLUMN_ERRORTEXT = value
                End Set
                Get
                    Return _COLUMN_ERRORTEXT
                End Get
            End Property
            Public Shared Property AccountManagerUID As GridColumn
                Set(value As GridColumn)
                    _AccountManagerUID = value
                End Set
                Get
                    Return _AccountManagerUID
                End Get
            End Property
            ''' <summary>
            ''' Holds the column for the same data field the Grid uses as its PrimaryKey.
            ''' </summary>
            Public Shared Property ClientID As GridColumn
                Set(value As GridColumn)
                    _ClientID = value
                End Set
                Get
                    Return _ClientID
                End Get
            End Property
            Public Shared Property ClientTypeID As GridColumn
                Set(value As GridColumn)
                    _ClientTypeID = value
                End Set
                Get
                    Return _ClientTypeID
                End Get
            End Property
            Public Shared Property FilterDirectDebitScheduleTypeID As GridColumn
                Set(value As GridColumn)
                    _FilterDirectDebitScheduleTypeID = value
                End Set
                Get
                    Return _FilterDirectDebitScheduleTypeID
                End Get
            End Property
            Public Shared Property IsNotReconciled As GridColumn
                Set(value As GridColumn)
                    _IsNotReconciled = value
                End Set
                Get
                    Return _IsNotReconciled
                End Get
            End Property
            Public Shared Property IsNotWWAgency As GridColumn
                Set(value As GridColumn)
                    _IsNotWWAgency = value
                End Set
                Get
                    Return _IsNotWWAgency
                End Get
            End Property
            Public Shared Property IsWWAgency As GridColumn
                Set(value As GridColumn)
                    _IsWWAgency = value
                End Set
                Get
                    Return _IsWWAgency
                End Get
            End Property
            Public Shared Property LastSaleLocationID As GridColumn
                Set(value As GridColumn)
                    _LastSaleLocationID = value
                End Set
                Get
                    Return _LastSaleLocationID
                End Get
            End Property
            Public Shared Property ClientTypeName As GridColumn
                Set(value As GridColumn)
                    _ClientTypeName = value
                End Set
                Get
                    Return _ClientTypeName
                End Get
            End Property
            Public Shared Property SageRef As GridColumn
                Set(value As GridColumn)
                    _SageRef = value
                End Set
                Get
                    Return _SageRef
                End Get
            End Property
            Public Shared Property ClientName As GridColumn
                Set(value As GridColumn)
                    _ClientName = value
                End Set
                Get
                    Return _ClientName
                End Get
            End Property
            Public Shared Property AccountManagerUserDisplayName As GridColumn
                Set(value As GridColumn)
                    _AccountManagerUserDisplayName = value
                End Set
                Get
                    Return _AccountManagerUserDisplayName
                End Get
            End Property
            Public Shared Property DirectDebitScheduleTypeName As GridColumn
                Set(value As GridColumn)
                    _DirectDebitScheduleTypeName = value
                End Set
                Get
                    Return _DirectDebitScheduleTypeName
                End Get
            End Property
            ''' <summary>
            ''' The first of the three Sum-summarized currency columns.
            ''' </summary>
            Public Shared Property ClientBalance As GridColumn
                Set(value As GridColumn)
                    _ClientBalance = value
                End Set
                Get
                    Return _ClientBalance
                End Get
            End Property
            Public Shared Property UnallocatedInvoiceAmt As GridColumn
                Set(value As GridColumn)
                    _UnallocatedInvoiceAmt = value
                End Set
                Get
                    Return _UnallocatedInvoiceAmt
                End Get
            End Property
            Public Shared Property UnallocatedReceiptAmt As GridColumn
                Set(value As GridColumn)
                    _UnallocatedReceiptAmt = value
                End Set
                Get
                    Return _UnallocatedReceiptAmt
                End Get
            End Property
            Public Shared Property LastUnallocatedInvoiceDate As GridColumn
                Set(value As GridColumn)
                    _LastUnallocatedInvoiceDate = value
                End Set
                Get
                    Return _LastUnallocatedInvoiceDate
                End Get
            End Property
            Public Shared Property LastInvoiceDate As GridColumn
                Set(value As GridColumn)
                    _LastInvoiceDate = value
                End Set
                Get
                    Return _LastInvoiceDate
                End Get
            End Property
            Public Shared Property LastSaleLocationName As GridColumn
                Set(value As GridColumn)
                    _LastSaleLocationName = value
                End Set
                Get
                    Return _LastSaleLocationName
                End Get
            End Property
            Public Shared Property IsSentStatements As GridColumn
                Set(value As GridColumn)
                    _IsSentStatements = value
                End Set
                Get
                    Return _IsSentStatements
                End Get
            End Property
            Public Shared Property IsActive As GridColumn
                Set(value As GridColumn)
                    _IsActive = value
                End Set
                Get
                    Return _IsActive
                End Get
            End Property
            ''' <summary>
            ''' Holds the only column in the "Clients" group. The others use "Sales" or, for the six
            ''' bookkeeping columns, no group.
            ''' </summary>
            Public Shared Property EditClientButton As GridColumn
                Set(value As GridColumn)
                    _EditClientButton = value
                End Set
                Get
                    Return _EditClientButton
                End Get
            End Property
            ''' <summary>
            ''' Backing property for the rightmost "&gt;&gt;" button column, the last of the 29
            ''' columns assigned in the constructor.
            ''' </summary>
            Public Shared Property EditClientReceipt_BalanceButton As GridColumn
                Set(value As GridColumn)
                    _EditClientReceipt_BalanceButton = value
                End Set
                Get
                    Return _EditClientReceipt_BalanceButton
                End Get
            End Property

        End Structure

#End Region

    End Class
End Namespace
