' Builds, in its constructor, every control and column definition for a user-list screen: header
' labels, a collapsible filter panel, one grid tab with add and export buttons, three filter
' inputs, and the column layout of a users grid. The constructor first assigns controls to public
' properties. It then fills the shared properties of Grid_Columns, creates the Grid from that
' structure's type, and finally wraps GridTab in a TabStrip wired to the injected Configuration.
' Because the column properties are Shared, they are state common to all instances, and each new
' Fields overwrites them. Nothing here loads data or handles events; the properties only hold
' configured control objects for other code to read.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition
Imports QUAVIRA.Common.DAL.Silos

Namespace DBUser.List
''' <summary>
''' Controls are exposed as plain auto-properties, so callers can read or replace any of them after
''' construction, and nothing re-applies the constructor's settings to a replacement.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Stored from the constructor argument and used only by Tabs.UseCustomKeyHandlers at the end
    ''' of the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Runs in a fixed order: header and filter-panel controls, then tab and tab-header controls,
    ''' then grid columns, then Grid, then Tabs. Three steps depend on earlier ones:
    ''' ResetPasswordButton reads CanHaveAdminPasswordReset, Grid is created after all columns are
    ''' set, and Tabs needs both GridTab and _cfg.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
 
        Me.AppScreenID = 386
        _cfg = configuration
        
        ' The title gets fixed text, while the subtitle gets only a font and a yellow colour here,
        ' with no caption.
        HeaderPanelTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Users"}
        HeaderPanelSubTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' The caption is built once by joining display name and role with " - ". For example,
        ' display name "A. User" and role "Admin" give "A. User - Admin". Being a string computed
        ' at construction, it does not follow a later change of current user unless the caption is
        ' reset.
        HeaderPanelUserInfoLabel = New Labels.Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                                                            .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
  
        ' Two labels carry the same "Filters" caption, one horizontal for the expanded panel and
        ' one vertical for the collapsed strip, so each panel state has its own label rather than
        ' re-orienting a single one.
        FilterPanelExpandedFilterLabel = New Labels.Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
        FilterPanelCollapsedFilterLabel = New Labels.Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        ' The "<<" and ">>" buttons are a pair alongside the two labels. All four filter-panel
        ' buttons use the 29 height that every Buttons.Button in this class shares.
        FilterPanelCollapseButton = New Buttons.Button() With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Buttons.Button() With {.Caption = ">>", .Height = 29}
        FilterPanelFilterButton = New Buttons.Button() With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Buttons.Button() With {.Caption = "C&lear", .Height = 29}
        ' The caption starts empty, and font and colour are fixed here, so only the text needs
        ' setting later.
        Filter_ValidationLabel = New Labels.Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}
  
        ' The filter-panel labels and the validation label get a Visible design permission, while
        ' the four filter-panel buttons get no permission setting in this constructor.
        FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Visible
        FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.Visible
        Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.Visible
        
        ' The grid tab and both tab buttons are placed in the "Admin" security group. The filter
        ' controls below get no security group, only a Visible design permission.
        GridTab = New Tab() With {.Name = "Grid", .Caption = "Users"}
        GridTab.ControlPermissions.SecurityGroup = "Admin"
        ' IsDataAction is True for Add and False for Export. Apart from caption and name, it is
        ' the only setting that differs between these two buttons.
        AddDBUserButton = New Buttons.Button() With {.Caption = "&Add User", .Name = "AddDBUser", .Height = 29, .IsDataAction = True}
        AddDBUserButton.ControlPermissions.SecurityGroup = "Admin"
        ExportReportButton = New Buttons.Button() With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
        ExportReportButton.ControlPermissions.SecurityGroup = "Admin"
        ' Each filter input follows one pattern: a control flagged IsFilter with a Name, height 23
        ' and a Visible design permission, paired with a white caption label that has its own
        ' Visible permission. The three pairs are free-text search, user role combo and
        ' active-only checkbox.
        DBSearchTextFilterTextBox = New NonMaskedTextBox() With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
        DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
        DBSearchTextFilterTextBox_Label = New Labels.Label() With {.ForeColor = Color.White, .Caption = "Search:"}
        DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible
        UserRoleIDFilterComboBox = New ComboBox() With {.Name = "UserRoleIDFilterComboBox", .IsFilter = True, .Height = 23}
        UserRoleIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
        UserRoleIDFilterComboBox_Label = New Labels.Label() With {.ForeColor = Color.White, .Caption = "User Role:"}
        UserRoleIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible
        IsCompositeActiveFilterCheckBox = New CheckBoxes.CheckBox() With {.Name = "IsCompositeActiveFilterCheckBox", .IsFilter = True, .Height = 23}
        IsCompositeActiveFilterCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
        IsCompositeActiveFilterCheckBox_Label = New Labels.Label() With {.ForeColor = Color.White, .Caption = "Active Only?:"}
        IsCompositeActiveFilterCheckBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Visible

        ' The six COLUMN_* definitions are text cells hidden by permission and keyed by literal
        ' names rather than DBUser_List.Fields constants. COLUMN_ERRORBUTTON differs from the
        ' other five only by the value 21 and by being pinned left.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text_Cell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text_Cell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text_Cell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text_Cell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text_Cell, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text_Cell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The eight columns from here through UserRoleID are hidden data columns keyed by
        ' DBUser_List.Fields constants, with only the cell type varying between bit check box and
        ' number. CanHaveAdminPasswordReset must be assigned before ResetPasswordButton, which
        ' passes it as its last argument. If this line moved below that one, the button would
        ' receive Nothing on the first construction, or the previous instance's column afterwards.
        Grid_Columns.CanHaveAdminPasswordReset = New GridColumn(DBUser_List.Fields.CANHAVEADMINPASSWORDRESET, ColumnType.Bit_CheckBox_Cell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.DBUserID = New GridColumn(DBUser_List.Fields.DBUSERID, ColumnType.Number_Cell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.HasDropdown = New GridColumn(DBUser_List.Fields.HASDROPDOWN, ColumnType.Bit_CheckBox_Cell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsCompositeActive = New GridColumn(DBUser_List.Fields.ISCOMPOSITEACTIVE, ColumnType.Bit_CheckBox_Cell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsNotSystem = New GridColumn(DBUser_List.Fields.ISNOTSYSTEM, ColumnType.Bit_CheckBox_Cell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsWebUser = New GridColumn(DBUser_List.Fields.ISWEBUSER, ColumnType.Bit_CheckBox_Cell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.TrafficLightID = New GridColumn(DBUser_List.Fields.TRAFFICLIGHTID, ColumnType.Number_Cell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.UserRoleID = New GridColumn(DBUser_List.Fields.USERROLEID, ColumnType.Number_Cell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The visible, editable columns start here. Each has a caption and, except
        ' IsTestSystemUser, is placed in the "Admin" group.
        Grid_Columns.UserName = New GridColumn(DBUser_List.Fields.USERNAME, ColumnType.Text_Cell, "Username", Nothing, PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, 25, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.DisplayName = New GridColumn(DBUser_List.Fields.DISPLAYNAME, ColumnType.Text_Cell, "Display Name", Nothing, PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, 30, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.UserInitials = New GridColumn(DBUser_List.Fields.USERINITIALS, ColumnType.Text_Cell, "Initials", Nothing, PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, 4, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.UserRoleName = New GridColumn(DBUser_List.Fields.USERROLENAME, ColumnType.Text_Cell, "User Role", Nothing, PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, 25, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.EmailAddress = New GridColumn(DBUser_List.Fields.EMAILADDRESS, ColumnType.Text_Cell, "Email Address", Nothing, PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, 100, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.OfficePhone = New GridColumn(DBUser_List.Fields.OFFICEPHONE, ColumnType.Text_Cell, "Office Phone", Nothing, PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, 50, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsAllLocked = New GridColumn(DBUser_List.Fields.ISALLLOCKED, ColumnType.Bit_CheckBox_Cell, "Locked?", 60, PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This column's group is "System" rather than the "Admin" used by its neighbours.
        Grid_Columns.IsTestSystemUser = New GridColumn(DBUser_List.Fields.ISTESTSYSTEMUSER, ColumnType.Bit_CheckBox_Cell, "Test System User?", 60, PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "System", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The caption uses vbCrLf to split the header over two lines. Both format arguments are
        ' the same .NET custom pattern: two-digit day, abbreviated month name and four-digit year,
        ' then 24-hour hours and minutes.
        Grid_Columns.LastLoginDateTime = New GridColumn(DBUser_List.Fields.LASTLOGINDATETIME, ColumnType.Text_Cell, "Last Login" & vbCrLf & "Date/Time", 140, PinnedColumnPosition.None, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ' A Separator column pinned right. It and the three columns after it make up the
        ' right-pinned block, in this order.
        Grid_Columns.PreSeparator130328 = New GridColumn("PreSeparator130328", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.Editable, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A right-pinned text column, unlike the other editable text columns above, which are
        ' unpinned.
        Grid_Columns.UserStatusName = New GridColumn(DBUser_List.Fields.USERSTATUSNAME, ColumnType.Text_Cell, "Status", Nothing, PinnedColumnPosition.Right, PermissionType.Editable, False, False, False, False, 50, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' This is the only column here that passes another column as its last argument, the hidden
        ' CanHaveAdminPasswordReset bit column. Its key is the literal "GRID_RESETPASSWORDBUTTON"
        ' rather than a DBUser_List.Fields constant, and its permission is Visible, not Editable.
        Grid_Columns.ResetPasswordButton = New GridColumn("GRID_RESETPASSWORDBUTTON", ColumnType.Button_Cell, "Reset Password", 108, PinnedColumnPosition.Right, PermissionType.Visible, False, True, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Grid_Columns.CanHaveAdminPasswordReset)
        ' This is a grid button column separate from the filter-panel ">>" button. It differs from
        ' the reset button in which boolean flag is set: the seventh argument here, the eighth
        ' there.
        Grid_Columns.EditDBUserButton = New GridColumn("GRID_EDITDBUSERBUTTON", ColumnType.Button_Cell, ">>", 29, PinnedColumnPosition.Right, PermissionType.Visible, True, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Created only after every Grid_Columns property is assigned, so the structure type handed
        ' to Grid refers to fully populated shared columns. The key passed is DBUSERID, the same
        ' constant behind the hidden DBUserID column, so the key has a matching column definition.
        Grid = New Grid("Grid", GetType(Grid_Columns), DBUser_List.Fields.DBUSERID, PermissionType.Visible, False, False, True, False, False, False, "Admin", False, Nothing, Nothing, Nothing, False, False)

        ' GridTab is the only tab, and the "Grid" string passed here is the same value as
        ' GridTab's Name.
        Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
        ' Must come after Tabs exists. It uses _cfg, which the constructor set at its start.
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub
    
    ''' <summary>
    ''' A structure with only Shared properties, so it carries no per-instance data, and every
    ''' Fields instance reads and overwrites the same column objects. Its type, not an instance, is
    ''' what the Grid receives.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        
        Public Shared Property CanHaveAdminPasswordReset As GridColumn
        Public Shared Property DBUserID As GridColumn
        Public Shared Property HasDropdown As GridColumn
        Public Shared Property IsCompositeActive As GridColumn
        Public Shared Property IsNotSystem As GridColumn
        Public Shared Property IsWebUser As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property UserRoleID As GridColumn
        Public Shared Property UserName As GridColumn
        Public Shared Property DisplayName As GridColumn
        Public Shared Property UserInitials As GridColumn
        Public Shared Property UserRoleName As GridColumn
        Public Shared Property EmailAddress As GridColumn
        Public Shared Property OfficePhone As GridColumn
        Public Shared Property IsAllLocked As GridColumn
        Public Shared Property IsTestSystemUser As GridColumn
        Public Shared Property LastLoginDateTime As GridColumn
        Public Shared Property PreSeparator130328 As GridColumn
        Public Shared Property UserStatusName As GridColumn
        Public Shared Property ResetPasswordButton As GridColumn
        Public Shared Property EditDBUserButton As GridColumn
        
    End Structure

    #Region " Header Panel "

    ''' <summary>
    ''' Only these three header labels carry Implements clauses for IFields; the other properties
    ''' are plain public members of this class.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel

    #End Region

    #Region " Filter Panel "

    ''' <summary>
    ''' The constructor fills these with captions and a 29 height, but wires no click handling.
    ''' </summary>
    Public Property FilterPanelClearButton As Buttons.Button
    Public Property FilterPanelFilterButton As Buttons.Button
    Public Property FilterPanelExpandedFilterLabel As Labels.Label
    Public Property FilterPanelCollapsedFilterLabel As Labels.Label
    Public Property FilterPanelCollapseButton As Buttons.Button
    Public Property FilterPanelExpandButton As Buttons.Button

    ''' <summary>
    ''' The constructor sets this to an empty caption, and nothing else in this class writes it.
    ''' </summary>
    Public Property Filter_ValidationLabel As Labels.Label

    ''' <summary>
    ''' Declared nullable, though the constructor sets it to a value before anything else.
    ''' </summary>
    Public Property AppScreenID As Integer?

    #End Region

    #Region " Tabs "

    ''' <summary>
    ''' Holds a strip containing GridTab only. It is the last property the constructor assigns.
    ''' </summary>
    Public Property Tabs As TabStrip

    Public Property GridTab As Tab 

    #End Region

    #Region " Tab Header Buttons "

    ''' <summary>
    ''' Both tab-header buttons are in the "Admin" security group set in the constructor.
    ''' </summary>
    Public Property AddDBUserButton As Buttons.Button

    Public Property ExportReportButton As Buttons.Button

    Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
    Public Property DBSearchTextFilterTextBox_Label As Labels.Label
    
    Public Property UserRoleIDFilterComboBox As ComboBox
    Public Property UserRoleIDFilterComboBox_Label As Labels.Label

    Public Property IsCompositeActiveFilterCheckBox As CheckBox
    Public Property IsCompositeActiveFilterCheckBox_Label As Labels.Label

    ''' <summary>
    ''' Never assigned in this class, so it keeps the Boolean default of False unless other code
    ''' sets it. Unlike the three filter inputs, it is a plain value, not a control.
    ''' </summary>
    Public Property IsNotSystemFilter As Boolean

    #End Region

    #Region " Grid "

    ''' <summary>
    ''' The grid's columns come from Grid_Columns. Adding or changing a column therefore means
    ''' editing both the structure's property list and its assignment in the constructor, before the
    ''' line that creates Grid.
    ''' </summary>
    Public Property Grid As Grid

    #End Region

End Class
End Namespace
