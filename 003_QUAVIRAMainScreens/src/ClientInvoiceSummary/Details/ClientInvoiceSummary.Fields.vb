' Builds every control and grid column for a screen that lists client invoice summaries, and
' exposes them as properties for other code to lay out and wire up. The constructor creates them
' in a fixed order: header labels, filter panel buttons, filter inputs with their captions, the
' two tabs, the column definitions, and finally the grid and tab strip. Column definitions are
' kept in shared properties of the nested Grid_Columns structure. Parent rows use the
' ClientInvoiceSummary field names, and the nested Child structure uses the
' SalesOrder_ClientInvoiceSummaryList field names. Because those properties are shared, each new
' instance reassigns the columns for every instance.
Imports CloudStreet.WinForms.Interfaces
Imports QUAVIRA.Common.Reports
Imports CloudStreet.WinForms.Layout.Tabs
Imports QUAVIRA.Common.DAL
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace ClientInvoiceSummary.Details

  ''' <summary>
  ''' Only the three header labels are bound to IFields members through Implements clauses; every
  ''' other control is reached through this concrete type.
  ''' </summary>
  Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Set once from the constructor argument and used only at the end of the constructor, when it
    ''' is handed to the tab strip's custom key handlers.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Nothing here checks configuration for Nothing; it is passed on unchanged to
    ''' Tabs.UseCustomKeyHandlers, so any such check happens there.
    ''' </summary>
    Public Sub New(configuration As Configuration)

      _cfg = configuration

      ' The title and sub-title share white-on-panel styling with different sizes (14 and 12). The
      ' sub-title gets no caption here, so any text it shows is set by other code.
      HeaderPanelTitleLabel = New Label
      HeaderPanelTitleLabel.Font = StyleHelper.GetFont(14)
      HeaderPanelTitleLabel.ForeColor = Color.White
      HeaderPanelTitleLabel.Caption = "Client Invoice Summary"

      HeaderPanelSubTitleLabel = New Label
      HeaderPanelSubTitleLabel.Font = StyleHelper.GetFont(12)
      HeaderPanelSubTitleLabel.ForeColor = Color.Yellow

      HeaderPanelUserInfoLabel = New Label
      ' The caption is built once, when the constructor runs, in the form DisplayName - UserRole.
      ' A later change to the current user is not reflected unless other code resets it.
      HeaderPanelUserInfoLabel.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole
      ' With AutoSize off, the label keeps the size its layout gives it, and TopRight alignment
      ' pushes the text to that box's right edge instead of resizing the label to fit the text.
      HeaderPanelUserInfoLabel.AutoSize = False
      ' 8.25 is the standard Windows Forms default font size, so this line sits at normal body
      ' size under the larger title fonts.
      HeaderPanelUserInfoLabel.Font = StyleHelper.GetFont(8.25)
      HeaderPanelUserInfoLabel.ForeColor = Color.White
      HeaderPanelUserInfoLabel.TextAlignment = ContentAlignment.TopRight

      FilterPanelExpandedFilterLabel = New Label
      FilterPanelExpandedFilterLabel.Caption = "Filters"
      FilterPanelExpandedFilterLabel.Font = StyleHelper.GetFont(14)
      FilterPanelExpandedFilterLabel.ForeColor = Color.White

      ' Same caption, font and colour as the expanded label; only the vertical text orientation
      ' differs, so the word reads down the narrow strip shown while the panel is collapsed.
      FilterPanelCollapsedFilterLabel = New Label
      FilterPanelCollapsedFilterLabel.Caption = "Filters"
      FilterPanelCollapsedFilterLabel.Font = StyleHelper.GetFont(14)
      FilterPanelCollapsedFilterLabel.ForeColor = Color.White
      FilterPanelCollapsedFilterLabel.TextOrientation = Orientation.Vertical

      ' The collapse and expand buttons, like Filter and Clear below, are all 29 high, which keeps
      ' the panel's button row even whichever pair is visible.
      FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
      FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}

      ' The ampersand marks the next letter as the access key in the usual Windows Forms
      ' convention (F for Filter, l for Clear), so the two shortcuts do not clash.
      FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
      FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}

      ' Starts with no text and a bold-styled, yellow-toned colour so that filter validation
      ' messages set later stand out against the panel.
      Filter_ValidationLabel = New Label
      Filter_ValidationLabel.Caption = ""
      Filter_ValidationLabel.Font = StyleHelper.GetFont(8, True)
      Filter_ValidationLabel.ForeColor = Color.FromArgb(255, 247, 91)

      ' These three labels are built in code and excluded from the design permissions, unlike the
      ' filter captions below, which carry their own permission types.
      FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromDesign
      FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromDesign
      Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromDesign


      ' Each tab's Name is its identity for the tab strip; the "Main" passed when Tabs is built
      ' later must match this Name for that tab to be the starting one.
      MainTab = New Tab
      MainTab.Name = "Main"
      MainTab.Caption = "Client Invoice Summary"
      ' Both tabs are placed in the "Sales" security group, the same group string that most
      ' visible grid columns and the grid itself pass below.
      MainTab.ControlPermissions.SecurityGroup = "Sales"

      ClientInvoiceSummaryReportTab = New Tab
      ClientInvoiceSummaryReportTab.Name = "ClientInvoiceSummaryReport"
      ClientInvoiceSummaryReportTab.Caption = "Report"
      ClientInvoiceSummaryReportTab.ControlPermissions.SecurityGroup = "Sales"



      ' The client filter is a plain text box paired with a ">>" button, while the numeric
      ' ClientID property holds the id apart from whatever the box shows.
      ClientIDFilterSelector = New NonMaskedTextBox With {.Name = "ClientIDFilterSelector"}
      ClientIDFilterSelector.IsFilter = True
      ClientIDFilterSelector.Height = 23
      ' This filter and its label are the only filter inputs marked AddedToDesign; every other
      ' filter input and its caption is RemovedFromDesign.
      ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.AddedToDesign

      ClientIDFilterSelector_Label = New Label With {.ForeColor = Color.White, .Caption = "Client:"}
      ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.AddedToDesign

      ' No Height is set here, unlike the panel buttons; this button keeps whatever default size
      ' the control has.
      ClientIDFilterSelector_Button = New Button With {.Caption = ">>"}


      ' Each filter input follows the same pattern: a Name matching the property name, IsFilter
      ' set to True, Height 23, a permission type, and a separate white caption label.
      SaleByUIDFilterComboBox = New ComboBox With {.Name = "SaleByUIDFilterComboBox"}
      SaleByUIDFilterComboBox.IsFilter = True
      SaleByUIDFilterComboBox.Height = 23
      SaleByUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromDesign

      SaleByUIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Sale By:"}
      SaleByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromDesign

      ' The range of plus or minus 2,000,000,000 lies inside the Int32 limits of about plus or
      ' minus 2,147,483,647, so any accepted entry fits the Integer type parameter. "d0" shows
      ' plain digits with no padding or group separators, so 1234 shows as 1234.
      SalesOrderNoFilterTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "SalesOrderNoFilterTextBox",
                                                                        .FormatString = "d0",
                                                                        .MinValue = -2000000000,
                                                                        .MaxValue = 2000000000}
      SalesOrderNoFilterTextBox.IsFilter = True
      SalesOrderNoFilterTextBox.Height = 23
      SalesOrderNoFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromDesign

      ' The caption says "Invoice No" while the property is named after sales order numbers; the
      ' child grid column SalesOrderNoText is captioned the same way.
      SalesOrderNoFilterTextBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Invoice No:"}
      SalesOrderNoFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromDesign

      ' Both date bounds are written with 01 as day and month, so CDate gives the same date
      ' whether the current culture reads dates day-first or month-first. Input is formatted as
      ' day/month/year.
      StatementDateFromFilterDatePicker = New DatePicker With {.Name = "StatementDateFromFilterDatePicker",
                                                           .FormatString = "dd/MM/yyyy",
                                                           .MinValue = CDate("01/01/1900"),
                                                           .MaxValue = CDate("01/01/2050")}
      StatementDateFromFilterDatePicker.IsFilter = True
      StatementDateFromFilterDatePicker.Height = 23
      StatementDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromDesign

      StatementDateFromFilterDatePicker_Label = New Label With {.ForeColor = Color.White, .Caption = "Statement Date From:"}
      StatementDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromDesign

      ' Same bounds and format as the From picker. Nothing here enforces that From is on or before
      ' To.
      StatementDateToFilterDatePicker = New DatePicker With {.Name = "StatementDateToFilterDatePicker",
                                                           .FormatString = "dd/MM/yyyy",
                                                           .MinValue = CDate("01/01/1900"),
                                                           .MaxValue = CDate("01/01/2050")}
      StatementDateToFilterDatePicker.IsFilter = True
      StatementDateToFilterDatePicker.Height = 23
      StatementDateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromDesign

      StatementDateToFilterDatePicker_Label = New Label With {.ForeColor = Color.White, .Caption = "Statement Date To:"}
      StatementDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromDesign

      ' The two agency check boxes are separate inputs rather than one choice, so both may be
      ' ticked or both left clear; how each combination filters is decided by other code.
      IsWWAgencyFilterCheckBox = New CheckBox With {.Name = "IsWWAgencyFilterCheckBox"}
      IsWWAgencyFilterCheckBox.IsFilter = True
      IsWWAgencyFilterCheckBox.Height = 23
      IsWWAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromDesign

      IsWWAgencyFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "QUAVIRA Agencies?:"}
      IsWWAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromDesign

      IsNotWWAgencyFilterCheckBox = New CheckBox With {.Name = "IsNotWWAgencyFilterCheckBox"}
      IsNotWWAgencyFilterCheckBox.IsFilter = True
      IsNotWWAgencyFilterCheckBox.Height = 23
      IsNotWWAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromDesign

      IsNotWWAgencyFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Non QUAVIRA Agencies?:"}
      IsNotWWAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromDesign

      ' A third independent check box, which matches the IsNotSent check-box column on the parent
      ' rows.
      IsNotSentFilterCheckBox = New CheckBox With {.Name = "IsNotSentFilterCheckBox"}
      IsNotSentFilterCheckBox.IsFilter = True
      IsNotSentFilterCheckBox.Height = 23
      IsNotSentFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromDesign

      IsNotSentFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Show Not Sent Only?:"}
      IsNotSentFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.RemovedFromDesign


      ' These bookkeeping columns use literal names rather than data field constants, so their
      ' names are fixed by this code and not by the data layer. All of them pass Nothing for the
      ' group string.
      Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Textbox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Textbox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Textbox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Textbox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The only bookkeeping column with a number set after the caption slot (21) and pinned to
      ' the left; the rest are unpinned with Nothing there.
      Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Textbox, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Textbox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


      ' Parent key and flag columns take their names from the ClientInvoiceSummary field
      ' constants. ClientID and ClientInvoiceSummaryID are Hidden, so they travel with each row
      ' without being displayed.
      Grid_Columns.ClientID = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientInvoiceSummary.Fields.CLIENTID, ColumnType.Hidden, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ClientInvoiceSummaryID = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientInvoiceSummary.Fields.CLIENTINVOICESUMMARYID, ColumnType.Hidden, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The three flag columns are CheckBox typed with no caption and Nothing for the group
      ' string, matching the three check-box filters above by name.
      Grid_Columns.IsNotSent = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientInvoiceSummary.Fields.ISNOTSENT, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.IsNotWWAgency = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientInvoiceSummary.Fields.ISNOTWWAGENCY, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.IsWWAgency = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientInvoiceSummary.Fields.ISWWAGENCY, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Child columns take their names from the SalesOrder_ClientInvoiceSummaryList constants, so
      ' they must line up with that list's fields rather than the parent's. All of these key
      ' columns are Hidden except HasInvoiceSummary.
      Grid_Columns.Child.ClientID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryList.Fields.CLIENTID, ColumnType.Hidden, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.Child.ClientInvoiceSummaryID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryList.Fields.CLIENTINVOICESUMMARYID, ColumnType.Hidden, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.Child.HasInvoiceSummary = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryList.Fields.HASINVOICESUMMARY, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.Child.SaleByUID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryList.Fields.SALEBYUID, ColumnType.Hidden, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.Child.SalesOrderID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryList.Fields.SALESORDERID, ColumnType.Hidden, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.Child.SalesOrderNo = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryList.Fields.SALESORDERNO, ColumnType.Hidden, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.Child.TrafficLightID = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryList.Fields.TRAFFICLIGHTID, ColumnType.Hidden, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Standard, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Visible parent columns are AddedToDesign with the "Sales" group string. ClientName and
      ' AddedByUserDisplayName carry numbers in a later slot (100 and 30) and leave the slot after
      ' the caption as Nothing.
      Grid_Columns.ClientName = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientInvoiceSummary.Fields.CLIENTNAME, ColumnType.Textbox, "Client", Nothing, PinnedColumnPosition.None, PermissionType.AddedToDesign, False, False, False, False, 100, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.AddedByUserDisplayName = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientInvoiceSummary.Fields.ADDEDBYUSERDISPLAYNAME, ColumnType.Textbox, "Sale By", Nothing, PinnedColumnPosition.None, PermissionType.AddedToDesign, False, False, False, False, 30, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Uses the custom .NET date format twice, giving day, abbreviated month name, four-digit
      ' year and 24-hour time. For example, 5 March 2024 at 14:07 shows as 05 Mar 2024 14:07,
      ' centred.
      Grid_Columns.StatementDateTime = New GridColumn(QUAVIRA.Common.DAL.Silos.ClientInvoiceSummary.Fields.STATEMENTDATETIME, ColumnType.Textbox, "Statement Date", 140, PinnedColumnPosition.None, PermissionType.AddedToDesign, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)

      ' Child rows show the text form of the order number; the numeric SalesOrderNo stays hidden.
      Grid_Columns.Child.SalesOrderNoText = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryList.Fields.SALESORDERNOTEXT, ColumnType.Textbox, "Invoice No", Nothing, PinnedColumnPosition.None, PermissionType.AddedToDesign, False, False, False, False, 6, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Shows dates only, e.g. 05 Mar 2024, unlike the parent statement date, which adds the time.
      Grid_Columns.Child.InvoiceDate = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryList.Fields.INVOICEDATE, ColumnType.Textbox, "Invoice Date", 90, PinnedColumnPosition.None, PermissionType.AddedToDesign, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
      Grid_Columns.Child.SaleLocationName = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryList.Fields.SALELOCATIONNAME, ColumnType.Textbox, "Sale Depot", Nothing, PinnedColumnPosition.None, PermissionType.AddedToDesign, False, False, False, False, 50, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.Child.StockTypeName = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryList.Fields.STOCKTYPENAME, ColumnType.Textbox, "Stock Type", Nothing, PinnedColumnPosition.None, PermissionType.AddedToDesign, False, False, False, False, 20, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.Child.OrderStatusName = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryList.Fields.ORDERSTATUSNAME, ColumnType.Textbox, "Status", Nothing, PinnedColumnPosition.None, PermissionType.AddedToDesign, False, False, False, False, 25, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' "c2" is the .NET currency format with two decimals in the current culture, so 1234.5
      ' shows as 1,234.50 with that culture's symbol and separators.
      Grid_Columns.Child.TotalExcVAT = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryList.Fields.TOTALEXCVAT, ColumnType.Textbox, "Total Exc. VAT", 90, PinnedColumnPosition.None, PermissionType.AddedToDesign, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
      Grid_Columns.Child.ScheduledDispatchDate = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryList.Fields.SCHEDULEDDISPATCHDATE, ColumnType.Textbox, "Scheduled Dispatch", 90, PinnedColumnPosition.None, PermissionType.AddedToDesign, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
      ' The parent shows the user's display name as "Sale By", while child rows show initials
      ' under the same caption.
      Grid_Columns.Child.SaleByUserInitials = New GridColumn(QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryList.Fields.SALEBYUSERINITIALS, ColumnType.Textbox, "Sale By", Nothing, PinnedColumnPosition.None, PermissionType.AddedToDesign, False, False, False, False, 4, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Button columns use literal names, are pinned to the right and are RemovedFromDesign. This
      ' view-report button passes False in the first Boolean slot, where the Process and child
      ' edit buttons pass True.
      Grid_Columns.ViewClientInvoiceSummaryReportButton = New GridColumn("GRID_VIEWCLIENTINVOICESUMMARYREPORTBUTTON", ColumnType.ButtonColumn, ">>", 29, PinnedColumnPosition.Right, PermissionType.RemovedFromDesign, False, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' Wider (82) than the ">>" buttons (29) to fit its longer "Process >>" caption.
      Grid_Columns.EditClientInvoiceSummary_ProcessButton = New GridColumn("GRID_EDITCLIENTINVOICESUMMARY_PROCESSBUTTON", ColumnType.ButtonColumn, "Process >>", 82, PinnedColumnPosition.Right, PermissionType.RemovedFromDesign, True, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The only button column in Child, so it appears on child sales-order rows rather than on
      ' summary rows.
      Grid_Columns.Child.EditSalesOrderButton = New GridColumn("GRID_EDITSALESORDERBUTTON", ColumnType.ButtonColumn, ">>", 29, PinnedColumnPosition.Right, PermissionType.RemovedFromDesign, True, False, False, False, Nothing, Nothing, Nothing, "Sales", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)


      ' Built after every Grid_Columns property is assigned, so the shared properties already hold
      ' their column objects when this type is passed in. The arguments pair the parent's
      ' CLIENTINVOICESUMMARYID with the child list's CLIENTINVOICESUMMARYID, and name SALESORDERID
      ' from the child list, which is how parent summaries and child sales orders are related.
      Grid = New Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.ClientInvoiceSummary.Fields.CLIENTINVOICESUMMARYID,
                      PermissionType.RemovedFromDesign, False, True, False, True, False, False, "Sales", False,
                      QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryList.Fields.SALESORDERID,
                      QUAVIRA.Common.DAL.Silos.ClientInvoiceSummary.Fields.CLIENTINVOICESUMMARYID,
                      QUAVIRA.Common.DAL.Silos.SalesOrder_ClientInvoiceSummaryList.Fields.CLIENTINVOICESUMMARYID, False, False)

      ' The list order sets the tab order (Main, then Report), and "Main" must equal MainTab.Name
      ' for the intended tab to be the starting one.
      Tabs = New TabStrip(New List(Of Tab)({MainTab, ClientInvoiceSummaryReportTab}), "Main")
      ' This is the only place _cfg is used; the key handlers are set up after the tabs exist.
      Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

#Region " Header Panel Controls "

    ''' <summary>
    ''' These three properties are the ones exposed through IFields, so code holding only the
    ''' interface sees just these controls.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region " Filter Panel Controls "

    ''' <summary>
    ''' None of the filter panel properties are bound to IFields; callers need the concrete type to
    ''' reach them.
    ''' </summary>
    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button

    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    Public Property Filter_ValidationLabel As Label

#End Region


    ''' <summary>
    ''' The initialiser runs before the constructor body for each instance, and nothing in this
    ''' class changes the value afterwards.
    ''' </summary>
    Public Property AppScreenID As Int32? = 298

    Public Property Tabs As TabStrip
    Public Property MainTab As Tab
    Public Property ClientInvoiceSummaryReportTab As Tab
    ''' <summary>
    ''' Not assigned in this constructor, so it stays Nothing until other code creates the report
    ''' for the Report tab.
    ''' </summary>
    Public Property ClientInvoiceSummaryReport_TabReport As QUAVIRA.Common.Reports.ClientInvoiceSummary.Custom.Report

    Public Property ClientIDFilterSelector As NonMaskedTextBox
    ''' <summary>
    ''' Not set here; it starts as Nothing, separate from the text shown in ClientIDFilterSelector.
    ''' </summary>
    Public Property ClientID As Int32?
    Public Property ClientIDFilterSelector_Button As Button
    Public Property ClientIDFilterSelector_Label As Label

    Public Property SaleByUIDFilterComboBox As ComboBox
    Public Property SaleByUIDFilterComboBox_Label As Label


    Public Property SalesOrderNoFilterTextBox As MaskedNumericTextBox(Of Integer)
    Public Property SalesOrderNoFilterTextBox_Label As Label

    Public Property StatementDateFromFilterDatePicker As DatePicker
    Public Property StatementDateFromFilterDatePicker_Label As Label
    Public Property StatementDateToFilterDatePicker As DatePicker
    Public Property StatementDateToFilterDatePicker_Label As Label

    Public Property IsWWAgencyFilterCheckBox As CheckBox
    Public Property IsWWAgencyFilterCheckBox_Label As Label
    Public Property IsNotWWAgencyFilterCheckBox As CheckBox
    Public Property IsNotWWAgencyFilterCheckBox_Label As Label

    Public Property IsNotSentFilterCheckBox As CheckBox
    Public Property IsNotSentFilterCheckBox_Label As Label

    ''' <summary>
    ''' These two filter values have no controls; they start as False and Nothing and are set only
    ''' by other code.
    ''' </summary>
    Public Property HasInvoiceSummaryFilter As Boolean
    Public Property ClientInvoiceSummaryReport_ClientInvoiceSummaryIDFilter As Int32?


    ''' <summary>
    ''' Used only as a holder of shared column definitions; the structure itself is never
    ''' instantiated here, and its type is what the grid receives.
    ''' </summary>
    Friend Structure Grid_Columns

      ''' <summary>
      ''' Shared, so there is one set of column objects for the whole process, and the latest
      ''' constructed instance's assignments win.
      ''' </summary>
      Public Shared Property COLUMN_ISVALID As GridColumn
      Public Shared Property COLUMN_HASCHANGED As GridColumn
      Public Shared Property COLUMN_ISDELETED As GridColumn
      Public Shared Property COLUMN_ERRORFLAG As GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As GridColumn
      Public Shared Property COLUMN_ERRORTEXT As GridColumn

      ''' <summary>
      ''' Parent-level data columns, with the visible ones declared after the hidden keys and flags
      ''' and the row-level buttons last.
      ''' </summary>
      Public Shared Property ClientID As GridColumn
      Public Shared Property ClientInvoiceSummaryID As GridColumn
      Public Shared Property IsNotSent As GridColumn
      Public Shared Property IsNotWWAgency As GridColumn
      Public Shared Property IsWWAgency As GridColumn

      Public Shared Property ClientName As GridColumn
      Public Shared Property AddedByUserDisplayName As GridColumn
      Public Shared Property StatementDateTime As GridColumn

      Public Shared Property ViewClientInvoiceSummaryReportButton As GridColumn

      Public Shared Property EditClientInvoiceSummary_ProcessButton As GridColumn

      ''' <summary>
      ''' Nested so the child sales-order columns can reuse names such as ClientID and
      ''' ClientInvoiceSummaryID without clashing with the parent-level properties.
      ''' </summary>
      Public Structure Child

        Public Shared Property ClientID As GridColumn
        Public Shared Property ClientInvoiceSummaryID As GridColumn
        Public Shared Property HasInvoiceSummary As GridColumn
        Public Shared Property SaleByUID As GridColumn
        Public Shared Property SalesOrderID As GridColumn
        Public Shared Property SalesOrderNo As GridColumn
        Public Shared Property TrafficLightID As GridColumn

        Public Shared Property SalesOrderNoText As GridColumn
        Public Shared Property InvoiceDate As GridColumn
        Public Shared Property SaleLocationName As GridColumn
        Public Shared Property StockTypeName As GridColumn
        Public Shared Property OrderStatusName As GridColumn
        Public Shared Property TotalExcVAT As GridColumn
        Public Shared Property ScheduledDispatchDate As GridColumn
        Public Shared Property SaleByUserInitials As GridColumn


        Public Shared Property EditSalesOrderButton As GridColumn

      End Structure

    End Structure

    ''' <summary>
    ''' Assigned last in the constructor, so code reading it before construction finishes would find
    ''' Nothing.
    ''' </summary>
    Public Property Grid As Grid

  End Class

End Namespace
