' Builds every control of a contact log list screen in the constructor. This covers the header
' labels, the collapsible filter panel, eight filter inputs with their labels, two add-action
' buttons, the grid with its column definitions and a row drop-down menu, and a tab strip holding
' the single grid tab. Each control gets its caption, size and font, then a permission type or
' security group that decides how it is shown. Grid columns live in shared properties of the
' nested Grid_Columns structure, and the Grid is built from that structure's type after all of
' them are assigned. The configuration passed in is kept only to hand to the tab strip's key
' handling.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security

Imports QUAVIRA.Common.DAL.Silos
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace ContactLog.List

  ''' <summary>
  ''' Holds the screen's controls as public properties so other code can lay them out and wire them
  ''' up. Only the three header labels are exposed through IFields; every other property is
  ''' reachable only through this class.
  ''' </summary>
  Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Kept from the constructor and used only once, when the tab strip's custom key handlers are
    ''' set up at the end of construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ' Page screen id
    Public Property AppScreenID() As Integer? = 3945

    ''' <summary>
    ''' Order matters at the end of this constructor: the grid columns and the drop-down menu must
    ''' exist before the Grid and the dropdown column that reference them. Calling it again
    ''' reassigns the shared Grid_Columns properties for every instance.
    ''' </summary>
    Public Sub New(configuration As Configuration)
      ' assign the configuration
      _cfg = configuration

      ' Header panel fields
      Me.HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "All Log Items"}
      ' Created with no caption, so the subtitle starts blank until something assigns one.
      Me.HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
      ' The caption is read from WFSV.CurrentUser once, at construction, in the form "display name
      ' - role", so it does not change if the user changes later. AutoSize is off so the text
      ' keeps to the top-right corner of the label's fixed area instead of resizing it.
      Me.HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, _
                                                    .Font = StyleHelper.GetFont(8.25F), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

      ' Filter panel fields
      Me.FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White}
      ' Shares the "Filters" caption with the expanded label, but the text runs vertically so it
      ' can sit in the narrow strip left when the filter panel is collapsed.
      Me.FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters", .Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
      ' The "<<" and ">>" pair are separate buttons, one for each state of the filter panel.
      Me.FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}
      Me.FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}
      ' The ampersand in "&Filter" and "C&lear" follows the usual WinForms convention of marking
      ' the next letter as the keyboard access key.
      Me.FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
      Me.FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}
      ' Starts with an empty caption; the yellow colour sets validation messages apart from the
      ' white filter labels.
      Me.Filter_ValidationLabel = New Label With {.Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = Color.FromArgb(255, 247, 91)}

      ' Set permissions to visible
      DirectCast(Me.FilterPanelExpandedFilterLabel, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Visible
      ' The DirectCast to BaseControl reaches ControlPermissions; if the object were not a
      ' BaseControl the cast would throw InvalidCastException.
      DirectCast(Me.FilterPanelCollapsedFilterLabel, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Visible
      ' These three labels are set to Visible explicitly, like every other filter label below
      ' except the client and supplier ones.
      DirectCast(Me.Filter_ValidationLabel, BaseControl).ControlPermissions.DesignPermissionType = PermissionType.Visible

      ' Tab Definition
      Me.GridTab = New Tab With {.Name = "Grid", .Caption = "All Log Items"}
      ' Ties the tab to the "Contact Log" security group, the same group used by the add buttons
      ' and most grid columns.
      Me.GridTab.ControlPermissions.SecurityGroup = "Contact Log"

      ' Tab Buttons
      Me.AddContactLog_ClientButton = New Button() With {.Caption = "&Add Client Action", .Name = "AddContactLog_Client", .Height = 29}
      ' The ampersand in "&Add Client Action" and "Add Suppli&er Action" marks different letters,
      ' so the two buttons keep distinct access keys.
      Me.AddContactLog_ClientButton.IsDataAction = True
      Me.AddContactLog_ClientButton.ControlPermissions.SecurityGroup = "Contact Log"

      ' Tab Buttons
      Me.AddContactLog_SupplierButton = New Button() With {.Caption = "Add Suppli&er Action", .Name = "AddContactLog_Supplier", .Height = 29}
      Me.AddContactLog_SupplierButton.IsDataAction = True
      Me.AddContactLog_SupplierButton.ControlPermissions.SecurityGroup = "Contact Log"

      ' Tab Filters
      Me.AddedDateFromFilterDatePicker = New DatePicker() With {.Name = "AddedDateFromFilterDatePicker", .FormatString = "dd/MM/yyyy"}
      Me.AddedDateFromFilterDatePicker.IsRequired = True
      ' CDate parses using the current culture, but because day and month are both 01, the string
      ' means 1 January under either day-first or month-first order, so the limits do not shift
      ' with locale.
      Me.AddedDateFromFilterDatePicker.MinValue = CDate("01/01/1900")
      Me.AddedDateFromFilterDatePicker.MaxValue = CDate("01/01/2050")
      Me.AddedDateFromFilterDatePicker.IsFilter = True
      Me.AddedDateFromFilterDatePicker.Height = 23
      Me.AddedDateFromFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Visible
      ' The trailing asterisk in the caption matches IsRequired on the picker; the other filter
      ' labels have no asterisk and no IsRequired.
      Me.AddedDateFromFilterDatePicker_Label = New Label() With {.ForeColor = Color.White, .Caption = "Contact Date From: *"}
      Me.AddedDateFromFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

      Me.AddedDateToFilterDatePicker = New DatePicker() With {.Name = "AddedDateToFilterDatePicker", .FormatString = "dd/MM/yyyy"}
      Me.AddedDateToFilterDatePicker.IsRequired = True
      Me.AddedDateToFilterDatePicker.MinValue = CDate("01/01/1900")
      Me.AddedDateToFilterDatePicker.MaxValue = CDate("01/01/2050")
      Me.AddedDateToFilterDatePicker.IsFilter = True
      Me.AddedDateToFilterDatePicker.Height = 23
      Me.AddedDateToFilterDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Visible
      Me.AddedDateToFilterDatePicker_Label = New Label() With {.ForeColor = Color.White, .Caption = "Contact Date To: *"}
      Me.AddedDateToFilterDatePicker_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

      ' Despite its name, this text box is labelled "Subject Search" on screen.
      Me.DBSearchTextFilterTextBox = New NonMaskedTextBox() With {.Name = "DBSearchTextFilterTextBox"}
      Me.DBSearchTextFilterTextBox.IsFilter = True
      Me.DBSearchTextFilterTextBox.Height = 23
      Me.DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
      Me.DBSearchTextFilterTextBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Subject Search:"}
      Me.DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

      ' No items are added to this or the other filter combo boxes in this class; they are only
      ' named, flagged as filters, sized and made visible.
      Me.AddedByUIDFilterComboBox = New ComboBox With {.Name = "AddedByUIDFilterComboBox"}
      Me.AddedByUIDFilterComboBox.IsFilter = True
      Me.AddedByUIDFilterComboBox.Height = 23
      Me.AddedByUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
      Me.AddedByUIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Contact By:"}
      Me.AddedByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

      ' Filters on the client's account manager, a field carried by each row through the hidden
      ' AccountManagerUID column.
      Me.AccountManagerUIDFilterComboBox = New ComboBox With {.Name = "AccountManagerUIDFilterComboBox"}
      Me.AccountManagerUIDFilterComboBox.IsFilter = True
      Me.AccountManagerUIDFilterComboBox.Height = 23
      Me.AccountManagerUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
      Me.AccountManagerUIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Client Account Manager:"}
      Me.AccountManagerUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

      ' Client filtering pairs three parts: this text box, a ">>" button, and the separate
      ' nullable ClientID property. Unlike the other filters, the text box and its label get the
      ' Disable permission type rather than Visible.
      Me.ClientIDFilterSelector = New NonMaskedTextBox() With {.Name = "ClientIDFilterSelector"}
      Me.ClientIDFilterSelector.IsFilter = True
      Me.ClientIDFilterSelector.Height = 23
      Me.ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Disable
      Me.ClientIDFilterSelector_Label = New Label() With {.ForeColor = Color.White, .Caption = "Client:"}
      Me.ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Disable
      ' The selector button gets only a caption; no name, height or permission type is set on it
      ' here.
      Me.ClientIDFilterSelector_Button = New Button() With {.Caption = ">>"}

      ' Mirrors the client selector: a text box and label with the Disable permission type, a ">>"
      ' button, and the nullable SupplierID property.
      Me.SupplierIDFilterSelector = New NonMaskedTextBox() With {.Name = "SupplierIDFilterSelector"}
      Me.SupplierIDFilterSelector.IsFilter = True
      Me.SupplierIDFilterSelector.Height = 23
      Me.SupplierIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Disable
      Me.SupplierIDFilterSelector_Label = New Label() With {.ForeColor = Color.White, .Caption = "Supplier:"}
      Me.SupplierIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Disable
      Me.SupplierIDFilterSelector_Button = New Button() With {.Caption = ">>"}

      ' Filters rows by status; the matching hidden ContactLogStatusID column and visible
      ' ContactLogStatusName column are defined in the grid below.
      Me.ContactLogStatusIDFilterComboBox = New ComboBox With {.Name = "ContactLogStatusIDFilterComboBox"}
      Me.ContactLogStatusIDFilterComboBox.IsFilter = True
      Me.ContactLogStatusIDFilterComboBox.Height = 23
      Me.ContactLogStatusIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
      Me.ContactLogStatusIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Status:"}
      Me.ContactLogStatusIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

      ' Filters on the user the action is required by, matching the hidden ActionByUID column.
      Me.ActionByUIDFilterComboBox = New ComboBox With {.Name = "ActionByUIDFilterComboBox"}
      Me.ActionByUIDFilterComboBox.IsFilter = True
      Me.ActionByUIDFilterComboBox.Height = 23
      Me.ActionByUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
      Me.ActionByUIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Action Required By:"}
      Me.ActionByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

      ' Grid Columns
      Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.String, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.String, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The ID and flag columns take their names from constants in ContactLog_List.Fields instead
      ' of literals, so their keys follow those constants. All are Hide columns of a Hidden
      ' integer or boolean type.
      Grid_Columns.AccountManagerUID = New GridColumn(ContactLog_List.Fields.ACCOUNTMANAGERUID, ColumnType.HiddenInteger, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ActionByUID = New GridColumn(ContactLog_List.Fields.ACTIONBYUID, ColumnType.HiddenInteger, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.AddedByUID = New GridColumn(ContactLog_List.Fields.ADDEDBYUID, ColumnType.HiddenInteger, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ClientID = New GridColumn(ContactLog_List.Fields.CLIENTID, ColumnType.HiddenInteger, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' ContactLogID is also passed to the Grid constructor as its key field, so this hidden
      ' column carries each row's identity.
      Grid_Columns.ContactLogID = New GridColumn(ContactLog_List.Fields.CONTACTLOGID, ColumnType.HiddenInteger, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ContactLogStatusID = New GridColumn(ContactLog_List.Fields.CONTACTLOGSTATUSID, ColumnType.HiddenInteger, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' IsClient and IsSupplier are passed below as the last argument of the drop-down menu items,
      ' pairing each client item with IsClient and each supplier item with IsSupplier.
      Grid_Columns.IsClient = New GridColumn(ContactLog_List.Fields.ISCLIENT, ColumnType.HiddenBoolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.IsSupplier = New GridColumn(ContactLog_List.Fields.ISSUPPLIER, ColumnType.HiddenBoolean, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.SupplierID = New GridColumn(ContactLog_List.Fields.SUPPLIERID, ColumnType.HiddenInteger, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Carried as a hidden integer; no visible column in this grid shows it.
      Grid_Columns.TrafficLightID = New GridColumn(ContactLog_List.Fields.TRAFFICLIGHTID, ColumnType.HiddenInteger, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hide, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The first visible column uses PermissionType.Disable rather than Hide and belongs to the
      ' "Contact Log" group. Pinned left together with the separator after it, it stays in place
      ' while the other columns scroll.
      Grid_Columns.CompanyName = New GridColumn(ContactLog_List.Fields.COMPANYNAME, ColumnType.String, "Client / Supplier", Nothing, PinnedColumnPosition.Left, PermissionType.Disable, False, False, False, False, 100, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' A separator-type column pinned left right after CompanyName, with no caption and no
      ' security group.
      Grid_Columns.PostSeparator99318 = New GridColumn("PostSeparator99318", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.Disable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The visible text columns from here on share the same shape: a caption, Disable permission,
      ' the "Contact Log" group and left alignment. They differ only in the eleventh argument.
      Grid_Columns.ContactName = New GridColumn(ContactLog_List.Fields.CONTACTNAME, ColumnType.String, "Contact", Nothing, PinnedColumnPosition.None, PermissionType.Disable, False, False, False, False, 50, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.Subject = New GridColumn(ContactLog_List.Fields.SUBJECT, ColumnType.String, "Subject", Nothing, PinnedColumnPosition.None, PermissionType.Disable, False, False, False, False, 50, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ShortNotes = New GridColumn(ContactLog_List.Fields.SHORTNOTES, ColumnType.String, "Notes", Nothing, PinnedColumnPosition.None, PermissionType.Disable, False, False, False, False, 103, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Typed as String, yet it is given the pattern "ddd dd MMM yyyy" twice near the end of the
      ' argument list. The pattern reads short weekday name, two-digit day, short month name and
      ' four-digit year, with no time part.
      Grid_Columns.AddedDateTime = New GridColumn(ContactLog_List.Fields.ADDEDDATETIME, ColumnType.String, "Contact Date", 140, PinnedColumnPosition.None, PermissionType.Disable, False, False, False, False, Nothing, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "ddd dd MMM yyyy", "ddd dd MMM yyyy", Nothing)
      Grid_Columns.AddedByUserDisplayName = New GridColumn(ContactLog_List.Fields.ADDEDBYUSERDISPLAYNAME, ColumnType.String, "Contact By", Nothing, PinnedColumnPosition.None, PermissionType.Disable, False, False, False, False, 30, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ActionByUserDisplayName = New GridColumn(ContactLog_List.Fields.ACTIONBYUSERDISPLAYNAME, ColumnType.String, "Action By", Nothing, PinnedColumnPosition.None, PermissionType.Disable, False, False, False, False, 30, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Uses "dd MMM yyyy HH:mm" instead, which drops the weekday but adds a 24-hour time. So
      ' completion shows the time of day while contact date shows only the day.
      Grid_Columns.CompletedDateTime = New GridColumn(ContactLog_List.Fields.COMPLETEDDATETIME, ColumnType.String, "Completed Date", 140, PinnedColumnPosition.None, PermissionType.Disable, False, False, False, False, Nothing, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
      Grid_Columns.CompletedByUserDisplayName = New GridColumn(ContactLog_List.Fields.COMPLETEDBYUSERDISPLAYNAME, ColumnType.String, "Completed By", Nothing, PinnedColumnPosition.None, PermissionType.Disable, False, False, False, False, 30, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Status and Priority share the same eleventh argument, 15, the smallest among the visible
      ' columns.
      Grid_Columns.ContactLogStatusName = New GridColumn(ContactLog_List.Fields.CONTACTLOGSTATUSNAME, ColumnType.String, "Status", Nothing, PinnedColumnPosition.None, PermissionType.Disable, False, False, False, False, 15, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ActionPriorityName = New GridColumn(ContactLog_List.Fields.ACTIONPRIORITYNAME, ColumnType.String, "Priority", Nothing, PinnedColumnPosition.None, PermissionType.Disable, False, False, False, False, 15, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The menu must be complete before the dropdown column is created, because the list is
      ' passed into that column's constructor.
      Dim ddlMenu As New List(Of DropDownButtonMenuItem)
      ' Both "Contact Log >>" items share a caption; they are told apart by the IsClient and
      ' IsSupplier columns they carry. This first item is the only one with True as its sixth
      ' argument.
      ddlMenu.Add(New DropDownButtonMenuItem("GRID_EDITCONTACTLOG_CLIENTBUTTON", "Contact Log >>", Nothing, "GridDropdownButton", "Contact Log", True, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsClient))
      ' Every item names "GridDropdownButton" as its fourth argument, which is the name given to
      ' the dropdown column below.
      ddlMenu.Add(New DropDownButtonMenuItem("GRID_EDITCONTACTLOG_SUPPLIERBUTTON", "Contact Log >>", Nothing, "GridDropdownButton", "Contact Log", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsSupplier))
      ' The client and supplier items use their own security groups, "Clients" and "Suppliers",
      ' rather than "Contact Log".
      ddlMenu.Add(New DropDownButtonMenuItem("GRID_EDITCLIENTBUTTON", "Client >>", Nothing, "GridDropdownButton", "Clients", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsClient))
      ddlMenu.Add(New DropDownButtonMenuItem("GRID_EDITSUPPLIERBUTTON", "Supplier >>", Nothing, "GridDropdownButton", "Suppliers", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsSupplier))

      ' Pinned right and set to Visible under the "Universal Full Access" group, so it stays at
      ' the row's right edge. The menu list goes in as the twenty-second argument.
      Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, ddlMenu, Nothing, Nothing, Nothing)
      ' Built from the Grid_Columns type with ContactLogID as the key field, so it is created only
      ' after every column property above has been assigned. The "Contact Log" argument matches
      ' the group used by most columns.
      Me.Grid = New Grid("Grid", GetType(Grid_Columns), ContactLog_List.Fields.CONTACTLOGID, PermissionType.Visible, False, False, True, False, False, False, "Contact Log", False, Nothing, Nothing, Nothing, False, False)

      ' Tabs
      Me.Tabs = New TabStrip(New List(Of Tab)({Me.GridTab}), "Grid")
      ' The only use of the stored configuration, which is passed through to the tab strip's key
      ' handling.
      Me.Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' These three header labels are the only members that implement IFields.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Filter panel buttons and labels created in the constructor; the collapse and expand pairs
    ''' represent the panel's two states.
    ''' </summary>
    Public Property FilterPanelClearButton As Button
    Public Property FilterPanelFilterButton As Button
    Public Property FilterPanelExpandedFilterLabel As Label
    Public Property FilterPanelCollapsedFilterLabel As Label
    Public Property FilterPanelCollapseButton As Button
    Public Property FilterPanelExpandButton As Button
    ''' <summary>
    ''' Starts empty and is set Visible in the constructor.
    ''' </summary>
    Public Property Filter_ValidationLabel As Label

    ''' <summary>
    ''' Holds only GridTab, with "Grid" passed as the second constructor argument, the same name
    ''' given to the tab.
    ''' </summary>
    Public Property Tabs As TabStrip
    Public Property GridTab As Tab

    ''' <summary>
    ''' Both add buttons are marked IsDataAction and belong to the "Contact Log" group.
    ''' </summary>
    Public Property AddContactLog_ClientButton As Button
    Public Property AddContactLog_SupplierButton As Button

    ''' <summary>
    ''' Each filter control has a matching _Label property created alongside it in the constructor.
    ''' </summary>
    Public Property AddedDateFromFilterDatePicker As DatePicker
    Public Property AddedDateFromFilterDatePicker_Label As Label
    Public Property AddedDateToFilterDatePicker As DatePicker
    Public Property AddedDateToFilterDatePicker_Label As Label
    ''' <summary>
    ''' Labelled "Subject Search" on screen.
    ''' </summary>
    Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
    Public Property DBSearchTextFilterTextBox_Label As Label
    Public Property AddedByUIDFilterComboBox As ComboBox
    Public Property AddedByUIDFilterComboBox_Label As Label
    Public Property AccountManagerUIDFilterComboBox As ComboBox
    Public Property AccountManagerUIDFilterComboBox_Label As Label

    ''' <summary>
    ''' The selector text box and the nullable ClientID sit side by side. ClientID is Nothing by
    ''' default because nothing in this class assigns it.
    ''' </summary>
    Public Property ClientIDFilterSelector As NonMaskedTextBox
    Public Property ClientID As Integer?
    Public Property ClientIDFilterSelector_Button As Button
    Public Property ClientIDFilterSelector_Label As Label

    ''' <summary>
    ''' Same arrangement as the client selector; SupplierID stays Nothing unless assigned outside
    ''' this class.
    ''' </summary>
    Public Property SupplierIDFilterSelector As NonMaskedTextBox
    Public Property SupplierID As Integer?
    Public Property SupplierIDFilterSelector_Button As Button
    Public Property SupplierIDFilterSelector_Label As Label

    ''' <summary>
    ''' Status and action-by filters, created empty and Visible like the other combo boxes.
    ''' </summary>
    Public Property ContactLogStatusIDFilterComboBox As ComboBox
    Public Property ContactLogStatusIDFilterComboBox_Label As Label
    Public Property ActionByUIDFilterComboBox As ComboBox
    Public Property ActionByUIDFilterComboBox_Label As Label

    ''' <summary>
    ''' Keyed on ContactLogID and given its columns through the Grid_Columns type.
    ''' </summary>
    Public Property Grid As Grid

    ''' <summary>
    ''' Has only Shared properties, so the columns belong to the type rather than to any instance.
    ''' Constructing another Fields replaces them for all existing instances. The Grid receives the
    ''' structure only through GetType, and the property names here line up one-to-one with the
    ''' assignments in the constructor.
    ''' </summary>
    Friend Structure Grid_Columns
      Public Shared Property COLUMN_ISVALID As GridColumn
      Public Shared Property COLUMN_HASCHANGED As GridColumn
      Public Shared Property COLUMN_ISDELETED As GridColumn
      Public Shared Property COLUMN_ERRORFLAG As GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As GridColumn
      Public Shared Property COLUMN_ERRORTEXT As GridColumn
      Public Shared Property AccountManagerUID As GridColumn
      Public Shared Property ActionByUID As GridColumn
      Public Shared Property AddedByUID As GridColumn
      Public Shared Property ClientID As GridColumn
      Public Shared Property ContactLogID As GridColumn
      Public Shared Property ContactLogStatusID As GridColumn
      Public Shared Property IsClient As GridColumn
      Public Shared Property IsSupplier As GridColumn
      Public Shared Property SupplierID As GridColumn
      Public Shared Property TrafficLightID As GridColumn
      Public Shared Property CompanyName As GridColumn
      Public Shared Property PostSeparator99318 As GridColumn
      Public Shared Property ContactName As GridColumn
      Public Shared Property Subject As GridColumn
      Public Shared Property ShortNotes As GridColumn
      Public Shared Property AddedDateTime As GridColumn
      Public Shared Property AddedByUserDisplayName As GridColumn
      Public Shared Property ActionByUserDisplayName As GridColumn
      Public Shared Property CompletedDateTime As GridColumn
      Public Shared Property CompletedByUserDisplayName As GridColumn
      Public Shared Property ContactLogStatusName As GridColumn
      Public Shared Property ActionPriorityName As GridColumn
      ''' <summary>
      ''' Set last, after the drop-down menu list is built, since the column takes that list as an
      ''' argument.
      ''' </summary>
      Public Shared Property GridDropdownButton As GridColumn
    End Structure

  End Class
End Namespace
