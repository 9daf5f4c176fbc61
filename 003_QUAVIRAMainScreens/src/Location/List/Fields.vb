' Creates and configures every control a depot list screen needs, in one constructor, and exposes
' them as properties for a screen to lay out. The constructor builds things in a fixed order:
' header labels, filter-panel labels and buttons, the grid tab, the add button and filter inputs,
' then the grid column definitions, the Grid itself and finally the TabStrip. The column
' definitions live as Shared properties on the nested Grid_Columns structure, and only the
' structure's type is passed to the Grid, so they are assigned before the Grid is built. The
' stored configuration is handed to the TabStrip's key handlers at the end.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Helpers

Namespace Location.List
    Public Class Fields
        Implements Interfaces.IFields

        ''' <summary>
        ''' Set once in the constructor; the shown code reads it only when the TabStrip's custom key
        ''' handlers are installed.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Only the three header labels are bound to Interfaces.IFields; the filter, tab and grid
        ''' members are plain public properties that must be reached through this class.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label Implements Interfaces.IFields.HeaderPanelUserInfoLabel
        Public Property FilterPanelClearButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelFilterButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapsedFilterLabel As CloudStreet.WinForms.Controls.Labels.Label
        Public Property FilterPanelCollapseButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property FilterPanelExpandButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Filter_ValidationLabel As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Nullable, and set to 276 by its initializer before the constructor body runs; the
        ''' constructor never changes it.
        ''' </summary>
        Public Property AppScreenID As Integer? = 276

        ''' <summary>
        ''' Built last, from a list holding GridTab as its only tab.
        ''' </summary>
        Public Property Tabs As Layout.Tabs.TabStrip
        Public Property GridTab As Layout.Tabs.Tab

        '' Grid
        Public Property AddLocationButton As Buttons.Button
        ''' <summary>
        ''' Created with IsFilter set and the same Name as the property, like the Depot Type combo
        ''' box below it.
        ''' </summary>
        Public Property DBSearchTextFilterTextBox As TextBoxes.NonMaskedTextBox
        Public Property DBSearchTextFilterTextBox_Label As Labels.Label
        Public Property LocationTypeIDFilterComboBox As ComboBoxes.ComboBox
        Public Property LocationTypeIDFilterComboBox_Label As Labels.Label
        Public Property Grid As CloudStreet.WinForms.Controls.Grids.Grid

        ''' <summary>
        ''' Holds no instance state: every column is a Shared property, so each new Fields replaces
        ''' the columns that all earlier instances see, and the last constructor to run wins.
        ''' </summary>
        Friend Structure Grid_Columns
            ''' <summary>
            ''' These six bookkeeping columns are named by string literals, not by Location_List
            ''' field constants, unlike the data columns further down.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn

            Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn

            ''' <summary>
            ''' Data columns, keyed by the Location_List field constants so each one lines up with a
            ''' field of the list's data.
            ''' </summary>
            Public Shared Property IsActive As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property LocationID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property LocationTypeID As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property LocationName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property LocationTypeName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property SupplierName As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property DepartmentCode As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property CanDutyPaidDispatchFromBond As CloudStreet.WinForms.Controls.Grids.GridColumn
            Public Shared Property EditLocationButton As CloudStreet.WinForms.Controls.Grids.GridColumn
        End Structure

        ''' <summary>
        ''' Nothing else sets up these controls, so every property is Nothing until this runs; apart
        ''' from AppScreenID, the constructor assigns every property.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)

            ' Kept in a field so it can be passed to UseCustomKeyHandlers once the TabStrip
            ' exists.
            _cfg = configuration
            ''
            '' Header
            ''
            Me.HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
                                                    .Font = StyleHelper.GetFont(14.0), .ForeColor = System.Drawing.Color.White, .Caption = "Depots"
                                                    }

            ' Given no caption here, unlike the title label, so it stays blank unless other code
            ' sets one.
            Me.HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
                                                       .Font = StyleHelper.GetFont(12), .ForeColor = System.Drawing.Color.Yellow
                                                   }
            ' The caption is built once, at construction, as DisplayName, " - " and UserRole of
            ' the current user, so later changes to that user are not reflected. AutoSize is off
            ' so the TopRight alignment works within whatever width the layout gives it.
            Me.HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
                                                         .Caption = Settings.WFSV.CurrentUser.DisplayName & " - " & Settings.WFSV.CurrentUser.UserRole,
                                                         .AutoSize = False,
                                                         .Font = StyleHelper.GetFont(8.25),
                                                         .ForeColor = System.Drawing.Color.White,
                                                         .TextAlignment = System.Drawing.ContentAlignment.TopRight
                                                     }

            ''
            '' Filters
            ''
            Me.FilterPanelExpandedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
                                                         .Caption = "Filters", .Font = StyleHelper.GetFont(14.0), .ForeColor = System.Drawing.Color.White
                                                     }

            ' Same caption as the expanded label, but drawn vertically.
            Me.FilterPanelCollapsedFilterLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
                                                          .Caption = "Filters", .Font = StyleHelper.GetFont(14.0), .ForeColor = System.Drawing.Color.White,
                                                              .TextOrientation = System.Windows.Forms.Orientation.Vertical
                                                     }

            ' The collapse and expand buttons use the same 29 pixel height as the Filter, Clear
            ' and Add Depot buttons.
            Me.FilterPanelCollapseButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "<<", .Height = 29}
            Me.FilterPanelExpandButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = ">>", .Height = 29}
            Me.FilterPanelFilterButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "&Filter", .Height = 29}
            Me.FilterPanelClearButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "C&lear", .Height = 29}
            ' Starts with an empty caption.
            Me.Filter_ValidationLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
                                                     .Caption = "", .Font = StyleHelper.GetFont(8, True), .ForeColor = System.Drawing.Color.FromArgb(255, 247, 91)
                                                 }

            ' The filter labels and filter inputs all get PermissionType.None as their design
            ' permission, while the tab, the Add Depot button and the grid are tied to the
            ' "Depots" security group instead.
            Me.FilterPanelExpandedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            Me.FilterPanelCollapsedFilterLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.None
            Me.Filter_ValidationLabel.ControlPermissions.DesignPermissionType = Security.PermissionType.None

            ''
            '' Tabs
            ''
            Me.GridTab = New Layout.Tabs.Tab With {.Name = "Grid", .Caption = "Depots"}
            ' "Depots" is repeated on the Add Depot button, the visible and edit-button columns
            ' and the Grid; a rename has to change every copy, since nothing shares one constant.
            Me.GridTab.ControlPermissions.SecurityGroup = "Depots"

            ''
            '' Grid
            ''
            Me.AddLocationButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "&Add Depot", .Name = "AddLocation", .Height = 29, .IsDataAction = True}
            ' IsDataAction is set only on this button among the controls built here.
            Me.AddLocationButton.ControlPermissions.SecurityGroup = "Depots"

            Me.DBSearchTextFilterTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "DBSearchTextFilterTextBox", .IsFilter = True, .Height = 23}
            Me.DBSearchTextFilterTextBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None

            ' "Search:" label for the text filter; its design permission also matches the input it
            ' labels.
            Me.DBSearchTextFilterTextBox_Label = New Labels.Label With {.ForeColor = Drawing.Color.White, .Caption = "Search:"}
            Me.DBSearchTextFilterTextBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None

            Me.LocationTypeIDFilterComboBox = New ComboBoxes.ComboBox With {.Name = "LocationTypeIDFilterComboBox", .IsFilter = True, .Height = 23}
            Me.LocationTypeIDFilterComboBox.ControlPermissions.DesignPermissionType = Security.PermissionType.None

            Me.LocationTypeIDFilterComboBox_Label = New Labels.Label With {.ForeColor = Drawing.Color.White, .Caption = "Depot Type:"}
            Me.LocationTypeIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = Security.PermissionType.None

            ' All six bookkeeping columns are TextBoxColumn and PermissionType.Hidden.
            ' COLUMN_ERRORBUTTON is the only one given a width (21) and pinned to the left; the
            ' others leave width and pinning at their defaults.
            Grid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISVALID", Grids.ColumnType.TextBoxColumn, , , Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden)
            Grid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_HASCHANGED", Grids.ColumnType.TextBoxColumn, , , Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden)
            Grid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ISDELETED", Grids.ColumnType.TextBoxColumn, , , Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden)
            Grid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORFLAG", Grids.ColumnType.TextBoxColumn, , , Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden)
            Grid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORBUTTON", Grids.ColumnType.TextBoxColumn, , 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, Security.PermissionType.Hidden)
            Grid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn("COLUMN_ERRORTEXT", Grids.ColumnType.TextBoxColumn, , , Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden)

            ' IsActive is a CheckBoxColumn and the two IDs are IntegerColumn, all three Hidden;
            ' the Grid is also given LOCATIONID as its key field, so that field's column has to
            ' exist in the data.
            Grid_Columns.IsActive = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Location_List.Fields.ISACTIVE, Grids.ColumnType.CheckBoxColumn, , , Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden)
            Grid_Columns.LocationID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Location_List.Fields.LOCATIONID, Grids.ColumnType.IntegerColumn, , , Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden)
            Grid_Columns.LocationTypeID = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Location_List.Fields.LOCATIONTYPEID, Grids.ColumnType.IntegerColumn, , , Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.Hidden)

            ' The four visible text columns are ReadOnly and carry the "Depots" group in the same
            ' argument slot as the Grid does.
            Grid_Columns.LocationName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Location_List.Fields.LOCATIONNAME, Grids.ColumnType.TextBoxColumn, "Depot Name", , Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, , , , , 50, , , "Depots")
            Grid_Columns.LocationTypeName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Location_List.Fields.LOCATIONTYPENAME, Grids.ColumnType.TextBoxColumn, "Depot Type", , Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, , , , , 15, , , "Depots")
            Grid_Columns.SupplierName = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Location_List.Fields.SUPPLIERNAME, Grids.ColumnType.TextBoxColumn, "Supplier", , Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, , , , , 50, , , "Depots")
            ' vbCrLf splits the header over two lines, "Department" above "Code"; the column to
            ' its right does the same.
            Grid_Columns.DepartmentCode = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Location_List.Fields.DEPARTMENTCODE, Grids.ColumnType.TextBoxColumn, "Department" & vbCrLf & "Code", , Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, , , , , 10, , , "Depots")
            ' The only visible column with a fixed width (60) and a set alignment, MiddleCenter,
            ' so the check box sits in the middle of the cell.
            Grid_Columns.CanDutyPaidDispatchFromBond = New CloudStreet.WinForms.Controls.Grids.GridColumn(QUAVIRA.Common.DAL.Silos.Location_List.Fields.CANDUTYPAIDDISPATCHFROMBOND, Grids.ColumnType.CheckBoxColumn, "Duty Paid Dispatch" & vbCrLf & "From Bond?", 60, Telerik.WinControls.UI.PinnedColumnPosition.None, Security.PermissionType.ReadOnly, , , , , , , , "Depots", , , , , System.Drawing.ContentAlignment.MiddleCenter)

            ' Has no backing data field, so it is named by a literal; pinned right at 29 pixels
            ' wide with ">>" as its caption, and given PermissionType.None rather than ReadOnly.
            Grid_Columns.EditLocationButton = New CloudStreet.WinForms.Controls.Grids.GridColumn("GRID_EDITLOCATIONBUTTON", Grids.ColumnType.ButtonColumn, ">>", 29, Telerik.WinControls.UI.PinnedColumnPosition.Right, Security.PermissionType.None, True, , , , , , , "Depots")

            ''
            '' Grid
            ''
            Me.Grid = New CloudStreet.WinForms.Controls.Grids.Grid("Grid", GetType(Grid_Columns), QUAVIRA.Common.DAL.Silos.Location_List.Fields.LOCATIONID, Security.PermissionType.None, , , , , True, , "Depots")

            ''
            '' Tabs
            '' 
            Me.Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(New List(Of Layout.Tabs.Tab)(New Layout.Tabs.Tab() {GridTab}), "Grid")
            ' Called after the TabStrip is constructed, since it runs on that instance; the
            ' TabStrip's second argument, "Grid", is the same string as GridTab's Name.
            Me.Tabs.UseCustomKeyHandlers(_cfg)

        End Sub

    End Class
End Namespace
