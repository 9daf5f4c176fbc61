Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports QUAVIRA.Common.DAL.Silos

Namespace ErrorLog.List

    ''' <summary>
    ''' The controls of the error log list: header, filter panel (error type, number, user names,
    ''' versions, dates, errors only and search text) and the read-only error grid.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Kept so the tab strip can be handed the owning Configuration.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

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
        ''' Not set in the constructor, so it stays Nothing unless assigned elsewhere.
        ''' </summary>
        Public Property AppScreenID As Integer? = Nothing

        Public Property Tabs As TabStrip
        Public Property GridTab As Tab

        Public Property ErrorTypeIDFilterComboBox As ComboBox
        Public Property ErrorTypeIDFilterComboBox_Label As Label
        Public Property ErrorNoFilterTextBox As MaskedNumericTextBox(Of Integer)
        Public Property ErrorNoFilterTextBox_Label As Label
        Public Property UserNameFilterTextBox As NonMaskedTextBox
        Public Property UserNameFilterTextBox_Label As Label
        Public Property WebUserNameFilterTextBox As NonMaskedTextBox
        Public Property WebUserNameFilterTextBox_Label As Label
        Public Property MajorVersionFilterTextBox As MaskedNumericTextBox(Of Integer)
        Public Property MajorVersionFilterTextBox_Label As Label
        Public Property MinorVersionFilterTextBox As MaskedNumericTextBox(Of Integer)
        Public Property MinorVersionFilterTextBox_Label As Label
        Public Property DateFromFilterDatePicker As DatePicker
        Public Property DateFromFilterDatePicker_Label As Label
        Public Property DateToFilterDatePicker As DatePicker
        Public Property DateToFilterDatePicker_Label As Label
        Public Property IsErrorFilterCheckBox As CheckBox
        Public Property IsErrorFilterCheckBox_Label As Label
        Public Property DBSearchTextFilterTextBox As NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As Label

        Public Property Grid As Grid

        ''' <summary>
        ''' Builds every control and sets its design permission. It then fills the shared
        ''' Grid_Columns and only after that creates the Grid from the Grid_Columns type, followed
        ''' by the tab strip.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration
            HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Error Log"}
            HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The user info caption is built once, in the form "DisplayName - UserRole", from
            ' WFSV.CurrentUser at construction time, so it does not follow later changes to that
            ' user.
            HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}
            FilterPanelExpandedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
            FilterPanelCollapsedFilterLabel = New Label() With {.Caption = "Filters", .Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .TextOrientation = Orientation.Vertical}
            ' The collapse and expand buttons work as a pair.
            ' Configuration.SetContentPanelVisibility hides the collapse button whenever the
            ' content panel is hidden.
            FilterPanelCollapseButton = New Button() With {.Caption = "<<", .Height = 29}
            FilterPanelExpandButton = New Button() With {.Caption = ">>", .Height = 29}
            FilterPanelFilterButton = New Button() With {.Caption = "&Filter", .Height = 29}
            FilterPanelClearButton = New Button() With {.Caption = "C&lear", .Height = 29}
            ' Starts with an empty caption and a read-only design permission, like the two filter
            ' headings.
            Filter_ValidationLabel = New Label() With {.Caption = "", .Font = StyleHelper.GetFont(8, True, False), .ForeColor = Color.FromArgb(255, 247, 91)}
            FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            Filter_ValidationLabel.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' The name "Grid" must match the case in Configuration.Refresh and the default tab
            ' passed to the TabStrip below. Renaming one without the others stops the grid from
            ' refreshing.
            GridTab = New Tab() With {.Name = "Grid", .Caption = "Error Log"}
            ' The same "System" security group is used on the grid and its visible columns.
            GridTab.ControlPermissions.SecurityGroup = "System"

            ErrorTypeIDFilterComboBox = New ComboBox() With {.Name = "ErrorTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            ErrorTypeIDFilterComboBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Error Type:"}
            ' The error number accepts values from 0 up to Integer.MaxValue.
            ErrorNoFilterTextBox = New MaskedNumericTextBox(Of Integer)() With {.Name = "ErrorNoFilterTextBox", .IsFilter = True, .MinValue = 0, .MaxValue = Integer.MaxValue, .Height = 23}
            ErrorNoFilterTextBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Error No:"}
            ' The user name and web user name filters accept up to 50 characters; the search text
            ' filter accepts up to 100.
            UserNameFilterTextBox = New NonMaskedTextBox() With {.Name = "UserNameFilterTextBox", .IsFilter = True, .MaxLength = 50, .Height = 23}
            UserNameFilterTextBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "User Name:"}
            WebUserNameFilterTextBox = New NonMaskedTextBox() With {.Name = "WebUserNameFilterTextBox", .IsFilter = True, .MaxLength = 50, .Height = 23}
            WebUserNameFilterTextBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Web User Name:"}
            ' The major and minor version filters both accept values from 0 to 9999.
            MajorVersionFilterTextBox = New MaskedNumericTextBox(Of Integer)() With {.Name = "MajorVersionFilterTextBox", .IsFilter = True, .MinValue = 0, .MaxValue = 9999, .Height = 23}
            MajorVersionFilterTextBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Major Version:"}
            MinorVersionFilterTextBox = New MaskedNumericTextBox(Of Integer)() With {.Name = "MinorVersionFilterTextBox", .IsFilter = True, .MinValue = 0, .MaxValue = 9999, .Height = 23}
            MinorVersionFilterTextBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Minor Version:"}
            ' Both pickers share the same format and bounds. DataBinder.Filters_IsValid checks
            ' against these MinValue and MaxValue settings, so changing them changes which dates
            ' enable the Filter button.
            DateFromFilterDatePicker = New DatePicker() With {.Name = "DateFromFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            DateFromFilterDatePicker_Label = New Label() With {.ForeColor = Color.White, .Caption = "Error Date From:"}
            DateToFilterDatePicker = New DatePicker() With {.Name = "DateToFilterDatePicker", .FormatString = "dd/MM/yyyy", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .IsFilter = True, .Height = 23}
            DateToFilterDatePicker_Label = New Label() With {.ForeColor = Color.White, .Caption = "Error Date To:"}
            ' The initial ticked state comes from DataBinder.RefreshMainFilters, not from this
            ' constructor.
            IsErrorFilterCheckBox = New CheckBox() With {.Name = "IsErrorFilterCheckBox", .IsFilter = True, .Height = 23}
            IsErrorFilterCheckBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Errors Only?:"}
            DBSearchTextFilterTextBox = New NonMaskedTextBox() With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .MaxLength = 100, .Height = 23}
            DBSearchTextFilterTextBox_Label = New Label() With {.ForeColor = Color.White, .Caption = "Search Text:"}
            ' The loop covers all twenty filter controls and labels, ten of each, and gives them a
            ' read-only design permission as a baseline. Configuration.ApplyInitialPermissions
            ' later applies the permissions of the ten input controls.
            For Each filterControl As CloudStreet.WinForms.Controls.Base.BaseControl In New CloudStreet.WinForms.Controls.Base.BaseControl() {
                    ErrorTypeIDFilterComboBox, ErrorTypeIDFilterComboBox_Label, ErrorNoFilterTextBox, ErrorNoFilterTextBox_Label,
                    UserNameFilterTextBox, UserNameFilterTextBox_Label, WebUserNameFilterTextBox, WebUserNameFilterTextBox_Label,
                    MajorVersionFilterTextBox, MajorVersionFilterTextBox_Label, MinorVersionFilterTextBox, MinorVersionFilterTextBox_Label,
                    DateFromFilterDatePicker, DateFromFilterDatePicker_Label, DateToFilterDatePicker, DateToFilterDatePicker_Label,
                    IsErrorFilterCheckBox, IsErrorFilterCheckBox_Label, DBSearchTextFilterTextBox, DBSearchTextFilterTextBox_Label}
                filterControl.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            Next

            ' These hidden bookkeeping columns are the ones whose names DataBinder.Refresh_Grid
            ' uses for the DataColumns it adds to each fetched table.
            Grid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            Grid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            ' The error button column is pinned left with width 21 and starts hidden. Refresh_Grid
            ' also sets its design permission to Hidden.
            Grid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden)
            Grid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, designPermissionType:=PermissionType.Hidden)
            ' Hidden, but it carries ERRORLOGID, the same field given to the Grid below as its
            ' key.
            Grid_Columns.ErrorLogID = New GridColumn(QUAVIRA.Common.DAL.Silos.ErrorLog.Fields.ERRORLOGID, ColumnType.Number, designPermissionType:=PermissionType.Hidden)
            ' The visible columns are read-only in the "System" group. The date column shows time
            ' down to the second.
            Grid_Columns.AddedDateTime = New GridColumn("ADDEDDATETIME", ColumnType.Text, "Date/Time", 120, designPermissionType:=PermissionType.ReadOnly, securityGroup:="System", formatString:="dd/MM/yyyy HH:mm:ss")
            Grid_Columns.ErrorTypeName = New GridColumn("ERRORTYPENAME", ColumnType.Text, "Error Type", 130, designPermissionType:=PermissionType.ReadOnly, securityGroup:="System")
            Grid_Columns.ErrorNo = New GridColumn(QUAVIRA.Common.DAL.Silos.ErrorLog.Fields.ERRORNO, ColumnType.Number, "Error No", 70, designPermissionType:=PermissionType.ReadOnly, securityGroup:="System", horizontalAlignment:=ContentAlignment.MiddleRight)
            Grid_Columns.ErrorText = New GridColumn("ERRORTEXT", ColumnType.Text, "Error", Nothing, designPermissionType:=PermissionType.ReadOnly, securityGroup:="System")
            Grid_Columns.EventName = New GridColumn("EVENTNAME", ColumnType.Text, "Event", 180, designPermissionType:=PermissionType.ReadOnly, securityGroup:="System")
            Grid_Columns.UserName = New GridColumn(QUAVIRA.Common.DAL.Silos.ErrorLog.Fields.USERNAME, ColumnType.Text, "User Name", 110, designPermissionType:=PermissionType.ReadOnly, securityGroup:="System")
            Grid_Columns.WebUserName = New GridColumn(QUAVIRA.Common.DAL.Silos.ErrorLog.Fields.WEBUSERNAME, ColumnType.Text, "Web User Name", 110, designPermissionType:=PermissionType.ReadOnly, securityGroup:="System")
            Grid_Columns.MajorVersion = New GridColumn(QUAVIRA.Common.DAL.Silos.ErrorLog.Fields.MAJORVERSION, ColumnType.Number, "Major", 50, designPermissionType:=PermissionType.ReadOnly, securityGroup:="System", horizontalAlignment:=ContentAlignment.MiddleRight)
            Grid_Columns.MinorVersion = New GridColumn(QUAVIRA.Common.DAL.Silos.ErrorLog.Fields.MINORVERSION, ColumnType.Number, "Minor", 50, designPermissionType:=PermissionType.ReadOnly, securityGroup:="System", horizontalAlignment:=ContentAlignment.MiddleRight)
            ' The error flag is shown as a centred, read-only checkbox.
            Grid_Columns.IsError = New GridColumn(QUAVIRA.Common.DAL.Silos.ErrorLog.Fields.ISERROR, ColumnType.CheckBox, "Error?", 50, designPermissionType:=PermissionType.ReadOnly, securityGroup:="System", horizontalAlignment:=ContentAlignment.MiddleCenter)
            ' The edit button column is pinned right. Its clicks reach
            ' BusinessLogic.Grid_ButtonClick through the Controller's ButtonClick handler.
            Grid_Columns.EditErrorLogButton = New GridColumn("GRID_EDITERRORLOGBUTTON", ColumnType.Button, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.ReadOnly, securityGroup:="System")
            ' The grid is read-only and keyed on ERRORLOGID.
            Grid = New Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.ErrorLog.Fields.ERRORLOGID, PermissionType.ReadOnly, securityGroup:="System")
            ' The tab strip holds a single tab, with "Grid" as its default.
            Tabs = New TabStrip(New List(Of Tab)({GridTab}), "Grid")
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

        ''' <summary>
        ''' The columns are Shared properties, so there is one set for the whole application. Each
        ''' new Fields instance overwrites it.
        ''' </summary>
        Friend Structure Grid_Columns
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property ErrorLogID As GridColumn
            Public Shared Property AddedDateTime As GridColumn
            Public Shared Property ErrorTypeName As GridColumn
            Public Shared Property ErrorNo As GridColumn
            Public Shared Property ErrorText As GridColumn
            Public Shared Property EventName As GridColumn
            Public Shared Property UserName As GridColumn
            Public Shared Property WebUserName As GridColumn
            Public Shared Property MajorVersion As GridColumn
            Public Shared Property MinorVersion As GridColumn
            Public Shared Property IsError As GridColumn
            Public Shared Property EditErrorLogButton As GridColumn
        End Structure

    End Class

End Namespace
