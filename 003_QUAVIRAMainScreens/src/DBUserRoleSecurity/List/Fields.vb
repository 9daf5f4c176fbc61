Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition
Imports QUAVIRA.Common.DAL.Silos

Namespace DBUserRoleSecurity.List
''' <summary>
''' Creates and holds every control and grid column of the role permissions list. Controller wires
''' their events, and DataBinder fills the combos and the grid.
''' </summary>
Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The role permissions list: one row per role and security group, filtered by role and group.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Role Permissions"}
        HeaderPanelSubTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
        ' The user info caption is fixed when Fields is built: the current user's display name, a
        ' dash, then the user role.
        HeaderPanelUserInfoLabel = New Labels.Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                                                            .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

        ' There are two filter captions, a horizontal one for the expanded panel and a vertical
        ' one for the collapsed panel, paired with the << and >> buttons.
        FilterPanelExpandedFilterLabel = New Labels.Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
        FilterPanelCollapsedFilterLabel = New Labels.Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
        FilterPanelCollapseButton = New Buttons.Button() With {.Caption = "<<", .Height = 29}
        FilterPanelExpandButton = New Buttons.Button() With {.Caption = ">>", .Height = 29}
        ' An ampersand in a caption marks the access-key letter, for example Alt+F for Filter and
        ' Alt+L for Clear.
        FilterPanelFilterButton = New Buttons.Button() With {.Caption = "&Filter", .Height = 29}
        FilterPanelClearButton = New Buttons.Button() With {.Caption = "C&lear", .Height = 29}
        Filter_ValidationLabel = New Labels.Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}

        ' TabStrip selects this tab below by its Name "Grid", so the two strings must stay equal.
        GridTab = New Tab() With {.Name = "Grid", .Caption = "Role Permissions"}
        ' The tab, the export button, the grid and the visible columns all name the "Admin"
        ' security group for their permissions.
        GridTab.ControlPermissions.SecurityGroup = "Admin"
        ' Export is not a data action, unlike the editor's Save button.
        ExportReportButton = New Buttons.Button() With {.Caption = "E&xport to Excel", .Name = "ExportReport", .Height = 29, .IsDataAction = False}
        ExportReportButton.ControlPermissions.SecurityGroup = "Admin"

        ' Both combos are filters. DataBinder.Refresh_Grid passes their SelectedValue to the list
        ' query, and Controller sends Enter in either combo to the Filter handler.
        UserRoleIDFilterComboBox = New ComboBox() With {.Name = "UserRoleIDFilterComboBox", .IsFilter = True, .Height = 23}
        UserRoleIDFilterComboBox_Label = New Labels.Label() With {.ForeColor = Color.White, .Caption = "User Role:"}
        SecurityGroupIDFilterComboBox = New ComboBox() With {.Name = "SecurityGroupIDFilterComboBox", .IsFilter = True, .Height = 23}
        SecurityGroupIDFilterComboBox_Label = New Labels.Label() With {.ForeColor = Color.White, .Caption = "Security Group:"}

        ' The five COLUMN_ bookkeeping columns are hidden text cells named by literal strings
        ' rather than by silo field constants.
        Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text_Cell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text_Cell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text_Cell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text_Cell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text_Cell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The key column's name "USERROLESECURITYID" is the same string passed to the Grid
        ' constructor below, so renaming one requires renaming the other.
        Grid_Columns.UserRoleSecurityID = New GridColumn("USERROLESECURITYID", ColumnType.Number_Cell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.IsCompositeUserConfigurable = New GridColumn("ISCOMPOSITEUSERCONFIGURABLE", ColumnType.Bit_CheckBox_Cell, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The visible columns take their names from DBUserRoleSecurity_List.Fields, matching the
        ' DBUserRoleSecurity_List data that Refresh_Grid loads. Their widths are 200, 200, 150 and
        ' 150.
        Grid_Columns.UserRoleName = New GridColumn(DBUserRoleSecurity_List.Fields.USERROLENAME, ColumnType.Text_Cell, "User Role", 200, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.SecurityGroupName = New GridColumn(DBUserRoleSecurity_List.Fields.SECURITYGROUPNAME, ColumnType.Text_Cell, "Security Group", 200, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.PermissionTypeName = New GridColumn(DBUserRoleSecurity_List.Fields.PERMISSIONTYPENAME, ColumnType.Text_Cell, "Permission", 150, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Grid_Columns.LastUpdatedText = New GridColumn(DBUserRoleSecurity_List.Fields.LASTUPDATEDTEXT, ColumnType.Text_Cell, "Last Updated", 150, PinnedColumnPosition.None, PermissionType.Visible, False, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The >> button column is 29 wide and pinned right, so it stays in view when the grid
        ' scrolls horizontally. Its clicks reach Grid_ButtonClick through Controller.
        Grid_Columns.EditDBUserRoleSecurityButton = New GridColumn("GRID_EDITDBUSERROLESECURITYBUTTON", ColumnType.Button_Cell, ">>", 29, PinnedColumnPosition.Right, PermissionType.Visible, True, False, False, False, Nothing, Nothing, Nothing, "Admin", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The Grid receives only the Grid_Columns type, so all the shared column properties must
        ' be set before this line.
        Grid = New Grid("Grid", GetType(Grid_Columns), "USERROLESECURITYID", PermissionType.Visible, False, False, True, False, False, False, "Admin", False, Nothing, Nothing, Nothing, False, False)

        ' The strip has a single tab, selected at start by the name "Grid".
        Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
        Tabs.UseCustomKeyHandlers(_cfg)
    End Sub

    ''' <summary>
    ''' These are shared properties, so each new Fields replaces the column objects for every list
    ''' screen, and all copies read the same ones.
    ''' </summary>
    Friend Structure Grid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        Public Shared Property UserRoleSecurityID As GridColumn
        Public Shared Property IsCompositeUserConfigurable As GridColumn
        Public Shared Property UserRoleName As GridColumn
        Public Shared Property SecurityGroupName As GridColumn
        Public Shared Property PermissionTypeName As GridColumn
        Public Shared Property LastUpdatedText As GridColumn
        Public Shared Property EditDBUserRoleSecurityButton As GridColumn
    End Structure

    ''' <summary>
    ''' The three header labels implement IFields. Unlike the editor, this screen creates the user
    ''' info label.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel

    Public Property FilterPanelClearButton As Buttons.Button
    Public Property FilterPanelFilterButton As Buttons.Button
    Public Property FilterPanelExpandedFilterLabel As Labels.Label
    Public Property FilterPanelCollapsedFilterLabel As Labels.Label
    Public Property FilterPanelCollapseButton As Buttons.Button
    Public Property FilterPanelExpandButton As Buttons.Button
    Public Property Filter_ValidationLabel As Labels.Label

    Public Property AppScreenID As Integer?

    Public Property Tabs As TabStrip
    Public Property GridTab As Tab

    Public Property ExportReportButton As Buttons.Button

    ''' <summary>
    ''' The combos' lists come from FILTER_PANEL_DATA, which DataBinder.RefreshMainFilters fills.
    ''' </summary>
    Public Property UserRoleIDFilterComboBox As ComboBox
    Public Property UserRoleIDFilterComboBox_Label As Labels.Label
    Public Property SecurityGroupIDFilterComboBox As ComboBox
    Public Property SecurityGroupIDFilterComboBox_Label As Labels.Label

    ''' <summary>
    ''' The rows come from DataBinder.Refresh_Grid, which also clears IsDirty and reapplies
    ''' permissions after each load.
    ''' </summary>
    Public Property Grid As Grid

End Class
End Namespace
