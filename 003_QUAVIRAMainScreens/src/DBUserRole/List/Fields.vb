' Builds the controls for a user-role list screen: header labels, a collapsible filter panel, and
' one tab holding an editable grid with save and cancel buttons. All of the work happens in the
' constructor. The grid's columns live in shared properties of the nested structure. The
' structure's type, not its values, is handed to the grid, so every column is assigned before the
' grid is created. The tab strip is built last and given the stored configuration for its key
' handling.
Option Explicit On
Option Infer Off
Option Strict On

Imports QUAVIRA.Common.DAL
Imports QUAVIRA.Common.DAL.Constants.Enums

Imports CloudStreet.WinForms.Layout.Stackers
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers

Namespace DBUserRole.List

    ''' <summary>
    ''' Supplies the three header labels through IFields. The filter, tab and grid members exist
    ''' only on this class.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Kept only so the constructor's last step can pass it to the tab strip's custom key
        ''' handlers.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The members are Shared, so one set of column definitions serves every Fields instance.
        ''' Each new instance overwrites the columns built by the one before it.
        ''' </summary>
        Friend Structure Grid_Columns

            ''' <summary>
            ''' These six bookkeeping columns are text columns named by literal strings. The data
            ''' columns below take their names from the Silos.DBUserRole.Fields constants.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property IsNotSystem As GridColumn
            Public Shared Property IsWebServiceUser As GridColumn
            Public Shared Property IsWebUser As GridColumn
            Public Shared Property IsWindowsUser As GridColumn
            Public Shared Property UserRoleID As GridColumn
            Public Shared Property UserRoleTypeID As GridColumn
            Public Shared Property UserRoleName As GridColumn

            ''' <summary>
            ''' Button columns with literal names, kept apart from the data columns.
            ''' </summary>
            Public Shared Property ViewDBUserButton As GridColumn
            Public Shared Property DeleteButton As GridColumn

        End Structure

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        Public Property FilterPanelClearButton As Button
        Public Property FilterPanelFilterButton As Button
        Public Property FilterPanelExpandedFilterLabel As Label
        Public Property FilterPanelCollapsedFilterLabel As Label
        Public Property FilterPanelCollapseButton As Button
        Public Property FilterPanelExpandButton As Button

        Public Property Filter_ValidationLabel As Label

        ''' <summary>
        ''' Nullable, but the constructor always gives it the DBUserRole screen value.
        ''' </summary>
        Public Property AppScreenID As Integer?
        Public Property Tabs As TabStrip

        Public Property GridTab As Tab
        Public Property GridSaveButton As Button
        Public Property GridCancelButton As Button

        ''' <summary>
        ''' Has no access modifier, so it is Public as a class member. The constructor never sets
        ''' it, so it starts as False.
        ''' </summary>
        Property IsNotSystemFilter As Boolean

        Public Property Grid As Grid

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            AppScreenID = QUAVIRA.Common.DAL.Constants.Enums.AppScreen.DBUserRole

            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False),
                                                    .ForeColor = Color.White, .Caption = "User Roles"}

            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False),
                                                       .ForeColor = Color.Yellow}

            ' The caption is concatenated once, at construction, from the current user's display
            ' name and role. Later changes to the current user do not reach this label.
            HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
                                                       .AutoSize = False, .Font = StyleHelper.GetFont(8.25, False),
                                                       .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            FilterPanelExpandedFilterLabel = New Label With {.Caption = "Filters",
                                                             .Font = StyleHelper.GetFont(14, False),
                                                             .ForeColor = Color.White}

            ' Same caption and font as the expanded label; only the vertical text orientation
            ' differs.
            FilterPanelCollapsedFilterLabel = New Label With {.Caption = "Filters",
                                                              .Font = StyleHelper.GetFont(14, False),
                                                              .ForeColor = Color.White,
                                                              .TextOrientation = Orientation.Vertical}

            FilterPanelCollapseButton = New Button With {.Caption = "<<", .Height = 29}

            FilterPanelExpandButton = New Button With {.Caption = ">>", .Height = 29}

            ' The & in each caption marks the letter after it as the button's access key.
            FilterPanelFilterButton = New Button With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button With {.Caption = "C&lear", .Height = 29}

            ' Starts with an empty caption and uses a bold 8-point font in a custom yellow.
            Filter_ValidationLabel = New Label With {.Caption = "",
                                                     .Font = StyleHelper.GetFont(8, True),
                                                     .ForeColor = Color.FromArgb(255, 247, 91)}

            ' Only the two filter titles and the validation label get Editable design permission.
            ' The buttons keep their defaults.
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Editable

            GridTab = New Tab With {.Name = "Grid", .Caption = "User Roles"}
            ' The tab, the save button, the UserRoleName column, both button columns and the grid
            ' all name the "Admin" security group.
            GridTab.ControlPermissions.SecurityGroup = "Admin"

            GridCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29}
            ' Both grid buttons have DefaultTabStop turned off. The save button is also marked as
            ' a data action.
            GridCancelButton.DefaultTabStop = False

            GridSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29}
            GridSaveButton.DefaultTabStop = False
            GridSaveButton.ControlPermissions.SecurityGroup = "Admin"

            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text)
            ' The only bookkeeping column with a width (21) and a pinned position (left). The
            ' other five use the constructor defaults.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21,
                                                             Telerik.WinControls.UI.PinnedColumnPosition.Left)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text)

            Grid_Columns.IsNotSystem = New GridColumn(Silos.DBUserRole.Fields.ISNOTSYSTEM, ColumnType.CheckBox)
            Grid_Columns.IsWebServiceUser = New GridColumn(Silos.DBUserRole.Fields.ISWEBSERVICEUSER, ColumnType.CheckBox)
            Grid_Columns.IsWebUser = New GridColumn(Silos.DBUserRole.Fields.ISWEBUSER, ColumnType.CheckBox)
            ' Of the four checkbox columns, only IsWindowsUser gets a default value (True).
            Grid_Columns.IsWindowsUser = New GridColumn(Silos.DBUserRole.Fields.ISWINDOWSUSER, ColumnType.CheckBox,
                                                        defaultValue:=True)
            Grid_Columns.UserRoleID = New GridColumn(Silos.DBUserRole.Fields.USERROLEID, ColumnType.HiddenField)
            ' Hidden column whose default is the Admin role type.
            Grid_Columns.UserRoleTypeID = New GridColumn(Silos.DBUserRole.Fields.USERROLETYPEID, ColumnType.HiddenField,
                                                        defaultValue:=DBUserRoleType.Admin)
            ' The only data column with a caption ("User Role"), an explicit permission and the
            ' full positional argument list. It is the one column passing 25 in its numeric slot.
            Grid_Columns.UserRoleName = New GridColumn(Silos.DBUserRole.Fields.USERROLENAME, ColumnType.Text, "User Role", Nothing,
                                                       Telerik.WinControls.UI.PinnedColumnPosition.None,
                                                       CloudStreet.WinForms.Security.PermissionType.Editable,
                                                       False, False, True, True, 25, Nothing, Nothing, "Admin")

            ' Both button columns are pinned right and differ in their boolean flags. This one is
            ' True,False,False,False and the delete button is False,True,False,False.
            Grid_Columns.ViewDBUserButton = New GridColumn("GRID_VIEWDBUSERBUTTON", ColumnType.Button, "Users >>", 68,
                                                         Telerik.WinControls.UI.PinnedColumnPosition.Right,
                                                         CloudStreet.WinForms.Security.PermissionType.Editable,
                                                         True, False, False, False, Nothing, Nothing, Nothing, "Admin")

            Grid_Columns.DeleteButton = New GridColumn("GRID_DELETEBUTTON", ColumnType.Button, "X", 22,
                                                       Telerik.WinControls.UI.PinnedColumnPosition.Right,
                                                       CloudStreet.WinForms.Security.PermissionType.Editable,
                                                       False, True, False, False, Nothing, Nothing, Nothing, "Admin")

            ' Built from GetType(Grid_Columns), so it can reach the columns only through the
            ' shared properties assigned above. It is keyed by USERROLEID, the same field as the
            ' hidden UserRoleID column.
            Grid = New Grid("Grid", GetType(Grid_Columns), Silos.DBUserRole.Fields.USERROLEID,
                            CloudStreet.WinForms.Security.PermissionType.Editable,
                            False, False, False, False, False, False, "Admin", True,
                            Nothing, Nothing, Nothing, False, False)

            ' Tabs
            Tabs = New TabStrip(New List(Of Tab) From {GridTab}, "Grid")
            ' Runs after the strip is built from its single tab. The strip's second argument,
            ' "Grid", matches GridTab's Name.
            Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

    End Class

End Namespace
