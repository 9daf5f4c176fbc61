' Builds the controls for the Actions list screen: header labels, filter panel buttons and labels,
' the filter inputs with their captions, two add-action buttons, one grid tab, the grid columns
' and the grid itself. The constructor creates everything in one pass and ends with the TabStrip,
' which is the last piece that needs the stored configuration. The column objects live in the
' shared properties of Grid_Columns rather than in this instance. Every construction therefore
' overwrites the columns that earlier instances see. The dropdown column reads two of those
' columns while it is being built, so their assignment order matters.
Imports CloudStreet.WinForms
Imports QUAVIRA.Common
Imports QUAVIRA.Common.DAL
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace Action.List
Partial Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Set first thing in the constructor and read only at its very end by
    ''' Tabs.UseCustomKeyHandlers. Moving that call above the assignment would pass Nothing.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region " Header / Expand Panel Fields "

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region " Button Panel Fields "

    Public Property FilterPanelClearButton As Button

    Public Property FilterPanelFilterButton As Button

    Public Property FilterPanelExpandedFilterLabel As Label

    Public Property FilterPanelCollapsedFilterLabel As Label

#End Region

#Region " Filter Panel Fields "

    Public Property FilterPanelCollapseButton As Button

    Public Property FilterPanelExpandButton As Button

#End Region

#Region " Validation Fields "

    Public Property Filter_ValidationLabel As Label

#End Region

#Region " Screen / Field Object Fields "

    ''' <summary>
    ''' Starts at a fixed screen number but is nullable and writable, so callers can replace or
    ''' clear it after construction.
    ''' </summary>
    Public Property AppScreenID As Integer? = 286

    Public Property Tabs As TabStrip

#End Region

#Region " Screen Controls "

    Public Property GridTab As Tab

    Public Property AddContactLog_ClientButton As Button

    Public Property AddContactLog_SupplierButton As Button

    Public Property ActionFilterIDFilterComboBox As ComboBox

    Public Property ActionFilterIDFilterComboBox_Label As Label

    Public Property DBSearchTextFilterTextBox As NonMaskedTextBox

    Public Property DBSearchTextFilterTextBox_Label As Label

    Public Property ActionByUIDFilterComboBox As ComboBox

    Public Property ActionByUIDFilterComboBox_Label As Label

    Public Property AccountManagerUIDFilterComboBox As ComboBox

    Public Property AccountManagerUIDFilterComboBox_Label As Label

    Public Property ClientIDFilterSelector As NonMaskedTextBox

    ''' <summary>
    ''' Has no initializer, so it starts as Nothing. ClientIDFilterSelector holds only the text, and
    ''' this property is the separate place the code keeps a client number.
    ''' </summary>
    Public Property ClientID As Integer?

    Public Property ClientIDFilterSelector_Button As Button

    Public Property ClientIDFilterSelector_Label As Label

    Public Property SupplierIDFilterSelector As NonMaskedTextBox

    ''' <summary>
    ''' Starts as Nothing, like ClientID. It is kept apart from the disabled
    ''' SupplierIDFilterSelector text box, which carries only text.
    ''' </summary>
    Public Property SupplierID As Integer?

    Public Property SupplierIDFilterSelector_Button As Button

    Public Property SupplierIDFilterSelector_Label As Label

#End Region

    ''' <summary>
    ''' Everything is created in one pass. The shared Grid_Columns members are reassigned each time,
    ''' so the latest Fields instance decides the columns that all instances see.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        _cfg = configuration

#Region " Header / Expand Panel Fields "

        HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Drawing.Color.White,
            .Caption = "Actions"
        }

        HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12),
            .ForeColor = Drawing.Color.Yellow
        }

        ' The caption is joined once here from the current user's DisplayName and UserRole with "
        ' - " between them. For a display name X and role Y it reads "X - Y". It is a plain
        ' string, so it does not follow a later change of user unless it is reset.
        HeaderPanelUserInfoLabel = New Label With {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = StyleHelper.GetFont(8.25),
            .ForeColor = Drawing.Color.White,
            .TextAlignment = Drawing.ContentAlignment.TopRight
        }

#End Region

#Region " Filter Panel Fields "

        FilterPanelExpandedFilterLabel = New Label With {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Drawing.Color.White
        }

        ' Same caption and style as the expanded label, but with vertical text, so it can stand in
        ' the narrow strip left when the filter panel is collapsed.
        FilterPanelCollapsedFilterLabel = New Label With {
            .Caption = "Filters",
            .Font = StyleHelper.GetFont(14),
            .ForeColor = Drawing.Color.White,
            .TextOrientation = Orientation.Vertical
        }

        FilterPanelCollapseButton = New Button With {
            .Caption = "<<",
        .Height = 29
        }

        FilterPanelExpandButton = New Button With {
            .Caption = ">>",
        .Height = 29
        }

        FilterPanelFilterButton = New Button With {
            .Caption = "&Filter",
        .Height = 29
        }

        FilterPanelClearButton = New Button With {
            .Caption = "C&lear",
        .Height = 29
        }

        ' Starts with an empty caption, so it shows nothing until validation text is put into it.
        ' The three-argument FromArgb takes red 255, green 247 and blue 91 at full opacity, a pale
        ' yellow set apart from the white captions.
        Filter_ValidationLabel = New Label With {
            .Caption = "",
            .Font = StyleHelper.GetFont(8, True),
            .ForeColor = Drawing.Color.FromArgb(255, 247, 91)
        }

        ' These three panel labels get an Enabled design permission. The header labels and the
        ' four panel buttons above are left at whatever the Label and Button types default to.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Enabled

#End Region

#Region " Tabs "

        GridTab = New Tab With {
            .Name = "Grid",
            .Caption = "Actions"
        }

        ' Uses the same "Contact Log" group string as the two add buttons, the visible data
        ' columns and the grid, so all of them are gated under one group name.
        GridTab.ControlPermissions.SecurityGroup = "Contact Log"
#End Region

#Region " BUTTONS: Filter area fields"

        ' IsDataAction is set on this button and its supplier twin but not on the filter, clear or
        ' expand buttons. That flag is the only thing that sets them apart in how they are built.
        AddContactLog_ClientButton = New Button With {
            .Caption = "A&dd Client Action",
            .Name = "AddContactLog_Client",
        .Height = 29,
            .IsDataAction = True
            }

        AddContactLog_ClientButton.ControlPermissions.SecurityGroup = "Contact Log"

        AddContactLog_SupplierButton = New Button With {
            .Caption = "Add Supplie&r Action",
            .Name = "AddContactLog_Supplier",
        .Height = 29,
            .IsDataAction = True
            }

        AddContactLog_SupplierButton.ControlPermissions.SecurityGroup = "Contact Log"

#End Region

#Region " FILTER COMBOBOXES "

        ' This is the only filter input marked IsRequired. Its label carries a trailing "*" to
        ' match, while the other filter captions have none.
        ActionFilterIDFilterComboBox = New ComboBox With {
            .Name = "ActionFilterIDFilterComboBox",
            .IsRequired = True,
            .IsFilter = True,
        .Height = 23
            }

        ActionFilterIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

        ActionFilterIDFilterComboBox_Label = New Label With {
            .ForeColor = Drawing.Color.White,
            .Caption = "Show Actions: *"
            }

        ActionFilterIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

#End Region

#Region " FILTER TEXTBOXES "

        ' A free-text filter. It is not required, so it can be left empty, unlike the action
        ' filter combo.
        DBSearchTextFilterTextBox = New NonMaskedTextBox With {
            .Name = "DBSearchTextFilterTextBox",
            .IsFilter = True,
        .Height = 23
            }

        DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

        DBSearchTextFilterTextBox_Label = New Label With {
            .ForeColor = Drawing.Color.White,
            .Caption = "Subject Search:"
            }

        DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

#End Region

#Region " FILTER COMBOBOXES: Action By UID Filter"


        ActionByUIDFilterComboBox = New ComboBox With {
            .Name = "ActionByUIDFilterComboBox",
            .IsFilter = True,
        .Height = 23
            }

        ActionByUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

        ActionByUIDFilterComboBox_Label = New Label With {
            .ForeColor = Drawing.Color.White,
            .Caption = "Action By:"
            }

        ActionByUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

#End Region

#Region " FILTER COMBOBOXES: Account Manager UID Filter"

        AccountManagerUIDFilterComboBox = New ComboBox With {
            .Name = "AccountManagerUIDFilterComboBox",
            .IsFilter = True,
        .Height = 23
            }

        AccountManagerUIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled

        AccountManagerUIDFilterComboBox_Label = New Label With {
            .ForeColor = Drawing.Color.White,
            .Caption = "Client Account Manager:"
            }

        AccountManagerUIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

#End Region

#Region " FILTER COMBOBOXES: Client Filter"

        ' Gets a Disabled design permission, unlike the Enabled combos and search box, so the text
        ' box is not meant for typing. Its ">>" button below gets no permission setting of its
        ' own.
        ClientIDFilterSelector = New NonMaskedTextBox With {
            .Name = "ClientIDFilterSelector",
            .IsFilter = True,
        .Height = 23
            }

        ClientIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Disabled

        ClientIDFilterSelector_Label = New Label With {
            .ForeColor = Drawing.Color.White,
            .Caption = "Client:"
            }

        ClientIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Disabled

        ClientIDFilterSelector_Button = New Button With {
            .Caption = ">>"
    }

#End Region

#Region " FILTER COMBOBOXES: Supplier Filter"

        ' Built the same way as the client selector: a Disabled text box and label, a ">>" button
        ' with no permission set, and a separate SupplierID property for the number.
        SupplierIDFilterSelector = New NonMaskedTextBox With {
            .Name = "SupplierIDFilterSelector",
            .IsFilter = True,
        .Height = 23
            }

        SupplierIDFilterSelector.ControlPermissions.DesignPermissionType = PermissionType.Disabled

        SupplierIDFilterSelector_Label = New Label With {
            .ForeColor = Drawing.Color.White,
            .Caption = "Supplier:"
            }

        SupplierIDFilterSelector_Label.ControlPermissions.DesignPermissionType = PermissionType.Disabled

        SupplierIDFilterSelector_Button = New Button With {
            .Caption = ">>"
    }

#End Region

#Region " GRID COLUMNS "

        ' The six COLUMN_* bookkeeping columns use literal names and Hidden permission. Only
        ' COLUMN_ERRORBUTTON differs, being pinned left and given the value 21 where the others
        ' pass Nothing.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' These ID and flag columns take their names from the Silos.ContactLog_ActionList.Fields
        ' constants and are all Hidden. They exist for filtering, keys and the dropdown's
        ' conditions rather than for display.
        Grid_Columns.AccountManagerUID = New GridColumn(Silos.ContactLog_ActionList.Fields.ACCOUNTMANAGERUID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ActionByUID = New GridColumn(Silos.ContactLog_ActionList.Fields.ACTIONBYUID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ActionFilterID = New GridColumn(Silos.ContactLog_ActionList.Fields.ACTIONFILTERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ClientID = New GridColumn(Silos.ContactLog_ActionList.Fields.CLIENTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ContactLogID = New GridColumn(Silos.ContactLog_ActionList.Fields.CONTACTLOGID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' IsClient and IsSupplier are the only CheckBox columns. They must be assigned before
        ' GridDropdownButton, because the menu items below read these shared properties when they
        ' are created; reordering would hand those items Nothing.
        Grid_Columns.IsClient = New GridColumn(Silos.ContactLog_ActionList.Fields.ISCLIENT, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsSupplier = New GridColumn(Silos.ContactLog_ActionList.Fields.ISSUPPLIER, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SupplierID = New GridColumn(Silos.ContactLog_ActionList.Fields.SUPPLIERID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New GridColumn(Silos.ContactLog_ActionList.Fields.TRAFFICLIGHTID, ColumnType.Numeric, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The visible data columns use Disabled permission plus a display string and the "Contact
        ' Log" group. This first one, like the separator after it, is pinned left, so the two stay
        ' fixed while the rest scroll.
        Grid_Columns.CompanyName = New GridColumn(Silos.ContactLog_ActionList.Fields.COMPANYNAME, ColumnType.Text, "Client / Supplier", Nothing, PinnedColumnPosition.Left, PermissionType.Disabled, False, False, False, False, 100, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PostSeparator8033 = New GridColumn("PostSeparator8033", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ContactName = New GridColumn(Silos.ContactLog_ActionList.Fields.CONTACTNAME, ColumnType.Text, "Contact", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 50, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.Subject = New GridColumn(Silos.ContactLog_ActionList.Fields.SUBJECT, ColumnType.Text, "Subject", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 50, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ShortNotes = New GridColumn(Silos.ContactLog_ActionList.Fields.SHORTNOTES, ColumnType.Text, "Notes", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 103, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Declared as ColumnType.Text yet given the format string "dd MMM yyyy" twice and centred
        ' alignment. The same pattern appears on AddedDateTime, which adds a leading weekday
        ' ("ddd").
        Grid_Columns.ActionDate = New GridColumn(Silos.ContactLog_ActionList.Fields.ACTIONDATE, ColumnType.Text, "Action Due", 90, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        Grid_Columns.ActionByUserInitials = New GridColumn(Silos.ContactLog_ActionList.Fields.ACTIONBYUSERINITIALS, ColumnType.Text, "Action By", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 4, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.ActionPriorityName = New GridColumn(Silos.ContactLog_ActionList.Fields.ACTIONPRIORITYNAME, ColumnType.Text, "Priority", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 15, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AddedByUserDisplayName = New GridColumn(Silos.ContactLog_ActionList.Fields.ADDEDBYUSERDISPLAYNAME, ColumnType.Text, "Contact By", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 30, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.AddedDateTime = New GridColumn(Silos.ContactLog_ActionList.Fields.ADDEDDATETIME, ColumnType.Text, "Contact Date", 140, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, Nothing, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "ddd dd MMM yyyy", "ddd dd MMM yyyy", Nothing)
        Grid_Columns.ContactLogStatusName = New GridColumn(Silos.ContactLog_ActionList.Fields.CONTACTLOGSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.None, PermissionType.Disabled, False, False, False, False, 15, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The only column with Enabled permission and the only one pinned right. It uses the
        ' "Universal Full Access" group rather than "Contact Log", and it carries four menu items.
        Grid_Columns.GridDropdownButton = New GridColumn("GridDropdownButton", ColumnType.DropDownButton, "View Related >>", 100, PinnedColumnPosition.Right, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Universal Full Access", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing,
            New List(Of DropDownButtonMenuItem) From {
                New DropDownButtonMenuItem("GRID_EDITCONTACTLOG_CLIENTBUTTON", "Contact Log >>", Nothing, "GridDropdownButton", "Contact Log", True, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsClient),
                New DropDownButtonMenuItem("GRID_EDITCONTACTLOG_SUPPLIERBUTTON", "Contact Log >>", Nothing, "GridDropdownButton", "Contact Log", True, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsSupplier),
                New DropDownButtonMenuItem("GRID_EDITCLIENTBUTTON", "Client >>", Nothing, "GridDropdownButton", "Clients", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsClient),
                New DropDownButtonMenuItem("GRID_EDITSUPPLIERBUTTON", "Supplier >>", Nothing, "GridDropdownButton", "Suppliers", False, False, DropDownButtonMenuItemType.Standard, Nothing, Grid_Columns.IsSupplier)
            }, Nothing, Nothing, Nothing)

#End Region

#Region " GRID "

        ' Built only after every Grid_Columns property has been assigned, so the structure type it
        ' receives has no column left as Nothing. CONTACTLOGID, passed as the third argument, is
        ' the same field as the hidden ContactLogID column.
        Grid = New Grid("Grid", GetType(Grid_Columns), Silos.ContactLog_ActionList.Fields.CONTACTLOGID, PermissionType.Enabled, False, False, True, False, False, False, "Contact Log", False, Nothing, Nothing, Nothing, False, False)

#End Region

        ' GridTab is the only tab, and the "Grid" argument matches the Name given to GridTab
        ' above.
        Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
        ' Reads _cfg, which is why the field has to be assigned at the top of the constructor
        ' before this runs.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

End Class

End Namespace
