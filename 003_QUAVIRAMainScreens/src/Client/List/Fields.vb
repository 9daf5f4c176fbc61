' Builds every control, filter input, grid column definition and the single tab that make up a
' client list screen, all in one constructor, and wires no events. The three header labels are
' exposed through IFields; the filter controls, buttons, grid and tab strip are plain public
' properties that other classes read. Column definitions go into Shared properties of the nested
' Grid_Columns structure. Only after all of them are set is the Grid created from that structure's
' type, followed by the tab strip that holds the grid tab. The stored configuration is used here
' only to give the tab strip its key handlers.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Tabs
Imports QUAVIRA.Common.DAL.Silos
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace Client.List

  ''' <summary>
  ''' Every control is a settable property, so each is Nothing until the constructor assigns it.
  ''' Only the three header labels satisfy IFields; the rest are reached by their concrete names.
  ''' </summary>
  Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    ' Properties that reference this object by many other sub-classes:
    ' > Page Header
    ' > Filter
    ' > TabStrip
    ' > TabPage

    Private ReadOnly _cfg As Configuration

    ' Page Header
    Public Property HeaderPanelTitleLabel() As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel() As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel() As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    ' Filter
    Public Property FilterPanelClearButton() As Button
    Public Property FilterPanelFilterButton() As Button
    Public Property FilterPanelExpandedFilterLabel() As Label
    Public Property FilterPanelCollapsedFilterLabel() As Label
    ''' <summary>
    ''' The filter panel has separate buttons and separate titles for its collapsed and expanded
    ''' states, and only the collapsed title is created with vertical text orientation.
    ''' </summary>
    Public Property FilterPanelCollapseButton() As Button
    Public Property FilterPanelExpandButton() As Button

    ' TabStrip
    Public Property Filter_ValidationLabel() As Label
    ''' <summary>
    ''' Initialised at declaration, so the value is already in place before the constructor body
    ''' runs. Being nullable, it can be cleared by a caller.
    ''' </summary>
    Public Property AppScreenID() As Integer? = 132
    ''' <summary>
    ''' Assigned last in the constructor, because it is built from a list that contains GridTab.
    ''' </summary>
    Public Property Tabs() As TabStrip

    ' TabPage
    Public Property GridTab() As Tab

    'Grid Button
    Public Property AddClientButton() As Button
    Public Property ExportReportButton() As Button

    'Grid Filters
    Public Property DBSearchTextFilterTextBox() As NonMaskedTextBox
    Public Property DBSearchTextFilterTextBox_Label() As Label

    Public Property ClientTypeIDFilterComboBox() As ComboBox
    Public Property ClientTypeIDFilterComboBox_Label() As Label

    Public Property AccountManagerUIDFilterComboBox() As ComboBox
    Public Property AccountManagerUIDFilterComboBox_Label() As Label

    Public Property FilterDirectDebitScheduleTypeIDFilterComboBox() As ComboBox
    Public Property FilterDirectDebitScheduleTypeIDFilterComboBox_Label() As Label

    ''' <summary>
    ''' Each check box filter has its own separate label property rather than a caption on the box,
    ''' following the same pattern as the text box and combo boxes.
    ''' </summary>
    Public Property IsWWAgencyFilterCheckBox() As CheckBox
    Public Property IsWWAgencyFilterCheckBox_Label() As Label

    Public Property IsNotWWAgencyFilterCheckBox() As CheckBox
    Public Property IsNotWWAgencyFilterCheckBox_Label() As Label

    Public Property IsWooCommerceFilterCheckBox() As CheckBox
    Public Property IsWooCommerceFilterCheckBox_Label() As Label

    Public Property IsNotWooCommerceFilterCheckBox() As CheckBox
    Public Property IsNotWooCommerceFilterCheckBox_Label() As Label

    Public Property IsActiveFilterCheckBox() As CheckBox
    Public Property IsActiveFilterCheckBox_Label() As Label

    ''' <summary>
    ''' Unlike the other filters, this is a plain Boolean with no control behind it. It starts as
    ''' False and changes only through code, and a hidden IsNotAnonymous grid column is declared
    ''' alongside it.
    ''' </summary>
    Public Property IsNotAnonymousFilter As Boolean

    'Grid
    Public Property Grid() As Grid

    ''' <summary>
    ''' Initialise the Screen Fields object and populate in default values which need to be ready
    ''' for the Filter load-time application of defaults.
    ''' </summary>
    Public Sub New(configuration As Configuration)
      ' Kept for the life of the object, although the constructor itself only passes it to the tab
      ' strip's key handler setup at the end.
      _cfg = configuration
      ' Header Panel
      HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Clients"}

      ' The subtitle gets no caption here, so it stays empty until another class assigns one.
      HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
      ' The caption joins the current user's display name and role with " - " once, at
      ' construction, so it does not follow later changes to the user. Settings.WFSV.CurrentUser
      ' must already be set, or reading its members throws.
      HeaderPanelUserInfoLabel = New Label() With {
              .Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole,
              .AutoSize = False,
              .Font = StyleHelper.GetFont(8.25F, False, False),
              .ForeColor = Color.White,
              .TextAlignment = ContentAlignment.TopRight
      }

      ' Filter
      FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
      ' Uses the same text and font as the expanded title but is drawn with vertical text
      ' orientation.
      FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
      ' All four filter panel buttons share a height of 29, the same height given to the two grid
      ' action buttons.
      FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
      FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
      ' The ampersands mark F in Filter and l in Clear, so these two buttons use different
      ' letters, and the grid buttons below use A and x.
      FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
      FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}

      ' Starts with an empty caption, so nothing shows until validation text is assigned. It is
      ' the only label in this file whose font is requested with the second GetFont flag set to
      ' True.
      Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}
      ' The titles and the validation label get a design permission of Always, while the grid tab
      ' and action buttons get a security group instead. The same split runs through the filter
      ' controls below.
      FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Always
      FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Always
      Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Always

      ' The tab's Name is the same string later passed as the TabStrip constructor's second
      ' argument, so the two must be changed together.
      GridTab = New Tab With {
        .Name = "Grid",
        .Caption = "Clients"
      }
      ' Every security group set in this constructor is Clients, except on the dropdown column and
      ' its menu items.
      GridTab.ControlPermissions.SecurityGroup = "Clients"

      ' Only this action button sets IsDataAction to True; the export button sets it to False, and
      ' both are in the Clients security group.
      AddClientButton = New Button() With {.Caption = "&Add Client", .Name = "AddClient", .Height = 29, .IsDataAction = True}
      AddClientButton.ControlPermissions.SecurityGroup = "Clients"
      ExportReportButton = New Button() With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
      ExportReportButton.ControlPermissions.SecurityGroup = "Clients"

      'Filters
      DBSearchTextFilterTextBox = New NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
      DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Always
      DBSearchTextFilterTextBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Search:"}
      DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Always

      ' The control's stem matches the hidden ClientTypeID column, just as the account manager and
      ' direct debit combo boxes match the AccountManagerUID and FilterDirectDebitScheduleTypeID
      ' columns.
      ClientTypeIDFilterComboBox = New ComboBox With {.Name = "ClientTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
      ClientTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Always
      ClientTypeIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Client Type:"}
      ClientTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Always

      AccountManagerUIDFilterComboBox = New ComboBox With {.Name = "AccountManagerUIDFilterComboBox", .IsFilter = True, .Height = 23}
      AccountManagerUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Always
      AccountManagerUIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Account Manager:"}
      AccountManagerUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Always

      ' The control name keeps the leading Filter in its stem, mirroring the
      ' FILTERDIRECTDEBITSCHEDULETYPEID field name, while the label caption leaves it out.
      FilterDirectDebitScheduleTypeIDFilterComboBox = New ComboBox With {.Name = "FilterDirectDebitScheduleTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
      FilterDirectDebitScheduleTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Always
      FilterDirectDebitScheduleTypeIDFilterComboBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Direct Debit Type:"}
      FilterDirectDebitScheduleTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Always

      ' The check boxes come in Is and IsNot pairs, one pair for agencies and one for web clients.
      ' Nothing here links the two boxes of a pair, so both can be ticked or both cleared, and a
      ' reader gets two independent values.
      IsWWAgencyFilterCheckBox = New CheckBox With {.Name = "IsWWAgencyFilterCheckBox", .IsFilter = True, .Height = 23}
      IsWWAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Always
      IsWWAgencyFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "QUAVIRA Agencies?:"}
      IsWWAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Always

      IsNotWWAgencyFilterCheckBox = New CheckBox With {.Name = "IsNotWWAgencyFilterCheckBox", .IsFilter = True, .Height = 23}
      IsNotWWAgencyFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Always
      IsNotWWAgencyFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Non QUAVIRA Agencies?:"}
      IsNotWWAgencyFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Always

      ' This stem matches the web-client column, which is declared visible with a two-line header.
      ' Every other filter-stem column is hidden, including the one for this box's IsNot partner.
      IsWooCommerceFilterCheckBox = New CheckBox With {.Name = "IsWooCommerceFilterCheckBox", .IsFilter = True, .Height = 23}
      IsWooCommerceFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Always
      IsWooCommerceFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Web Clients Only?:"}
      IsWooCommerceFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Always

      IsNotWooCommerceFilterCheckBox = New CheckBox With {.Name = "IsNotWooCommerceFilterCheckBox", .IsFilter = True, .Height = 23}
      IsNotWooCommerceFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Always
      IsNotWooCommerceFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Non Web Clients Only?:"}
      IsNotWooCommerceFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Always

      ' The only check box without an IsNot partner. Its matching IsActive column is hidden.
      IsActiveFilterCheckBox = New CheckBox With {.Name = "IsActiveFilterCheckBox", .IsFilter = True, .Height = 23}
      IsActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Always
      IsActiveFilterCheckBox_Label = New Label With {.ForeColor = Color.White, .Caption = "Active Only?:"}
      IsActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Always

      'Grid Columns
      Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The only bookkeeping column with a numeric fourth argument, 21, and the only column pinned
      ' to the left. Every other pinned column in this file is pinned right.
      Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The ID and flag columns are hidden like the bookkeeping ones but take their names from
      ' Client_List.Fields constants. The ID columns are numeric and the flag columns are check
      ' boxes.
      Grid_Columns.AccountManagerUID = New GridColumn(Client_List.Fields.ACCOUNTMANAGERUID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' CLIENTID is also the field passed to the Grid constructor, so this hidden column and the
      ' grid share one constant.
      Grid_Columns.ClientID = New GridColumn(Client_List.Fields.CLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ClientTypeID = New GridColumn(Client_List.Fields.CLIENTTYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.FilterDirectDebitScheduleTypeID = New GridColumn(Client_List.Fields.FILTERDIRECTDEBITSCHEDULETYPEID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.IsActive = New GridColumn(Client_List.Fields.ISACTIVE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.IsNotAnonymous = New GridColumn(Client_List.Fields.ISNOTANONYMOUS, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.IsNotWooCommerce = New GridColumn(Client_List.Fields.ISNOTWOOCOMMERCE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.IsNotWWAgency = New GridColumn(Client_List.Fields.ISNOTWWAGENCY, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.IsWWAgency = New GridColumn(Client_List.Fields.ISWWAGENCY, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Each visible text column carries a caption, the Clients security group and a number in the
      ' eleventh argument position. That number is 100 here, then 15, 30, 25, 50, 10, 50 and 103
      ' for the following visible text columns in order.
      Grid_Columns.ClientName = New GridColumn(Client_List.Fields.CLIENTNAME, ColumnType.Text, "Client", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 100, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ClientTypeName = New GridColumn(Client_List.Fields.CLIENTTYPENAME, ColumnType.Text, "Client Type", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 15, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.AccountManagerUserDisplayName = New GridColumn(Client_List.Fields.ACCOUNTMANAGERUSERDISPLAYNAME, ColumnType.Text, "Account Manager", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 30, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The vbCrLf splits the header caption over two lines. The default delivery method column
      ' and the three visible check box columns do the same.
      Grid_Columns.DirectDebitScheduleTypeName = New GridColumn(Client_List.Fields.DIRECTDEBITSCHEDULETYPENAME, ColumnType.Text, "Direct Debit" & vbCrLf & "Type", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 25, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The three key contact columns are hidden, even though they sit between visible columns in
      ' declaration order.
      Grid_Columns.KeyContactFirstName = New GridColumn(Client_List.Fields.KEYCONTACTFIRSTNAME, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.KeyContactLastName = New GridColumn(Client_List.Fields.KEYCONTACTLASTNAME, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.KeyContactEmail = New GridColumn(Client_List.Fields.KEYCONTACTEMAIL, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.MainDeliveryTown = New GridColumn(Client_List.Fields.MAINDELIVERYTOWN, ColumnType.Text, "Town", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 50, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.MainDeliveryPostcode = New GridColumn(Client_List.Fields.MAINDELIVERYPOSTCODE, ColumnType.Text, "Postcode", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 10, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.DefaultDeliveryMethodName = New GridColumn(Client_List.Fields.DEFAULTDELIVERYMETHODNAME, ColumnType.Text, "Default" & vbCrLf & "Delivery Method", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 50, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Visible check box columns put 60 in the fourth argument instead of a number in the
      ' eleventh. They are the only columns aligned MiddleCenter.
      Grid_Columns.IsSentStatements = New GridColumn(Client_List.Fields.ISSENTSTATEMENTS, ColumnType.CheckBox, "Send" & vbCrLf & "Statements?", 60, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.IsWooCommerce = New GridColumn(Client_List.Fields.ISWOOCOMMERCE, ColumnType.CheckBox, "Web" & vbCrLf & "Client?", 60, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.IsWooCommerceGuest = New GridColumn(Client_List.Fields.ISWOOCOMMERCEGUEST, ColumnType.CheckBox, "Ordered as" & vbCrLf & "Web Guest?", 60, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      Grid_Columns.ShortNotes = New GridColumn(Client_List.Fields.SHORTNOTES, ColumnType.Text, "Short Notes", Nothing, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, 103, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Named by a literal rather than a field constant, this column is pinned right with
      ' permission Always. It is the only column in the file whose seventh argument is True.
      Grid_Columns.EditClientButton = New GridColumn("GRID_EDITCLIENTBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Always, True, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Each menu item names GridDropdownButton as its parent, matching this column's name, so
      ' renaming the column means renaming it in both items. The items use the Sales security
      ' group, while the column itself uses Universal Full Access.
      Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.Always, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing,
        New System.Collections.Generic.List(Of DropDownButtonMenuItem) From {
          New DropDownButtonMenuItem("GRID_VIEWSALESORDERBUTTON", "Sales Orders >>", Nothing, "GridDropdownButton", "Sales", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing),
          New DropDownButtonMenuItem("GRID_VIEWSALESORDERLINE_SALESANALYSISBUTTON", "Sales Analysis >>", Nothing, "GridDropdownButton", "Sales", False, False, DropDownButtonMenuItemType.Standard, Nothing, Nothing)
        }, Nothing, Nothing, Nothing)

      'Grid
      Grid = New Grid("Grid", GetType(Grid_Columns), Client_List.Fields.CLIENTID, PermissionType.Always, False, False, False, False, True, False, "Clients", False, Nothing, Nothing, Nothing, False, False)

      ' The strip holds only GridTab, and its second argument repeats that tab's Name.
      Tabs = New TabStrip(New System.Collections.Generic.List(Of Tab)({GridTab}), "Grid")
      ' Called on the strip, so it must come after the strip is created; this is the constructor's
      ' only use of the stored configuration.
      Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' The column definitions are Shared properties, so there is one set per process rather than
    ''' per screen. Each new Fields instance replaces all of them, and the Grid is handed only
    ''' GetType(Grid_Columns), never an instance.
    ''' </summary>
    Friend Structure Grid_Columns

      ''' <summary>
      ''' Declared in the same order the constructor assigns them: bookkeeping columns first, then
      ''' hidden ID and flag columns, then data columns, then the two pinned buttons.
      ''' </summary>
      Public Shared Property COLUMN_ISVALID() As GridColumn
      Public Shared Property COLUMN_HASCHANGED() As GridColumn
      Public Shared Property COLUMN_ISDELETED() As GridColumn
      Public Shared Property COLUMN_ERRORFLAG() As GridColumn
      Public Shared Property COLUMN_ERRORBUTTON() As GridColumn
      Public Shared Property COLUMN_ERRORTEXT() As GridColumn
      Public Shared Property AccountManagerUID() As GridColumn
      Public Shared Property ClientID() As GridColumn
      Public Shared Property ClientTypeID() As GridColumn
      Public Shared Property FilterDirectDebitScheduleTypeID() As GridColumn
      Public Shared Property IsActive() As GridColumn
      Public Shared Property IsNotAnonymous() As GridColumn
      Public Shared Property IsNotWooCommerce() As GridColumn
      Public Shared Property IsNotWWAgency() As GridColumn
      Public Shared Property IsWWAgency() As GridColumn

      ''' <summary>
      ''' These are the data columns, hidden and visible. Any property added here needs an
      ''' assignment in the constructor, because a Shared property that is never set stays Nothing.
      ''' </summary>
      Public Shared Property ClientName() As GridColumn
      Public Shared Property ClientTypeName() As GridColumn
      Public Shared Property AccountManagerUserDisplayName() As GridColumn
      Public Shared Property DirectDebitScheduleTypeName() As GridColumn
      Public Shared Property KeyContactFirstName() As GridColumn
      Public Shared Property KeyContactLastName() As GridColumn
      Public Shared Property KeyContactEmail() As GridColumn

      Public Shared Property MainDeliveryTown() As GridColumn
      Public Shared Property MainDeliveryPostcode() As GridColumn
      Public Shared Property DefaultDeliveryMethodName() As GridColumn
      Public Shared Property IsSentStatements() As GridColumn
      Public Shared Property IsWooCommerce() As GridColumn
      Public Shared Property IsWooCommerceGuest() As GridColumn
      Public Shared Property ShortNotes() As GridColumn

      ''' <summary>
      ''' The two button columns, both pinned right with permission Always. Their literal names are
      ''' not taken from Client_List.Fields.
      ''' </summary>
      Public Shared Property EditClientButton() As GridColumn
      Public Shared Property GridDropdownButton() As GridColumn

    End Structure

  End Class
End Namespace
